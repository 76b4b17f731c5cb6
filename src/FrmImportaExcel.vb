''' <summary>
''' Import of monthly climate data from Excel. (Declaration; the climate issue fills it.)
''' </summary>
Public Class FrmImportaExcel
	Inherits Form
End Class
