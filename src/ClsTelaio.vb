''' <summary>
''' Frame of a window. (Declaration; the window issue fills it.)
''' </summary>
Public Class ClsTelaio
	Public Event GetArea()
	Public Event SetUcalc()
	Public Property Area As Double
	Public Property U As Double
	Public Property IndMat As Byte
	Public Property TipoDato As Byte
	Public Property BcalcU As Boolean

	Public Function Clone() As ClsTelaio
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
