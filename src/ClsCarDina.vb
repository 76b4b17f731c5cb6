''' <summary>
''' Dynamic characteristics of a layer. Only the flag that marks a layer as having them is held.
''' </summary>
Public Class ClsCarDina
	Public Property Bdina As Byte

	Public Sub Apri(cnn As OleDb.OleDbConnection, ID As Integer, IDpar As Integer, nr As Integer)
	End Sub

	Public Sub Apri(cnn As SQLite.SQLiteConnection, ID As Integer, IDpar As Integer, nr As Integer)
	End Sub
End Class
