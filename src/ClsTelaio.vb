''' <summary>
''' Frame of a window. Its area comes from the window (GetArea); a change of U, or BcalcU set to
''' True, tells the window to recompute its U (SetUcalc). Stored in finTelaio keyed by the
''' window's ID.
''' </summary>
Public Class ClsTelaio
	Public Event GetArea()
	Public Event SetUcalc()
	Private mArea As Double
	Private mU As Double
	Private mIndMat As Byte
	Private mTipoDato As Byte
	Private mBcalcU As Boolean

	Public Property Area As Double
		Get
			RaiseEvent GetArea()
			Return mArea
		End Get
		Set(value As Double)
			mArea = value
		End Set
	End Property

	Public Property U As Double
		Get
			Return mU
		End Get
		Set(value As Double)
			If mU <> value Then
				mU = value
				RaiseEvent SetUcalc()
			End If
		End Set
	End Property

	'''<summary>Materiale del telaio: 6 metallo, 7 metallo a taglio termico, altri legno/PVC</summary>
	Public Property IndMat As Byte
		Get
			Return mIndMat
		End Get
		Set(value As Byte)
			mIndMat = value
		End Set
	End Property

	Public Property TipoDato As Byte
		Get
			Return mTipoDato
		End Get
		Set(value As Byte)
			mTipoDato = value
		End Set
	End Property

	Public Property BcalcU As Boolean
		Get
			Return mBcalcU
		End Get
		Set(value As Boolean)
			mBcalcU = value
			If value Then RaiseEvent SetUcalc()
		End Set
	End Property

	Public Function Clone() As ClsTelaio
		Return New ClsTelaio With {.mArea = mArea, .mU = mU, .mIndMat = mIndMat, .mTipoDato = mTipoDato}
	End Function

	Public Sub Apri(cnn As OleDb.OleDbConnection, ID As Integer)
		Apri(New OleDb.OleDbCommand("", cnn), ID)
	End Sub

	Public Sub Apri(cnn As SQLite.SQLiteConnection, ID As Integer)
		Apri(New SQLite.SQLiteCommand("", cnn), ID)
	End Sub

	''' <summary>
	''' Fields are set without events, so a U loaded with the window stays as stored. A table
	''' missing from an older file leaves the frame as it is, as ClsFinestra.ApriOrient does.
	''' </summary>
	Private Sub Apri(cmd As IDbCommand, ID As Integer)
		Dim DR As IDataReader = ZenvozoIO.ApriParteFin(cmd, "finTelaio", ID)
		If DR Is Nothing Then Exit Sub
		If DR.Read Then
			mU = CDbl(DR("U"))
			mIndMat = CByte(DR("indMat"))
			mTipoDato = CByte(DR("tipoDato"))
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
		cmd.CommandText = "INSERT INTO finTelaio (ID, U, indMat, tipoDato) VALUES (@ID, @U, @indMat, @tipoDato)"
		ZenvozoIO.Parametro(cmd, "@ID", ID)
		ZenvozoIO.Parametro(cmd, "@U", mU)
		ZenvozoIO.Parametro(cmd, "@indMat", mIndMat)
		ZenvozoIO.Parametro(cmd, "@tipoDato", mTipoDato)
		cmd.ExecuteNonQuery()
	End Sub

	Public Sub Elimina(cnn As SQLite.SQLiteConnection, ID As Integer)
		Dim cmd As New SQLite.SQLiteCommand("DELETE FROM finTelaio WHERE ID=@ID", cnn)
		cmd.Parameters.AddWithValue("@ID", ID)
		' A missing table is created empty, so there is nothing to delete.
		ZenvozoIO.ConTabella(Sub() cmd.ExecuteNonQuery(), Sub() CreaTab(cnn), False)
	End Sub

	Public Sub CreaTab(cnn As SQLite.SQLiteConnection)
		Dim cmd As New SQLite.SQLiteCommand("CREATE TABLE finTelaio (" &
			"ID INT DEFAULT 0, U DOUBLE DEFAULT 0, indMat TINYINT DEFAULT 0, tipoDato TINYINT DEFAULT 0)", cnn)
		cmd.ExecuteNonQuery()
	End Sub
End Class
