''' <summary>
''' Glazing of a window, with its panes numbered 1 (outermost) to NrVetri. Its area comes from the
''' window (GetArea); a change of U tells the window to recompute its U (SetUcalc), a change of the
''' pane count makes it reload its Fw table (NrVetriChanged). Stored in finTrasp (g is Ggln) and
''' finVetri, one row per pane, keyed by the window's ID.
''' </summary>
Public Class ClsTrasp
	Public Event GetArea()
	Public Event SetUcalc()
	Public Event NrVetriChanged()
	Private mArea As Double
	Private mU As Double
	Private mGgln As Double
	Private mEpsEst As Double = 0.837
	Private mIndSpess As Byte
	Private mIndEps As Byte
	Private mIndGas As Byte
	' No panes until the count is given, so a count of 1 also makes the window load its Fw.
	Private mVetri As New List(Of ClsVetro)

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

	'''<summary>Trasmittanza di energia solare totale a incidenza normale</summary>
	Public Property Ggln As Double
		Get
			Return mGgln
		End Get
		Set(value As Double)
			mGgln = value
		End Set
	End Property

	Public ReadOnly Property Ggl As Double
		Get
			Return 0.9 * Ggln
		End Get
	End Property

	Public Property EpsEst As Double
		Get
			Return mEpsEst
		End Get
		Set(value As Double)
			mEpsEst = value
		End Set
	End Property

	Public Property IndSpess As Byte
		Get
			Return mIndSpess
		End Get
		Set(value As Byte)
			mIndSpess = value
		End Set
	End Property

	Public Property IndEps As Byte
		Get
			Return mIndEps
		End Get
		Set(value As Byte)
			mIndEps = value
		End Set
	End Property

	Public Property IndGas As Byte
		Get
			Return mIndGas
		End Get
		Set(value As Byte)
			mIndGas = value
		End Set
	End Property

	''' <summary>
	''' A new count keeps the panes that remain and adds uncoated ones.
	''' </summary>
	Public Property NrVetri As Integer
		Get
			Return mVetri.Count
		End Get
		Set(value As Integer)
			If value <> mVetri.Count Then
				Do While mVetri.Count > value
					mVetri.RemoveAt(mVetri.Count - 1)
				Loop
				Do While mVetri.Count < value
					mVetri.Add(New ClsVetro)
				Loop
				RaiseEvent NrVetriChanged()
			End If
		End Set
	End Property

	'''<summary>Vetro i-esimo, da 1 (esterno) a NrVetri</summary>
	Default Public ReadOnly Property Vetro(i As Integer) As ClsVetro
		Get
			Return mVetri(i - 1)
		End Get
	End Property

	Public Function Clone() As ClsTrasp
		Dim t As New ClsTrasp With {.mArea = mArea, .mU = mU, .mGgln = mGgln, .mEpsEst = mEpsEst,
			.mIndSpess = mIndSpess, .mIndEps = mIndEps, .mIndGas = mIndGas}
		t.mVetri = mVetri.Select(Function(v) New ClsVetro With {.epsInt = v.epsInt, .epsEst = v.epsEst}).ToList
		Return t
	End Function

	Public Sub Apri(cnn As OleDb.OleDbConnection, ID As Integer)
		Apri(New OleDb.OleDbCommand("", cnn), ID)
	End Sub

	Public Sub Apri(cnn As SQLite.SQLiteConnection, ID As Integer)
		Apri(New SQLite.SQLiteCommand("", cnn), ID)
	End Sub

	''' <summary>
	''' U and g are set without events, so a U loaded with the window stays as stored; the pane
	''' count goes through NrVetri so the window loads its Fw. A table missing from an older file
	''' leaves the glazing (or its panes) as it is, as ClsFinestra.ApriOrient does.
	''' </summary>
	Private Sub Apri(cmd As IDbCommand, ID As Integer)
		Dim DR As IDataReader = ZenvozoIO.ApriParteFin(cmd, "finTrasp", ID)
		If DR Is Nothing Then Exit Sub
		If Not DR.Read Then
			DR.Close()
			Exit Sub
		End If
		mU = CDbl(DR("U"))
		mGgln = CDbl(DR("g"))
		Dim n As Integer = CInt(DR("nrVetri"))
		DR.Close()
		NrVetri = n
		cmd.CommandText = "SELECT * FROM finVetri WHERE ID=@ID ORDER BY nr"
		cmd.Parameters.Clear()
		ZenvozoIO.Parametro(cmd, "@ID", ID)
		Try
			DR = cmd.ExecuteReader
		Catch
			Exit Sub
		End Try
		Do While DR.Read
			Dim i As Integer = CInt(DR("nr"))
			If i >= 1 And i <= NrVetri Then
				Me(i).epsInt = CDbl(DR("epsInt"))
				Me(i).epsEst = CDbl(DR("epsEst"))
			End If
		Loop
		DR.Close()
	End Sub

	Public Sub Salva(cnn As OleDb.OleDbConnection, ID As Integer)
		Salva(New OleDb.OleDbCommand("", cnn), ID)
	End Sub

	''' <summary>
	''' Missing tables are created and the rows written again.
	''' </summary>
	Public Sub Salva(cnn As SQLite.SQLiteConnection, ID As Integer)
		ZenvozoIO.ConTabella(Sub() Salva(New SQLite.SQLiteCommand("", cnn), ID), Sub() Elimina(cnn, ID))
	End Sub

	Private Sub Salva(cmd As IDbCommand, ID As Integer)
		cmd.CommandText = "INSERT INTO finTrasp (ID, U, g, nrVetri) VALUES (@ID, @U, @g, @nrVetri)"
		ZenvozoIO.Parametro(cmd, "@ID", ID)
		ZenvozoIO.Parametro(cmd, "@U", mU)
		ZenvozoIO.Parametro(cmd, "@g", mGgln)
		ZenvozoIO.Parametro(cmd, "@nrVetri", NrVetri)
		cmd.ExecuteNonQuery()
		cmd.CommandText = "INSERT INTO finVetri (ID, nr, epsInt, epsEst) VALUES (@ID, @nr, @epsInt, @epsEst)"
		For i As Integer = 1 To NrVetri
			cmd.Parameters.Clear()
			ZenvozoIO.Parametro(cmd, "@ID", ID)
			ZenvozoIO.Parametro(cmd, "@nr", i)
			ZenvozoIO.Parametro(cmd, "@epsInt", Me(i).epsInt)
			ZenvozoIO.Parametro(cmd, "@epsEst", Me(i).epsEst)
			cmd.ExecuteNonQuery()
		Next
	End Sub

	''' <summary>
	''' Deletes the glazing and its panes; missing tables are created empty (both, or the one
	''' lacking), so there is nothing to delete.
	''' </summary>
	Public Sub Elimina(cnn As SQLite.SQLiteConnection, ID As Integer)
		For Each tabella As String In {"finTrasp", "finVetri"}
			Dim cmd As New SQLite.SQLiteCommand(String.Format("DELETE FROM {0} WHERE ID=@ID", tabella), cnn)
			cmd.Parameters.AddWithValue("@ID", ID)
			' A missing table is created empty, so there is nothing to delete.
			ZenvozoIO.ConTabella(Sub() cmd.ExecuteNonQuery(), Sub() CreaTab(cnn, tabella), False)
		Next
	End Sub

	Public Sub CreaTab(cnn As SQLite.SQLiteConnection)
		CreaTab(cnn, "finTrasp")
		CreaTab(cnn, "finVetri")
	End Sub

	Private Sub CreaTab(cnn As SQLite.SQLiteConnection, tabella As String)
		Dim cmd As New SQLite.SQLiteCommand("", cnn)
		If tabella = "finTrasp" Then
			cmd.CommandText = "CREATE TABLE finTrasp (ID INT DEFAULT 0, U DOUBLE DEFAULT 0, g DOUBLE DEFAULT 0, nrVetri TINYINT DEFAULT 1)"
		Else
			cmd.CommandText = "CREATE TABLE finVetri (ID INT DEFAULT 0, nr TINYINT DEFAULT 1, epsInt DOUBLE DEFAULT 0.837, epsEst DOUBLE DEFAULT 0.837)"
		End If
		cmd.ExecuteNonQuery()
	End Sub
End Class

''' <summary>
''' One pane of a glazing: emissivities of its inner and outer faces (0.837 uncoated glass).
''' </summary>
Public Class ClsVetro
	Public epsInt As Double = 0.837
	Public epsEst As Double = 0.837
End Class
