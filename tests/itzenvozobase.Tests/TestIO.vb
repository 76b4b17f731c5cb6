''' <summary>
''' The user databases and the archive lists that fill the program's grids.
''' </summary>
Public Class TestIO
	''' <summary>
	''' Runs each statement in turn and keeps no result. cnn is late-bound, so the same helper
	''' serves SQLite and OLE DB connections.
	''' </summary>
	Private Shared Sub Esegui(cnn As Object, ParamArray sql() As String)
		For Each s In sql
			Dim cmd = cnn.CreateCommand()
			cmd.CommandText = s
			cmd.ExecuteNonQuery()
		Next
	End Sub

	''' <summary>
	''' Returns the first column of every row as text, in query order, so numbers compare as strings
	''' such as '5.5'.
	''' </summary>
	Private Shared Function Valori(cnn As Object, sql As String) As List(Of String)
		Dim l As New List(Of String)
		Dim cmd = cnn.CreateCommand()
		cmd.CommandText = sql
		Using dr As IDataReader = cmd.ExecuteReader()
			While dr.Read()
				l.Add(dr(0).ToString)
			End While
		End Using
		Return l
	End Function

	''' <summary>
	''' A marker table made before closing must still be there after ApriConnUte and IniClimaUte,
	''' which shows the reopened connection points to the same file. bDatiServer stays False.
	''' </summary>
	<Fact>
	Sub SecondoAvvioRiusaIDatabaseUtente()
		Ambiente.Avvia()
		Assert.True(IO.File.Exists(ZenvozoIO.percorsoUte & "/percorsoDb.txt"))
		Esegui(ZenvozoIO.connUte, "CREATE TABLE IF NOT EXISTS segno (x)")
		ZenvozoIO.connUte.Close()
		ZenvozoIO.ApriConnUte()
		ZenvozoIO.IniClimaUte()
		Assert.Equal(ConnectionState.Open, ZenvozoIO.connUte.State)
		Assert.Contains("segno", Valori(ZenvozoIO.connUte, "SELECT name FROM sqlite_master"))
		Assert.False(ZenvozoIO.bDatiServer)
	End Sub

	''' <summary>
	''' A zenvozoU.temp marker in the database folder makes ApriConnUte show a single dialog
	''' starting with 'Database condiviso'. It also leaves the connection closed and creates no
	''' zenvozoU.db.
	''' </summary>
	<Fact>
	Sub DatabaseTenutoDaAltraIstanzaFermaLApertura()
		Ambiente.Avvia()
		Dim cartella As String = IO.Path.Combine(Ambiente.CartellaTest, "condivisa")
		IO.Directory.CreateDirectory(cartella)
		IO.File.WriteAllText(IO.Path.Combine(cartella, "zenvozoU.temp"), "")
		Try
			ZenvozoIO.percorsoDb = cartella
			Dim visti = Ambiente.ConDialoghi(Sub() ZenvozoIO.ApriConnUte(), Sub(f) f.Close())
			Assert.StartsWith("Database condiviso", Assert.Single(visti))
			Assert.Equal(ConnectionState.Closed, ZenvozoIO.connUte.State)
			Assert.False(IO.File.Exists(IO.Path.Combine(cartella, "zenvozoU.db")))
		Finally
			' The path and the connection are shared state, so they are restored and reopened even
			' when an assertion fails.
			ZenvozoIO.percorsoDb = Ambiente.CartellaTest
			ZenvozoIO.ApriConnUte()
		End Try
	End Sub

	''' <summary>
	''' With bDatiServer set, ChiudiConnServer is expected to copy zenvozoU.db from the temp folder
	''' into percorsoDb and delete the marker there.
	''' </summary>
	<Fact>
	Sub ChiudiConnServerRiportaIlDatabaseDaTemp()
		Ambiente.Avvia()
		Dim cartella As String = IO.Path.Combine(Ambiente.CartellaTest, "server")
		IO.Directory.CreateDirectory(cartella)
		Dim temp As String = My.Computer.FileSystem.SpecialDirectories.Temp & "/zenvozoU.db"
		IO.File.WriteAllText(temp, "copia di lavoro")
		IO.File.WriteAllText(IO.Path.Combine(cartella, "zenvozoU.temp"), "")
		Try
			ZenvozoIO.percorsoDb = cartella
			ZenvozoIO.bDatiServer = True
			ZenvozoIO.ChiudiConnServer()
			Assert.Equal("copia di lavoro", IO.File.ReadAllText(IO.Path.Combine(cartella, "zenvozoU.db")))
			Assert.False(IO.File.Exists(IO.Path.Combine(cartella, "zenvozoU.temp")))
		Finally
			' Restores the shared flag and path and removes the temp copy this test wrote.
			ZenvozoIO.bDatiServer = False
			ZenvozoIO.percorsoDb = Ambiente.CartellaTest
			IO.File.Delete(temp)
		End Try
	End Sub

	''' <summary>
	''' Each provider gets a fresh table t with rows 1 and 2. The first call adds the missing column
	''' k, leaving 3 in row 1 and 5.5 in row 2. The second call finds k present and changes only row
	''' 1, to 7.
	''' </summary>
	<Fact>
	Sub UpdateCampoAggiungeLaColonnaMancante()
		Ambiente.Avvia()
		Dim file As String = Ambiente.NuovoFile("campo")
		For Each cnn In {New SQLite.SQLiteConnection("Data Source=" & file).OpenAndReturn(), Ambiente.ConnOleDb(file)}
			Esegui(cnn, "DROP TABLE IF EXISTS t", "CREATE TABLE t (ID INTEGER)", "INSERT INTO t VALUES (1)", "INSERT INTO t VALUES (2)")
			ZenvozoIO.UpdateCampo(cnn, "t", "k", "DOUBLE", 3, 5.5, 2)
			Assert.Equal({"3", "5.5"}, Valori(cnn, "SELECT k FROM t ORDER BY ID"))
			ZenvozoIO.UpdateCampo(cnn, "t", "k", "DOUBLE", 3, 7, 1, "ID", 1)
			Assert.Equal({"7", "5.5"}, Valori(cnn, "SELECT k FROM t ORDER BY ID"))
			cnn.Close()
		Next
	End Sub

	''' <summary>
	''' Row 3's NULL is not copied, so b keeps its default 0 there, while the real 0 of row 2 is
	''' copied.
	''' </summary>
	<Fact>
	Sub CopiaColonnaSaltaIValoriNonNumerici()
		Ambiente.Avvia()
		Using cnn = New SQLite.SQLiteConnection("Data Source=" & Ambiente.NuovoFile("copia")).OpenAndReturn()
			Esegui(cnn, "CREATE TABLE t (ID INTEGER, a DOUBLE, b DOUBLE DEFAULT 0)",
				   "INSERT INTO t (ID, a) VALUES (1, 2.5), (2, 0), (3, NULL), (4, 4)")
			ZenvozoIO.CopiaColonna(cnn, "t", "ID", "a", "b")
			Assert.Equal({"2.5", "0", "0", "4"}, Valori(cnn, "SELECT b FROM t ORDER BY ID"))
		End Using
	End Sub

	''' <summary>
	''' The columns carry the names CaricaMat looks up and hides by, such as colR and colMassaSup.
	''' With no new-row line, Rows.Count is the number of loaded rows.
	''' </summary>
	Private Shared Function GrigliaMateriali() As DataGridView
		Dim grd As New DataGridView With {.AllowUserToAddRows = False}
		For Each c In {"colCat", "colDescr", "colSpess", "colRho", "colLambda", "colCp", "colMu", "colMassaSup", "colR", "colRigDin", "colDina"}
			grd.Columns.Add(c, c)
		Next
		Return grd
	End Function

	<Fact>
	Sub CaricaMatDaiDueArchiviConPaginazione()
		Ambiente.Avvia()
		Dim grd = GrigliaMateriali()
		Dim lbl As New Label, btn As New Button
		' User archive: no category and no company lists the rows with nr=0.
		ZenvozoForm.CaricaMat(grd, lbl, btn, "", "", "ute", 0, 5)
		' The page of five shows rows 1-5 of 7 with the next button enabled. From offset 5 only
		' rows 6-7 remain and the button turns off. The trailing 1 narrows the list to four rows.
		Assert.Equal(5, grd.Rows.Count)
		Assert.Equal("Elementi 1-5 di 7", lbl.Text)
		Assert.True(btn.Enabled)
		ZenvozoForm.CaricaMat(grd, lbl, btn, "", "", "ute", 5, 5)
		Assert.Equal("Elementi 6-7 di 7", lbl.Text)
		Assert.False(btn.Enabled)
		ZenvozoForm.CaricaMat(grd, lbl, btn, "", "", "ute", 0, 50, 1)
		Assert.Equal("Elementi 1-4 di 4", lbl.Text)
		' Reference archive by category and norm; MUR shows surface mass and resistance.
		ZenvozoForm.CaricaMat(grd, lbl, btn, "MUR", "", "UNI10351", 0, 50)
		' MUR of UNI10351 gives four rows, and R is spess / lambda, checked to three decimals.
		Assert.Equal(4, grd.Rows.Count)
		Assert.True(grd.Columns("colMassaSup").Visible)
		Assert.False(grd.Columns("colRho").Visible)
		Dim r = grd.Rows(0)
		Assert.Equal(CDbl(r.Cells("colSpess").Value) / CDbl(r.Cells("colLambda").Value), CDbl(r.Cells("colR").Value), 3)
		' no category ("Tutti"): every category of the norm
		ZenvozoForm.CaricaMat(grd, lbl, btn, "", "", "UNI10351", 0, 50)
		' With no category, the whole norm (32 rows) fits one page of 50. An empty archive name
		' loads nothing.
		Assert.Equal("Elementi 1-32 di 32", lbl.Text)
		ZenvozoForm.CaricaMat(grd, lbl, btn, "", "", "", 0, 50)
		Assert.Equal(0, grd.Rows.Count)
	End Sub

	''' <summary>
	''' The shared connection is swapped for a new archive holding one EPS row. The first call, with
	''' the trailing 1, loads no row but adds the bDina column. The second call lists EPS with R =
	''' 0.1 / 0.04 = 2.5, and no table other than paretiMat and sdvar appears.
	''' </summary>
	<Fact>
	Sub CaricaMatAggiornaUnArchivioSenzaBDina()
		Ambiente.Avvia()
		Dim vecchia = ZenvozoIO.connUte
		Try
			ZenvozoIO.connUte = New SQLite.SQLiteConnection("Data Source=" & Ambiente.NuovoFile("archivio")).OpenAndReturn()
			ZenvozoIO.CreaTabMateriali(ZenvozoIO.connUte)
			ZenvozoIO.CreaTabParetiMat(ZenvozoIO.connUte)
			ZenvozoIO.CreaTabSdVar(ZenvozoIO.connUte)
			Esegui(ZenvozoIO.connUte, "INSERT INTO materiali (ID, cat, descr, spess, rho, lambda, c, mu) VALUES (1, 'ISO', 'EPS', 0.1, 20, 0.04, 1450, 60)")
			Dim grd = GrigliaMateriali()
			ZenvozoForm.CaricaMat(grd, New Label, New Button, "ISO", "UTE", "azienda", 0, 50, 1)
			Assert.Equal(0, grd.Rows.Count)
			Assert.Contains("bDina", Valori(ZenvozoIO.connUte, "SELECT name FROM pragma_table_info('materiali')"))
			ZenvozoForm.CaricaMat(grd, New Label, New Button, "ISO", "UTE", "azienda", 0, 50)
			Assert.Equal(2.5, CDbl(grd.Rows(0).Cells("colR").Value), 6)
			Assert.Equal({"paretiMat", "sdvar"}, Valori(ZenvozoIO.connUte, "SELECT name FROM sqlite_master WHERE name<>'materiali' ORDER BY name"))
		Finally
			' Restores the shared connection so that later tests use the usual archive.
			ZenvozoIO.connUte.Close()
			ZenvozoIO.connUte = vecchia
		End Try
	End Sub

	''' <summary>
	''' InitCboCat puts 'Tutti' first. CaricaPareti returns the number of matches, 3, while the grid
	''' gets at most two rows. The filter 'cantina' finds one wall with U 1.48, and a first argument
	''' of -1 matches nothing.
	''' </summary>
	<Fact>
	Sub CategorieEPareteDiRiferimento()
		Ambiente.Avvia()
		Dim cbo As New ComboBox
		ZenvozoForm.InitCboCat(cbo)
		Assert.Equal("Tutti", cbo.Items(0))
		Assert.Contains("ISO - Isolanti", cbo.Items.Cast(Of String))
		Dim grd As New DataGridView With {.AllowUserToAddRows = False}
		For Each c In {"descr", "spess", "massaSup", "U"}
			grd.Columns.Add(c, c)
		Next
		Assert.Equal(3, ZenvozoIO.CaricaPareti(1, grd, "", 1, 2, 0))
		Assert.Equal(2, grd.Rows.Count)
		Assert.Equal("1", grd.Rows(0).HeaderCell.Value)
		Assert.Equal(1, ZenvozoIO.CaricaPareti(2, grd, "cantina", 1, 10, 0))
		Assert.Equal(1.48, grd.Rows(0).Cells("U").Value)
		Assert.Equal(0, ZenvozoIO.CaricaPareti(-1, grd, "", 1, 10, 0))
	End Sub

	''' <summary>
	''' Total 45, start 20 and page 20 show 21-40 with both buttons on. From start 40 the end is
	''' capped at 45 and the next button turns off.
	''' </summary>
	<Fact>
	Sub ScriviNrMostraLaPagina()
		Dim prec As New Button, succ As New Button, lbl As New Label
		ZenvozoIO.ScriviNr(45, 20, 20, prec, succ, lbl)
		Assert.Equal("Elementi 21-40 di 45", lbl.Text)
		Assert.True(prec.Enabled And succ.Enabled)
		ZenvozoIO.ScriviNr(45, 40, 20, prec, succ, lbl)
		Assert.Equal("Elementi 41-45 di 45", lbl.Text)
		Assert.False(succ.Enabled)
	End Sub
End Class
