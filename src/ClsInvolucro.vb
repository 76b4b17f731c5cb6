''' <summary>
''' Common base of walls, windows and thermal bridges. The Overridable members do nothing here:
''' each element overrides those that it stores or loads.
''' </summary>
Public MustInherit Class ClsInvolucro
	Public Property Descr As String

	Public Overridable Sub LoadGrdImp(ByRef cmd As IDbCommand, ByRef grdImp As DataGridView)
	End Sub

	''' <summary>
	''' The base returns an empty sequence rather than Nothing, so a caller can loop over any
	''' element's import result without a null check.
	''' </summary>
	Public Overridable Function Importa(ByRef cmd As IDbCommand, ByRef grdImp As DataGridView, ByRef prgImporta As ProgressBar,
			Optional cli As ClsClima = Nothing, Optional bMisInt As Byte = 0) As IEnumerable(Of ClsInvolucro)
		Return Enumerable.Empty(Of ClsInvolucro)()
	End Function

	Public Overridable Sub Apri(DR As IDataReader)
	End Sub

	''' <summary>
	''' Each provider has its own overload, and overriding one leaves the other as the empty base
	''' version, so an element read from both OleDb and SQLite files must override both.
	''' </summary>
	Public Overridable Sub Apri(cnn As OleDb.OleDbConnection, ID As Integer)
	End Sub

	Public Overridable Sub Apri(cnn As SQLite.SQLiteConnection, ID As Integer)
	End Sub

	Public Overridable Sub ApriOrient(cnn As OleDb.OleDbConnection, ID As Integer)
	End Sub

	Public Overridable Sub ApriOrient(cnn As SQLite.SQLiteConnection, ID As Integer)
	End Sub

	Public Overridable Sub ApriOrient(DR As IDataReader)
	End Sub

	''' <summary>
	''' bSalva is passed ByRef, so an override can replace the caller's ZenvozoIO.Salva value.
	''' </summary>
	Public Overridable Sub Salva(cnn As SQLite.SQLiteConnection, ByRef bSalva As ZenvozoIO.Salva)
	End Sub

	Public Overridable Sub Salva(cnn As OleDb.OleDbConnection, ID As Integer)
	End Sub

	Public Overridable Sub Salva(cnn As SQLite.SQLiteConnection, ID As Integer)
	End Sub

	Public Overridable Sub Salva(cnn As OleDb.OleDbConnection, IDzona As Integer, IDstrutt As Integer, IDel As Integer, IDprog As Integer)
	End Sub

	Public Overridable Sub SalvaOrient(cnn As OleDb.OleDbConnection, ID As Integer)
	End Sub

	Public Overridable Sub SalvaOrient(cnn As SQLite.SQLiteConnection, ID As Integer)
	End Sub

	Public Overridable Sub Elimina(cnn As SQLite.SQLiteConnection, ID As Integer)
	End Sub

	Public Overridable Sub CreaTab(cnn As SQLite.SQLiteConnection)
	End Sub
End Class
