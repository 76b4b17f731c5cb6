''' <summary>
''' Asks whether to overwrite an element already in the archive. DR holds the answer: Sì, No, Sì a
''' tutti or No a tutti; closing the window without a choice answers No.
''' </summary>
Public Class FrmSalvaProgToArch
	Public DR As ZenvozoIO.Salva = ZenvozoIO.Salva.No

	Sub New()

		' Chiamata richiesta dalla finestra di progettazione.
		InitializeComponent()

		' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
		Prog.ColForm(Me)
	End Sub

	Private Sub BtnSi_Click(sender As Object, e As EventArgs) Handles btnSi.Click
		DR = ZenvozoIO.Salva.Sì
		Close()
	End Sub

	Private Sub BtnNo_Click(sender As Object, e As EventArgs) Handles btnNo.Click
		DR = ZenvozoIO.Salva.No
		Close()
	End Sub

	Private Sub BtnSiTutti_Click(sender As Object, e As EventArgs) Handles btnSiTutti.Click
		DR = ZenvozoIO.Salva.SìTutti
		Close()
	End Sub

	Private Sub BtnNoTutti_Click(sender As Object, e As EventArgs) Handles btnNoTutti.Click
		DR = ZenvozoIO.Salva.NoTutti
		Close()
	End Sub
End Class
