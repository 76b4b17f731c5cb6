''' <summary>
''' Import of monthly climate data from Excel. Tag holds the file; the first sheet is shown, and for
''' each field of ClsClima.Importa (in its order) the user ticks it and gives its 1-based column.
''' </summary>
Public Class FrmImportaExcel
	Private mFoglio As New DataTable

	Sub New()
		InitializeComponent()
		Prog.ColForm(Me)
	End Sub

	Private Sub FrmImportaExcel_Load(sender As Object, e As EventArgs) Handles Me.Load
		' Only the first sheet is read, one DataTable row per sheet row; columns are named 1, 2, ...
		Using stream As IO.Stream = IO.File.Open(CStr(Tag), IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
			Using reader = ExcelDataReader.ExcelReaderFactory.CreateReader(stream)
				Do While reader.Read()
					Do While mFoglio.Columns.Count < reader.FieldCount
						mFoglio.Columns.Add((mFoglio.Columns.Count + 1).ToString, GetType(Object))
					Loop
					Dim valori(mFoglio.Columns.Count - 1) As Object
					For i = 0 To reader.FieldCount - 1
						valori(i) = reader.GetValue(i)
					Next
					mFoglio.Rows.Add(valori)
				Loop
			End Using
		End Using
		GrdFoglio.DataSource = mFoglio

		' The 15 fields of ClsClima.Importa: temperature, direct, diffuse, orientations 0 to 8,
		' pressure, relative humidity, wind.
		Dim nomi As New List(Of String) From {"Temperatura", "Irradiazione diretta", "Irradiazione diffusa"}
		For o = 0 To 8
			nomi.Add("Irradiazione " & ZenvozoStringhe.Sorient(o, 0))
		Next
		nomi.AddRange({"Pressione di vapore", "Umidità relativa", "Velocità del vento"})
		GrdDati.Rows.Clear()
		For i = 0 To nomi.Count - 1
			GrdDati.Rows.Add(nomi(i), False, i + 2)
		Next
	End Sub

	Private Sub BtnImporta_Click(sender As Object, e As EventArgs) Handles btnImporta.Click
		GrdDati.EndEdit()
		Dim dati As (Boolean, Integer)() = GrdDati.Rows.Cast(Of DataGridViewRow)().
			Select(Function(r) (Convert.ToBoolean(r.Cells("colSel").Value), CInt(Val(r.Cells("colCol").Value)))).ToArray()
		Dim prg As ProgressBar = PrgImporta
		Dim lbl As Label = LblImporta
		Prog.Clima.Importa(mFoglio, CInt(NumGennaio.Value), dati, prg, lbl)
	End Sub

	Private Sub BtnChiudi_Click(sender As Object, e As EventArgs) Handles btnChiudi.Click
		Close()
	End Sub
End Class
