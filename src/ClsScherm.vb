''' <summary>
''' Solar screen of a window. (Declaration; the window issue fills it.)
''' </summary>
Public Class ClsScherm
	Public Event GetFshut()
	Public Property TipoCalc As Byte
	Public Property Besterna As Byte
	Public Property Rho As Double
	Public Property Alpha As Double
	Public Property Tau As Double
	Public Property Fshut As Double
	Public Property FshutRif As Double

	Public Function Clone() As ClsScherm
		Return Me
	End Function

	Public Sub Apri(cnn As OleDb.OleDbConnection, ID As Integer)
	End Sub

	Public Sub Apri(cnn As SQLite.SQLiteConnection, ID As Integer)
	End Sub

	Public Sub Salva(cnn As OleDb.OleDbConnection, ID As Integer)
	End Sub

	Public Sub Salva(cnn As SQLite.SQLiteConnection, ID As Integer)
	End Sub

	Public Sub Elimina(cnn As SQLite.SQLiteConnection, ID As Integer)
	End Sub

	Public Sub CreaTab(cnn As SQLite.SQLiteConnection)
	End Sub
End Class
