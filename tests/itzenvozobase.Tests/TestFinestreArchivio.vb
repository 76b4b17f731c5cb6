''' <summary>
''' Windows in the user archive (SQLite) and in a project file (Jet stand-in), with their parts.
''' </summary>
Public Class TestFinestreArchivio
	''' <summary>
	''' An optional checkbox column comes first, then nTesto text columns. No blank new row is
	''' added.
	''' </summary>
	Friend Shared Function Griglia(spunta As Boolean, nTesto As Integer) As DataGridView
		Dim g As New DataGridView With {.AllowUserToAddRows = False}
		If spunta Then g.Columns.Add(New DataGridViewCheckBoxColumn)
		For i As Integer = 1 To nTesto
			g.Columns.Add("c" & i, "c" & i)
		Next
		Return g
	End Function

	''' <summary>
	''' Returns the first column of the first row. SQLite counts come back as Long.
	''' </summary>
	Friend Shared Function Esegui(cnn As SQLite.SQLiteConnection, sql As String) As Object
		Return New SQLite.SQLiteCommand(sql, cnn).ExecuteScalar
	End Function

	''' <summary>
	''' The row whose first cell equals descr, or Nothing if there is none. It throws if there are
	''' several.
	''' </summary>
	Private Shared Function Riga(grd As DataGridView, descr As String) As DataGridViewRow
		Return grd.Rows.Cast(Of DataGridViewRow).SingleOrDefault(Function(r) CStr(r.Cells(0).Value) = descr)
	End Function

	<Fact>
	Sub ArchivioSalvaPerDescrizioneApreElencaElimina()
		Dim f = TestFinestre.Campione()
		' A unique description, so reruns against the shared archive do not collide.
		f.Descr = "Archivio " & Guid.NewGuid.ToString("N")
		f.Telaio.IndMat = 7
		f.Trasp(2).epsEst = 0.1
		f.Oscur.DeltaR = 0.15 : f.Oscur.Fshut = 0.6
		f.Scherm.TipoCalc = 1 : f.Scherm.Fshut = 0.5
		f.IndQ = 4
		Dim U As Double = f.U
		' Glass 1.1·1.44 = 1.584, frame 1.5·0.36 = 0.54, and edge 0.11·5 with frame material 7 and
		' a low-e face. Total 2.674 / 1.8 ≈ 1.486.
		Assert.Equal((1.584 + 0.54 + 0.11 * 5) / 1.8, U, 6)
		Dim cnn = ZenvozoIO.connUte
		' Nessuna before the first save. A new description saves without asking and returns Sì.
		Dim b = ZenvozoIO.Salva.Nessuna
		f.Salva(cnn, b)
		Assert.Equal(ZenvozoIO.Salva.Sì, b)
		Dim grd = Griglia(False, 4)
		ZenvozoIO.CaricaFinestre(grd, f.Descr)
		' The archive ID sits in the row header, and g is in column 3.
		Dim ID As Integer = CInt(Riga(grd, f.Descr).HeaderCell.Value)
		Assert.Equal(0.6, CDbl(Riga(grd, f.Descr).Cells(3).Value))

		Dim g As New ClsFinestra(ZenvozoIO.Prog.Clima)
		g.Apri(cnn, ID)
		Assert.Equal(U, g.U, 9)
		Assert.Equal(0.6, g.Trasp.Ggln)
		Assert.Equal(0.1, g.Trasp(2).epsEst)
		Assert.Equal(7, g.Telaio.IndMat)
		Assert.Equal(1.5, g.Telaio.U)
		Assert.Equal(0.6, g.Oscur.Fshut)
		Assert.Equal(0.15, g.Oscur.DeltaR)
		Assert.Equal(0.5, g.Scherm.Fshut)
		Assert.Equal(5, g.GiuntoTrasp.LunghTot)
		Assert.Equal(2.5, g.Q)

		' same description: asked through a message box, then kept under its ID
		f.Trasp.Ggln = 0.5
		b = ZenvozoIO.Salva.Nessuna
		' A save under an existing description raises exactly one box, answered Yes.
		Dim visti = Ambiente.ConDialoghi(Sub() f.Salva(cnn, b), Sub(frm) frm.DialogResult = DialogResult.Yes)
		Assert.Single(visti)
		Assert.Equal(ZenvozoIO.Salva.Sì, b)
		f.Trasp.Ggln = 0.4
		f.Q = 3
		' With SìTutti the overwrite goes through without any dialog.
		b = ZenvozoIO.Salva.SìTutti
		Assert.Empty(Ambiente.ConDialoghi(Sub() f.Salva(cnn, b), Sub(frm) frm.Close()))
		ZenvozoIO.CaricaFinestre(grd, f.Descr)
		' Still one row, with the same ID: it was overwritten, not added.
		Assert.Equal(1, grd.Rows.Count)
		Assert.Equal(CStr(ID), CStr(grd.Rows(0).HeaderCell.Value))
		Assert.Equal(0.4, CDbl(grd.Rows(0).Cells(3).Value))
		' Two panes, two finVetri rows: the overwrite does not duplicate parts.
		Assert.Equal(2L, Esegui(cnn, "SELECT COUNT(*) FROM finVetri WHERE ID=" & ID))
		g.Apri(cnn, ID)
		Assert.Equal(3, g.Q)

		Dim altra = TestFinestre.Campione()
		altra.Descr = f.Descr & " bis"
		b = ZenvozoIO.Salva.Nessuna
		altra.Salva(cnn, b)
		ZenvozoIO.CaricaFinestre(grd, altra.Descr)
		' A new description gets a new ID, the highest in the table.
		Assert.Equal(CStr(CLng(Esegui(cnn, "SELECT MAX(ID) FROM finestre"))), CStr(grd.Rows(0).HeaderCell.Value))

		f.Elimina(cnn, ID)
		ZenvozoIO.CaricaFinestre(grd, f.Descr)
		Assert.Null(Riga(grd, f.Descr))
		' Elimina clears every part table for that ID.
		For Each t In {"finTelaio", "finTrasp", "finVetri", "finOscur", "finScherm", "finGiunti"}
			Assert.Equal(0L, Esegui(cnn, String.Format("SELECT COUNT(*) FROM {0} WHERE ID={1}", t, ID)))
		Next
	End Sub

	''' <summary>
	''' The overwrite question goes through FrmSalvaProgToArch, whose buttons set DR.
	''' </summary>
	<Fact>
	Sub SovrascritturaChiestaConFrmSalvaProgToArch()
		Dim f = TestFinestre.Campione()
		f.Descr = "Dialogo " & Guid.NewGuid.ToString("N")
		Dim b = ZenvozoIO.Salva.SìTutti
		f.Salva(ZenvozoIO.connUte, b)
		' Each case is the button text, the expected answer, and the g expected in the archive
		' afterwards. No a tutti keeps 0.6, and Sì stores 0.3.
		For Each caso In {("No a tutti", ZenvozoIO.Salva.NoTutti, 0.6), ("Sì", ZenvozoIO.Salva.Sì, 0.3)}
			f.Trasp.Ggln = 0.3
			b = ZenvozoIO.Salva.Sì
			Ambiente.ConDialoghi(Sub() f.Salva(ZenvozoIO.connUte, b),
								 Sub(frm) frm.Controls.OfType(Of Button).Single(Function(x) x.Text = caso.Item1).PerformClick())
			Assert.Equal(caso.Item2, b)
			Dim grd = Griglia(False, 4)
			ZenvozoIO.CaricaFinestre(grd, f.Descr)
			Assert.Equal(caso.Item3, CDbl(grd.Rows(0).Cells(3).Value))
		Next
		' "No a tutti" already given: the window stays as it is, unasked.
		f.Trasp.Ggln = 0.2
		b = ZenvozoIO.Salva.NoTutti
		' With NoTutti already set, no box appears and nothing is written.
		Assert.Empty(Ambiente.ConDialoghi(Sub() f.Salva(ZenvozoIO.connUte, b), Sub(frm) frm.Close()))
		Dim elenco = Griglia(False, 4)
		ZenvozoIO.CaricaFinestre(elenco, f.Descr)
		Assert.Equal(0.3, CDbl(elenco.Rows(0).Cells(3).Value))
	End Sub

	''' <summary>
	''' A project file: its tables are the caller's, except finGiunti, which ClsGiunto makes; an
	''' older file without finScherm still opens.
	''' </summary>
	<Fact>
	Sub ProgettoConOrientamentiEFileSenzaFinScherm()
		Dim f = TestFinestre.Campione()
		f.Ombre.Ang(1, 1) = 30 : f.Ombre.L(1, 1) = 0.5
		f.Oscur.Fshut = 0.6
		Dim file = Ambiente.NuovoFile("prog")
		Using s As New SQLite.SQLiteConnection("Data Source=" & file)
			s.Open()
			' The window tables are made without a Clima. finScherm and finGiunti are then
			' dropped, and the project tables finProg and finOrient are added.
			Call New ClsFinestra(Nothing).CreaTab(s)
			For Each comando As String In {"DROP TABLE finScherm", "DROP TABLE finGiunti",
					"CREATE TABLE finProg (IDzona INT, IDstrutt INT, IDfin INT, IDprog INT)",
					"CREATE TABLE finOrient (ID INT, orient INT, nr INT, angOstrEst DOUBLE, angAggOrizz DOUBLE, angAggVert DOUBLE, L0 DOUBLE, H0 DOUBLE, L1 DOUBLE, H1 DOUBLE, L2 DOUBLE, H2 DOUBLE)"}
				Esegui(s, comando)
			Next
		End Using
		Dim cnn = Ambiente.ConnOleDb(file)
		' Saved under ID 7 in the project file.
		f.Salva(cnn, 7)
		' Links window 7 in finProg with IDzona 1, IDstrutt 2 and IDprog 3.
		f.Salva(cnn, 1, 2, 7, 3)
		f.Ombre.H(1, 1) = 0.2
		' Orientations are saved after H is changed, so the change must reach the file.
		f.SalvaOrient(cnn, 7)
		Dim g As New ClsFinestra(ZenvozoIO.Prog.Clima)
		g.Apri(cnn, 7)
		g.ApriOrient(cnn, 7)
		cnn.Close()
		Assert.Equal(f.U, g.U, 9)
		Assert.Equal(0.6, g.Oscur.Fshut)
		' With finScherm missing, the screen keeps calculation type 0.
		Assert.Equal(0, g.Scherm.TipoCalc)
		' The edge length survives, so finGiunti was created again on save.
		Assert.Equal(5, g.GiuntoTrasp.LunghTot)
		Assert.Equal(1, g.Nr(1))
		Assert.Equal(0.2, g.Ombre.H(1, 1))
		Assert.Equal(f.Asol(1, 7), g.Asol(1, 7), 9)

		Using s As New SQLite.SQLiteConnection("Data Source=" & file)
			s.Open()
			' SalvaOrient writes nine rows for window 7.
			Assert.Equal(9L, Esegui(s, "SELECT COUNT(*) FROM finOrient WHERE ID=7"))
			Assert.Equal("1 2 3", Esegui(s, "SELECT IDzona || ' ' || IDstrutt || ' ' || IDprog FROM finProg WHERE IDfin=7"))
			Dim h As New ClsFinestra(ZenvozoIO.Prog.Clima)
			h.ApriOrient(s, 7)
			Assert.Equal(30, h.Ombre.Ang(1, 1))
			Assert.Equal(0.5, h.Ombre.L(1, 1))
			Dim k As New ClsFinestra(ZenvozoIO.Prog.Clima)
			Using dr = New SQLite.SQLiteCommand("SELECT * FROM finOrient WHERE ID=7 AND orient=1", s).ExecuteReader
				dr.Read()
				' ApriOrient can also read one row from a reader already positioned on orientation
				' 1.
				k.ApriOrient(dr)
			End Using
			Assert.Equal(1, k.Nr(1))
			Assert.Equal(0.2, k.Ombre.H(1, 1))
		End Using
	End Sub

	''' <summary>
	''' An older archive lacking part tables: Salva creates them, Apri leaves the part as it is.
	''' </summary>
	<Fact>
	Sub ArchivioConTabelleDelleParteMancanti()
		Dim f = TestFinestre.Campione()
		f.Trasp(1).epsInt = 0.2
		f.Scherm.TipoCalc = 1 : f.Scherm.Fshut = 0.5
		Using s As New SQLite.SQLiteConnection("Data Source=" & Ambiente.NuovoFile("arch"))
			s.Open()
			' All tables are created, then four part tables are dropped, to play an older archive.
			f.CreaTab(s)
			For Each t In {"finTelaio", "finVetri", "finOscur", "finScherm"}
				Esegui(s, "DROP TABLE " & t)
			Next
			f.Salva(s, 1)
			Dim g As New ClsFinestra(ZenvozoIO.Prog.Clima)
			' The parts come back after Salva, so Salva recreated the dropped tables.
			g.Apri(s, 1)
			Assert.Equal(0.2, g.Trasp(1).epsInt)
			Assert.Equal(1.5, g.Telaio.U)
			Assert.Equal(0.5, g.Scherm.Fshut)
			' With finScherm gone again, Apri leaves the screen at its defaults while the panes
			' still load.
			Esegui(s, "DROP TABLE finScherm")
			Dim h As New ClsFinestra(ZenvozoIO.Prog.Clima)
			h.Apri(s, 1)
			Assert.Equal(0, h.Scherm.TipoCalc)
			Assert.Equal(0.2, h.Trasp(1).epsInt)
			' panel layers of an older archive: pannMat keyed by IDfin
			Esegui(s, "DROP TABLE pannelliMat")
			' The older layout keys panel layers by IDfin. Elimina must still run with it in
			' place.
			Esegui(s, "CREATE TABLE pannMat (IDfin INTEGER, IDpar INTEGER, nr INTEGER, descr TEXT)")
			Esegui(s, "INSERT INTO pannMat VALUES (1, 0, 1, 'Pannello')")
			h.Elimina(s, 1)
			Assert.Equal(0L, Esegui(s, "SELECT COUNT(*) FROM finScherm"))
			Assert.Equal(0L, Esegui(s, "SELECT COUNT(*) FROM pannelliMat WHERE ID=1"))
		End Using
	End Sub

	<Fact>
	Sub ImportaDaArchivioNeiDueProvider()
		Dim f = TestFinestre.Campione()
		Dim file = Ambiente.NuovoFile("imp")
		Using s As New SQLite.SQLiteConnection("Data Source=" & file)
			s.Open()
			Dim b = ZenvozoIO.Salva.Nessuna
			f.Salva(s, b)
			Dim grd = Griglia(True, 4)
			Dim cmd As IDbCommand = New SQLite.SQLiteCommand("", s)
			' LoadGrdImp puts the ID in the row header and U in column 3.
			f.LoadGrdImp(cmd, grd)
			Assert.Equal("1", CStr(grd.Rows(0).HeaderCell.Value))
			Assert.Equal(f.U, CDbl(grd.Rows(0).Cells(3).Value), 9)
			grd.Rows(0).Cells(0).Value = True
			Dim cnnO = Ambiente.ConnOleDb(file)
			For Each c As IDbCommand In {cmd, CType(cnnO, IDbConnection).CreateCommand}
				Dim l = f.Importa(c, grd, New ProgressBar, ZenvozoIO.Prog.Clima).Cast(Of ClsFinestra).ToList
				Assert.Equal(f.U, Assert.Single(l).U, 9)
				Assert.Equal(0.6, l(0).Trasp.Ggln)
			Next
			cnnO.Close()
		End Using
	End Sub

	<Fact>
	Sub CloneConPartiProprie()
		Dim f = TestFinestre.Campione()
		f.Trasp(2).epsEst = 0.1
		f.Scherm.TipoCalc = 1 : f.Scherm.Fshut = 0.5
		f.Ombre.Ang(1, 1) = 30
		Dim U As Double = f.U
		' The clone must have its own parts: changes to it below must not reach f.
		Dim c = f.Clone
		Assert.Equal(U, c.U)
		Assert.Equal(f.Asol(1, 7), c.Asol(1, 7), 9)
		Assert.Equal(0.5, c.Scherm.Fshut)
		Assert.Equal(30, c.Ombre.Ang(1, 1))
		c.Trasp(2).epsEst = 0.837
		c.Telaio.U = 2
		Assert.Equal(0.1, f.Trasp(2).epsEst)
		Assert.Equal(U, f.U)
		' Frame 2·0.36 = 0.72 and edge 0.08·5, so (1.584 + 0.72 + 0.4) / 1.8 ≈ 1.502.
		Assert.Equal((1.584 + 0.72 + 0.08 * 5) / 1.8, c.U, 6)
	End Sub
End Class
