''' <summary>
''' Glazing of a window. (Declaration; the window issue fills it.)
''' </summary>
Public Class ClsTrasp
	Public Event GetArea()
	Public Event SetUcalc()
	Public Event NrVetriChanged()
	Public Property Area As Double
	Public Property U As Double
	Public Property Ggln As Double
	Public Property EpsEst As Double
	Public Property IndSpess As Byte
	Public Property IndEps As Byte
	Public Property IndGas As Byte
	Public Property NrVetri As Integer

	Public ReadOnly Property Ggl As Double
		Get
			Return 0.9 * Ggln
		End Get
	End Property

	Default Public ReadOnly Property Vetro(i As Integer) As ClsVetro
		Get
			Return Nothing
		End Get
	End Property

	Public Function Clone() As ClsTrasp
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

''' <summary>
''' One pane of a glazing.
''' </summary>
Public Class ClsVetro
	Public epsInt As Double = 0.837
	Public epsEst As Double = 0.837
End Class
