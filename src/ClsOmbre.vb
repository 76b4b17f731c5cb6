''' <summary>
''' Shading of an element by orientation o (0 to 8): j = 0 horizon, 1 overhang, 2 fin, each with its
''' length L, height H and angle Ang. Tipo 0 belongs to a wall and is stored in parOrient keyed by
''' IDpar, tipo 1 to a window and is stored in finOrient keyed by ID.
''' </summary>
Public Class ClsOmbre
	Private ReadOnly mTipo As Byte
	Private ReadOnly mL(2, 8) As Double
	Private ReadOnly mH(2, 8) As Double
	Private ReadOnly mAng(2, 8) As Double
	Private ReadOnly mFshGl(8, 12) As Double
	Private ReadOnly mFshGlRif(8, 12) As Double
	''' <summary>
	''' Angle steps of the Clima's tables: Fhor every 10°, Fov and Ffin at 0, 30, 45 and 60°.
	''' </summary>
	Private Shared ReadOnly angHor As Double() = {0, 10, 20, 30, 40}
	Private Shared ReadOnly angOvFin As Double() = {0, 30, 45, 60}

	Public Property Clima As ClsClima

	Public Sub New(cli As ClsClima, tipo As Byte)
		Clima = cli
		mTipo = tipo
	End Sub

	Public Property L(j As Integer, o As Integer) As Double
		Get
			Return mL(j, o)
		End Get
		Set(value As Double)
			mL(j, o) = value
		End Set
	End Property

	Public Property H(j As Integer, o As Integer) As Double
		Get
			Return mH(j, o)
		End Get
		Set(value As Double)
			mH(j, o) = value
		End Set
	End Property

	Public Property Ang(j As Integer, o As Integer) As Double
		Get
			Return mAng(j, o)
		End Get
		Set(value As Double)
			mAng(j, o) = value
		End Set
	End Property

	Public Function Clone() As ClsOmbre
		Dim om As New ClsOmbre(Clima, mTipo)
		Array.Copy(mL, om.mL, mL.Length)
		Array.Copy(mH, om.mH, mH.Length)
		Array.Copy(mAng, om.mAng, mAng.Length)
		Return om
	End Function

	Private ReadOnly Property Tabella As String
		Get
			Return If(mTipo = 0, "parOrient", "finOrient")
		End Get
	End Property

	Private ReadOnly Property Chiave As String
		Get
			Return If(mTipo = 0, "IDpar", "ID")
		End Get
	End Property

	''' <summary>
	''' Reads one orientation row. Each missing L/H pair is skipped on its own, the angles are
	''' required.
	''' </summary>
	Public Sub Apri(DR As IDataReader)
		Dim o As Integer = CInt(DR("orient"))
		For j As Integer = 0 To 2
			Try
				mL(j, o) = CDbl(DR("L" & j))
				mH(j, o) = CDbl(DR("H" & j))
			Catch
			End Try
		Next
		mAng(0, o) = CDbl(DR("angOstrEst"))
		mAng(1, o) = CDbl(DR("angAggOrizz"))
		mAng(2, o) = CDbl(DR("angAggVert"))
	End Sub

	Public Sub Apri(cnn As SQLite.SQLiteConnection, ID As Integer)
		Dim cmd As New SQLite.SQLiteCommand(String.Format("SELECT * FROM {0} WHERE {1}=@ID ORDER BY orient", Tabella, Chiave), cnn)
		cmd.Parameters.AddWithValue("@ID", ID)
		Using dr As SQLite.SQLiteDataReader = cmd.ExecuteReader
			While dr.Read
				Apri(dr)
			End While
		End Using
	End Sub

	''' <summary>
	''' Updates the row of orientation o, which must exist. Tables without the L and H columns keep
	''' only the angles.
	''' </summary>
	Public Sub Salva(cnn As OleDb.OleDbConnection, ID As Integer, o As Integer)
		Dim cmd As New OleDb.OleDbCommand(String.Format("UPDATE {0} SET angOstrEst=?, angAggOrizz=?, angAggVert=? WHERE {1}=? AND orient=?", Tabella, Chiave), cnn)
		With cmd.Parameters
			.AddWithValue("@angOstrEst", mAng(0, o))
			.AddWithValue("@angAggOrizz", mAng(1, o))
			.AddWithValue("@angAggVert", mAng(2, o))
			.AddWithValue("@ID", ID)
			.AddWithValue("@orient", o)
		End With
		cmd.ExecuteNonQuery()
		Try
			cmd.CommandText = String.Format("UPDATE {0} SET L0=?, H0=?, L1=?, H1=?, L2=?, H2=? WHERE {1}=? AND orient=?", Tabella, Chiave)
			With cmd.Parameters
				.Clear()
				For j As Integer = 0 To 2
					.AddWithValue("@L" & j, mL(j, o))
					.AddWithValue("@H" & j, mH(j, o))
				Next
				.AddWithValue("@ID", ID)
				.AddWithValue("@orient", o)
			End With
			cmd.ExecuteNonQuery()
		Catch
		End Try
	End Sub

	Public Sub Salva(cnn As SQLite.SQLiteConnection, ID As Integer)
		Dim cmd As New SQLite.SQLiteCommand(String.Format("UPDATE {0} SET angOstrEst=@a0, angAggOrizz=@a1, angAggVert=@a2 WHERE {1}=@ID AND orient=@o", Tabella, Chiave), cnn)
		Dim cmdLH As New SQLite.SQLiteCommand(String.Format("UPDATE {0} SET L0=@L0, H0=@H0, L1=@L1, H1=@H1, L2=@L2, H2=@H2 WHERE {1}=@ID AND orient=@o", Tabella, Chiave), cnn)
		For o As Integer = 0 To 8
			cmd.Parameters.Clear()
			cmdLH.Parameters.Clear()
			For j As Integer = 0 To 2
				cmd.Parameters.AddWithValue("@a" & j, mAng(j, o))
				cmdLH.Parameters.AddWithValue("@L" & j, mL(j, o))
				cmdLH.Parameters.AddWithValue("@H" & j, mH(j, o))
			Next
			For Each c In {cmd, cmdLH}
				c.Parameters.AddWithValue("@ID", ID)
				c.Parameters.AddWithValue("@o", o)
			Next
			cmd.ExecuteNonQuery()
			Try
				cmdLH.ExecuteNonQuery()
			Catch
			End Try
		Next
	End Sub

	''' <summary>
	''' Value of a Clima table at angle ang, interpolated between its steps; past the last step it
	''' keeps the last value.
	''' </summary>
	Private Shared Function FattAng(ang As Double, passi As Double(), tab As Func(Of Integer, Double)) As Double
		Dim k As Integer = Array.FindIndex(passi, Function(a) ang <= a)
		If k = -1 Then Return tab(passi.Length - 1)
		If k = 0 Then Return tab(0)
		Return ZenvozoUtil.Interp(ang, passi(k - 1), passi(k), tab(k - 1), tab(k))
	End Function

	''' <summary>
	''' Horizon, overhang and fin factors of orientation o in month m; a horizontal surface (o = 0)
	''' has none.
	''' </summary>
	Private Function Fsh(o As Integer, m As Integer) As Double
		If o = 0 Then Return 1
		Return FattAng(mAng(0, o), angHor, Function(k) Clima.Fhor(m, o, k)) *
			FattAng(mAng(1, o), angOvFin, Function(k) Clima.Fov(m, o, k)) *
			FattAng(mAng(2, o), angOvFin, Function(k) Clima.Ffin(m, o, k))
	End Function

	Public Sub CalcFshGl(fshut As Double, o As Integer, m As Integer)
		mFshGl(o, m) = Fsh(o, m) * fshut
	End Sub

	Public ReadOnly Property FshGl(o As Integer, m As Integer) As Double
		Get
			Return mFshGl(o, m)
		End Get
	End Property

	Public Sub CalcFshGlRif(fshut As Double, o As Integer, m As Integer)
		mFshGlRif(o, m) = Fsh(o, m) * fshut
	End Sub

	Public ReadOnly Property FshGlRif(o As Integer, m As Integer) As Double
		Get
			Return mFshGlRif(o, m)
		End Get
	End Property
End Class
