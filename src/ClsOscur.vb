''' <summary>
''' Shutter of a window. (Declaration; the window issue fills it.)
''' </summary>
Public Class ClsOscur
	Public Property DeltaR As Double
	Public Property Fshut As Double

	Public Function Clone() As ClsOscur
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
