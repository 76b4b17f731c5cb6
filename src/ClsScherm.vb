''' <summary>
''' Solar screen of a window. TipoCalc 0 none, 1 Fshut given, 2 computed from the screen
''' (Besterna 0 glass or plexiglass, 1 slats, 2 porous fabric; Rho, Alpha, Tau). Except with a
''' given Fshut, reading Fshut asks the window (GetFshut) to set it from its solar factors.
''' Stored in finScherm keyed by the window's ID.
''' </summary>
Public Class ClsScherm
	Public Event GetFshut()
	Private mTipoCalc As Byte
	Private mBesterna As Byte
	Private mRho As Double
	Private mAlpha As Double
	Private mTau As Double
	Private mFshut As Double = 1
	Private mFshutRif As Double = 1

	Public Property TipoCalc As Byte
		Get
			Return mTipoCalc
		End Get
		Set(value As Byte)
			mTipoCalc = value
		End Set
	End Property

	Public Property Besterna As Byte
		Get
			Return mBesterna
		End Get
		Set(value As Byte)
			mBesterna = value
		End Set
	End Property

	Public Property Rho As Double
		Get
			Return mRho
		End Get
		Set(value As Double)
			mRho = value
		End Set
	End Property

	Public Property Alpha As Double
		Get
			Return mAlpha
		End Get
		Set(value As Double)
			mAlpha = value
		End Set
	End Property

	Public Property Tau As Double
		Get
			Return mTau
		End Get
		Set(value As Double)
			mTau = value
		End Set
	End Property

	''' <summary>
	''' With TipoCalc 1 the given value is returned: the window's GglSh reads it, so asking the
	''' window would recurse.
	''' </summary>
	Public Property Fshut As Double
		Get
			If mTipoCalc <> 1 Then RaiseEvent GetFshut()
			Return mFshut
		End Get
		Set(value As Double)
			mFshut = value
		End Set
	End Property

	'''<summary>Fshut di riferimento</summary>
	Public Property FshutRif As Double
		Get
			Return mFshutRif
		End Get
		Set(value As Double)
			mFshutRif = value
		End Set
	End Property

	Public Function Clone() As ClsScherm
		Return New ClsScherm With {.mTipoCalc = mTipoCalc, .mBesterna = mBesterna, .mRho = mRho, .mAlpha = mAlpha,
			.mTau = mTau, .mFshut = mFshut, .mFshutRif = mFshutRif}
	End Function

	Public Sub Apri(cnn As OleDb.OleDbConnection, ID As Integer)
		Apri(New OleDb.OleDbCommand("", cnn), ID)
	End Sub

	Public Sub Apri(cnn As SQLite.SQLiteConnection, ID As Integer)
		Apri(New SQLite.SQLiteCommand("", cnn), ID)
	End Sub

	''' <summary>
	''' A table missing from an older file leaves the screen as it is, as ClsFinestra.ApriOrient
	''' does.
	''' </summary>
	Private Sub Apri(cmd As IDbCommand, ID As Integer)
		Dim DR As IDataReader = ZenvozoIO.ApriParteFin(cmd, "finScherm", ID)
		If DR Is Nothing Then Exit Sub
		If DR.Read Then
			mTipoCalc = CByte(DR("tipoCalc"))
			mBesterna = CByte(DR("bEsterna"))
			mRho = CDbl(DR("rho"))
			mAlpha = CDbl(DR("alpha"))
			mTau = CDbl(DR("tau"))
			mFshut = CDbl(DR("fshut"))
			mFshutRif = CDbl(DR("fshutRif"))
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

	''' <summary>
	''' Stores the Fshut held, without asking the window.
	''' </summary>
	Private Sub Salva(cmd As IDbCommand, ID As Integer)
		cmd.CommandText = "INSERT INTO finScherm (ID, tipoCalc, bEsterna, rho, alpha, tau, fshut, fshutRif) VALUES " &
			"(@ID, @tipoCalc, @bEsterna, @rho, @alpha, @tau, @fshut, @fshutRif)"
		ZenvozoIO.Parametro(cmd, "@ID", ID)
		ZenvozoIO.Parametro(cmd, "@tipoCalc", mTipoCalc)
		ZenvozoIO.Parametro(cmd, "@bEsterna", mBesterna)
		ZenvozoIO.Parametro(cmd, "@rho", mRho)
		ZenvozoIO.Parametro(cmd, "@alpha", mAlpha)
		ZenvozoIO.Parametro(cmd, "@tau", mTau)
		ZenvozoIO.Parametro(cmd, "@fshut", mFshut)
		ZenvozoIO.Parametro(cmd, "@fshutRif", mFshutRif)
		cmd.ExecuteNonQuery()
	End Sub

	Public Sub Elimina(cnn As SQLite.SQLiteConnection, ID As Integer)
		Dim cmd As New SQLite.SQLiteCommand("DELETE FROM finScherm WHERE ID=@ID", cnn)
		cmd.Parameters.AddWithValue("@ID", ID)
		' A missing table is created empty, so there is nothing to delete.
		ZenvozoIO.ConTabella(Sub() cmd.ExecuteNonQuery(), Sub() CreaTab(cnn), False)
	End Sub

	Public Sub CreaTab(cnn As SQLite.SQLiteConnection)
		Dim cmd As New SQLite.SQLiteCommand("CREATE TABLE finScherm (ID INT DEFAULT 0, tipoCalc TINYINT DEFAULT 0, " &
			"bEsterna TINYINT DEFAULT 0, rho DOUBLE DEFAULT 0, alpha DOUBLE DEFAULT 0, tau DOUBLE DEFAULT 0, " &
			"fshut DOUBLE DEFAULT 1, fshutRif DOUBLE DEFAULT 1)", cnn)
		cmd.ExecuteNonQuery()
	End Sub
End Class
