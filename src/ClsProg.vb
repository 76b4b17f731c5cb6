''' <summary>
''' The program's state that the library's forms and elements share: the climate of the place and
''' the colour scheme.
''' </summary>
Public Class ClsProg
	Public Property Clima As ClsClima
	Public Property SistCol As New ClsSistCol

	Public Sub ColForm(frm As Form)
		frm.BackColor = SistCol.ColSfondo
		frm.ForeColor = SistCol.ColTesti
		ZenvozoForm.ColControlli(frm.Controls, SistCol)
	End Sub
End Class
