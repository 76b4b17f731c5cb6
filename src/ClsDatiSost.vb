''' <summary>
''' Sustainability data of a layer. Only the declared unit type, which marks a layer as having
''' them, is held.
''' </summary>
Public Class ClsDatiSost
	Public Property TipoUnitDich As Byte

	Public Sub Apri(cnn As OleDb.OleDbConnection, ID As Integer, IDpar As Integer, nr As Integer)
	End Sub

	Public Sub Apri(cnn As SQLite.SQLiteConnection, ID As Integer, IDpar As Integer, nr As Integer)
	End Sub
End Class
