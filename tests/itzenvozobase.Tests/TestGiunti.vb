''' <summary>
''' Thermal bridges: the ponti catalogue of the user archive, their saves and lengths.
''' </summary>
Public Class TestGiunti
	''' <summary>
	''' Category C lists exactly two corner bridges, with the convex one first and -0.05 in its
	''' fourth cell. An empty category lists no row named Cassonetti.
	''' </summary>
	<Fact>
	Sub CatalogoElencatoImportatoPerMisureInterneOEsterne()
		Ambiente.Avvia()
		Dim grd = TestFinestreArchivio.Griglia(False, 4)
		ZenvozoIO.CaricaPonti("C", grd, "")
		Assert.Equal({"Angolo convesso", "Angolo concavo"}, grd.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Value)))
		Assert.Equal(-0.05, CDbl(grd.Rows(0).Cells(3).Value))
		ZenvozoIO.CaricaPonti("", grd, "")
		Assert.DoesNotContain(grd.Rows.Cast(Of DataGridViewRow), Function(r) CStr(r.Cells(0).Value) = "Cassonetti")

		' LoadGrdImp fills the import grid from the user archive through the shared connection.
		' The row headed 5 shows its value as text with three decimals.
		Dim imp = TestFinestreArchivio.Griglia(True, 4)
		Dim cmd As IDbCommand = New SQLite.SQLiteCommand("", ZenvozoIO.connUte)
		Dim p As New ClsGiunto
		p.LoadGrdImp(cmd, imp)
		Dim riga = imp.Rows.Cast(Of DataGridViewRow).Single(Function(r) CStr(r.HeaderCell.Value) = "5")
		Assert.Equal("0.050", riga.Cells(3).Value)
		' Once the row's first cell is ticked, Importa returns one bridge. Passed Nothing and 1 it
		' takes psi 0.05, and without those arguments it takes -0.05, so the trailing arguments
		' decide which value of the row is read.
		riga.Cells(0).Value = True
		Assert.Equal(0.05, CType(Assert.Single(p.Importa(cmd, imp, New ProgressBar, Nothing, 1)), ClsGiunto).Psi)
		Assert.Equal(-0.05, CType(Assert.Single(p.Importa(cmd, imp, New ProgressBar)), ClsGiunto).Psi)
	End Sub

	''' <summary>
	''' A bridge saved in ponti with its single psi is listed with it inside and outside.
	''' </summary>
	<Fact>
	Sub PonteSalvatoInArchivioElencatoEdEliminato()
		Ambiente.Avvia()
		Dim p As New ClsGiunto With {.Descr = "Ponte di prova", .Cat = "W", .Psi = 0.12, .Colore = Color.SteelBlue}
		' 900 and 0 are the two key values. Because the bridge goes into the shared user archive,
		' the filter 'di prova' with category W must find only this row.
		p.Salva(ZenvozoIO.connUte, 900, 0, "ponti")
		Dim grd = TestFinestreArchivio.Griglia(False, 4)
		ZenvozoIO.CaricaPonti("W", grd, "di prova")
		Dim r = Assert.Single(grd.Rows.Cast(Of DataGridViewRow))
		Assert.Equal("900", CStr(r.HeaderCell.Value))
		' Category W is shown by its name, Serramento.
		Assert.Equal({"Serramento", "Ponte di prova", "0.12", "0.12"}, r.Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value)))
		Dim q As New ClsGiunto
		q.Apri(ZenvozoIO.connUte, 900, 0, "ponti")
		Assert.Equal(0.12, q.Psi)
		' Colours are compared by ARGB because Color equality also compares the known-colour name,
		' which a colour read back need not carry.
		Assert.Equal(Color.SteelBlue.ToArgb, q.Colore.ToArgb)
		' After Elimina with the same keys, the same filter finds nothing.
		p.Elimina(ZenvozoIO.connUte, 900, 0)
		ZenvozoIO.CaricaPonti("W", grd, "di prova")
		Assert.Equal(0, grd.Rows.Count)
	End Sub

	''' <summary>
	''' finGiunti missing from either file is created by Salva; the row reads back.
	''' </summary>
	<Fact>
	Sub SalvaEApriNeiDueProviderConTabellaMancante()
		Ambiente.Avvia()
		Dim p As New ClsGiunto With {.BMiglio = 1, .Psi = 0.08, .LunghTot = 4.6}
		Dim file = Ambiente.NuovoFile("giunti")
		Using s As New SQLite.SQLiteConnection("Data Source=" & file)
			s.Open()
			' The first Salva into a file without finGiunti makes the table, so Apri with the same
			' keys reads back psi, total length and bMiglio.
			p.Salva(s, 3, 1, "finGiunti")
			Dim q As New ClsGiunto
			q.Apri(s, 3, 1, "finGiunti")
			Assert.Equal((0.08, 4.6, CByte(1)), (q.Psi, q.LunghTot, q.BMiglio))
			' a table without bMiglio: the row can't be written, and the caller is told
			TestFinestreArchivio.Esegui(s, "CREATE TABLE vecchi (ID INTEGER, tipo BYTE, psi DOUBLE, lungh DOUBLE)")
			Assert.ThrowsAny(Of Exception)(Sub() p.Salva(s, 3, 1, "vecchi"))
		End Using
		' The same round trip runs through the OLE DB connection on another new file, with the
		' second key passed as Byte.
		Dim cnn = Ambiente.ConnOleDb(Ambiente.NuovoFile("giuntiP"))
		p.Salva(cnn, 3, CByte(2), "finGiunti")
		Dim r As New ClsGiunto
		r.Apri(cnn, 3, CByte(2), "finGiunti")
		cnn.Close()
		Assert.Equal((0.08, 4.6, CByte(1)), (r.Psi, r.LunghTot, r.BMiglio))
	End Sub

	''' <summary>
	''' Project forms: grafPonti (first share below 1, colour), ponProg with LunghTot, and the
	''' lengths by orientation of ponOrient.
	''' </summary>
	<Fact>
	Sub ProgettoGraficoLunghezzeEOrientamenti()
		Ambiente.Avvia()
		Dim file = Ambiente.NuovoFile("ponProg")
		Using s As New SQLite.SQLiteConnection("Data Source=" & file)
			s.Open()
			' ponOrient holds two rows for ID 5: orientation 1 with length 4 and share 0.5, and
			' orientation 3 with length 2 and share 1.
			For Each comando As String In {"CREATE TABLE grafPonti (IDzona INT, IDstrutt INT, i INT, j INT, bTipo INT, cat TEXT, descr TEXT, psi DOUBLE, perc DOUBLE, R INT, G INT, B INT)",
					"CREATE TABLE ponProg (IDzona INT, IDstrutt INT, IDpon INT, IDprog INT, lungh DOUBLE)",
					"CREATE TABLE ponOrient (ID INT, orient INT, lungh DOUBLE, perc DOUBLE)",
					"INSERT INTO ponOrient VALUES (5, 1, 4, 0.5), (5, 3, 2, 1)"}
				TestFinestreArchivio.Esegui(s, comando)
			Next
		End Using
		Dim p As New ClsGiunto With {.Descr = "Angolo", .Cat = "C", .Psi = 0.1, .LunghTot = 10}
		Assert.Equal(10, p.LunghTot)
		' Perc(2) ends up in grafPonti's perc column, next to R 255, G 0, B 0, the bridge's
		' default red.
		p.Perc(2) = 0.7
		Dim cnn = Ambiente.ConnOleDb(file)
		' With five keys, Salva writes the grafPonti row that is found later by i=3 and j=4.
		p.Salva(cnn, 1, 2, 3, 4, 0)
		' ApriOrient reads the lengths stored for ID 5, so LunghTot becomes 4 × 0.5 + 2 × 1 = 4
		' instead of the 10 set before.
		p.ApriOrient(cnn, 5)
		Assert.Equal(4 * 0.5 + 2, p.LunghTot, 9)
		' With four keys, Salva writes ponProg, where IDpon 5 and IDprog 9 then hold lungh 4.
		p.Salva(cnn, 1, 2, 5, 9)
		cnn.Close()
		Using s As New SQLite.SQLiteConnection("Data Source=" & file)
			s.Open()
			Assert.Equal("C Angolo 0.1 0.7 255 0 0", TestFinestreArchivio.Esegui(s, "SELECT cat||' '||descr||' '||psi||' '||perc||' '||R||' '||G||' '||B FROM grafPonti WHERE i=3 AND j=4"))
			Assert.Equal(4.0, TestFinestreArchivio.Esegui(s, "SELECT lungh FROM ponProg WHERE IDpon=5 AND IDprog=9"))
		End Using
		' Clone copies lengths and colour. Setting the clone's Lungh(1) to 0 leaves the original's
		' 4 and drops the clone's LunghTot to 2 × 1 = 2, so LunghTot follows Lungh and the shares.
		Dim c = p.Clone
		c.Lungh(1) = 0
		c.Colore = Color.Blue
		Assert.Equal(4, p.Lungh(1))
		Assert.Equal(2, c.LunghTot, 9)
		Assert.Equal(Color.Red, p.Colore)
		Assert.Equal(Color.Blue, c.Colore)
	End Sub
End Class
