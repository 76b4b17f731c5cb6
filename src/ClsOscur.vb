''' <summary>
''' Shutter of a window: its added thermal resistance DeltaR and the share of time it is closed
''' Fshut. Stored in finOscur keyed by the window's ID.
''' </summary>
Public Class ClsOscur
	Private mDeltaR As Double
	Private mFshut As Double

	'''<summary>Resistenza termica aggiuntiva della chiusura oscurante m²K/W</summary>
	Public Property DeltaR As Double
		Get
			Return mDeltaR
		End Get
		Set(value As Double)
			mDeltaR = value
		End Set
	End Property

	'''<summary>Frazione di tempo con la chiusura oscurante chiusa</summary>
	Public Property Fshut As Double
		Get
			Return mFshut
		End Get
		Set(value As Double)
			mFshut = value
		End Set
	End Property

	Public Function Clone() As ClsOscur
		Return New ClsOscur With {.mDeltaR = mDeltaR, .mFshut = mFshut}
	End Function

	Public Sub Apri(cnn As OleDb.OleDbConnection, ID As Integer)
		Apri(New OleDb.OleDbCommand("", cnn), ID)
	End Sub

	Public Sub Apri(cnn As SQLite.SQLiteConnection, ID As Integer)
		Apri(New SQLite.SQLiteCommand("", cnn), ID)
	End Sub

	''' <summary>
	''' A table missing from an older file leaves the shutter as it is, as ClsFinestra.ApriOrient
	''' does.
	''' </summary>
	Private Sub Apri(cmd As IDbCommand, ID As Integer)
		Dim DR As IDataReader = ZenvozoIO.ApriParteFin(cmd, "finOscur", ID)
		If DR Is Nothing Then Exit Sub
		If DR.Read Then
			mDeltaR = CDbl(DR("deltaR"))
			mFshut = CDbl(DR("fshut"))
		End If
		DR.Close()
	End Sub

	Public Sub Salva(cnn As OleDb.OleDbConnection, ID As Integer)
		Salva(New OleDb.OleDbCommand("", cnn), ID)
	End Sub

	''' <summary>
	''' A missing table is created and the row written again.
	''' </summary>
	Public Sub Salva(cnn As SQLite.SQLiteConnection, ID As Integer)
		ZenvozoIO.ConTabella(Sub() Salva(New SQLite.SQLiteCommand("", cnn), ID), Sub() CreaTab(cnn))
	End Sub

	Private Sub Salva(cmd As IDbCommand, ID As Integer)
		cmd.CommandText = "INSERT INTO finOscur (ID, deltaR, fshut) VALUES (@ID, @deltaR, @fshut)"
		ZenvozoIO.Parametro(cmd, "@ID", ID)
		ZenvozoIO.Parametro(cmd, "@deltaR", mDeltaR)
		ZenvozoIO.Parametro(cmd, "@fshut", mFshut)
		cmd.ExecuteNonQuery()
	End Sub

	Public Sub Elimina(cnn As SQLite.SQLiteConnection, ID As Integer)
		Dim cmd As New SQLite.SQLiteCommand("DELETE FROM finOscur WHERE ID=@ID", cnn)
		cmd.Parameters.AddWithValue("@ID", ID)
		' A missing table is created empty, so there is nothing to delete.
		ZenvozoIO.ConTabella(Sub() cmd.ExecuteNonQuery(), Sub() CreaTab(cnn), False)
	End Sub

	Public Sub CreaTab(cnn As SQLite.SQLiteConnection)
		Dim cmd As New SQLite.SQLiteCommand("CREATE TABLE finOscur (ID INT DEFAULT 0, deltaR DOUBLE DEFAULT 0, fshut DOUBLE DEFAULT 0)", cnn)
		cmd.ExecuteNonQuery()
	End Sub
End Class
