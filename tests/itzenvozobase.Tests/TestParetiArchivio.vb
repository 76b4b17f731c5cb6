''' <summary>
''' Exercises saving, reading, listing, deleting and importing ClsPareteIris walls against real
''' database files. Each test starts Ambiente and builds sample walls with Muro and Strato. It
''' writes them with Salva to a new file, through SQLite or through Ambiente's OLE DB connection,
''' and reads them back with Apri, CaricaPareti or Importa. ApriSQLite opens a file, and Scalare
''' runs a statement and returns its first value. The archive test passes the Salva state b into
''' each call and reads it afterwards, so each save sees the answer given to the one before.
''' </summary>
Public Class TestParetiArchivio
	Private Shared Function ApriSQLite(file As String) As Data.SQLite.SQLiteConnection
		Dim cnn As New Data.SQLite.SQLiteConnection("Data Source=" & file)
		cnn.Open()
		Return cnn
	End Function

	''' <summary>
	''' Returns the first column of the first row. SQLite hands COUNT(*) back as a 64-bit integer,
	''' hence the comparisons with 0L, 2L and so on.
	''' </summary>
	Private Shared Function Scalare(cnn As Data.SQLite.SQLiteConnection, sql As String) As Object
		Return New Data.SQLite.SQLiteCommand(sql, cnn).ExecuteScalar
	End Function

	<Fact>
	Sub SalvaApriEliminaInEntrambiIProvider()
		Ambiente.Avvia()
		For Each conJet In {False, True}
			' A file without the tables, and one with the tables of an older version.
			For Each vecchia In {False, True}
				Dim file = Ambiente.NuovoFile("pareti")
				If vecchia Then
					Using c = ApriSQLite(file)
						Scalare(c, "CREATE TABLE pareti (ID INTEGER, IDpar INTEGER, descr TEXT)")
						Scalare(c, "CREATE TABLE paretiMat (ID INTEGER, IDpar INTEGER, nr INTEGER, cat TEXT, descr TEXT, spess DOUBLE, lambda DOUBLE, rho DOUBLE, c DOUBLE, mu DOUBLE)")
					End Using
				End If
				' cnn is typed Object, so Salva, Apri and Close bind at run time to whichever
				' provider was chosen.
				Dim cnn As Object = If(conJet, Ambiente.ConnOleDb(file), ApriSQLite(file))
				Dim p = Muro(-1)
				' Marks the third layer as a user material, which Apri must bring back.
				p.materiali(2).bUte = 1
				' Mass and U are computed before saving, so the values compared after Apri are the
				' stored results.
				p.CalcMassaSup()
				p.CalcU()
				p.Salva(cnn, "pareti", "paretiMat", 0, 7)

				Dim q As New ClsPareteIris
				q.Apri(cnn, "pareti", "paretiMat", 0, 7)
				Assert.Equal("Muro prova", q.Descr)
				Assert.Equal(p.U, q.U, 9)
				Assert.Equal(-1, q.Orient)
				Assert.Equal(p.MassaSup, q.MassaSup, 6)
				Assert.Equal({"INT", "MUR", "ISO"}, q.materiali.Select(Function(m) m.cat))
				Assert.Equal(1, q.materiali(2).bUte)
				cnn.Close()
			Next
		Next

		' The user archive lists the wall by its U, until it is deleted.
		Dim grd As New DataGridView With {.AllowUserToAddRows = False}
		For Each col In {"descr", "spess", "massaSup", "U"}
			grd.Columns.Add(col, col)
		Next
		Dim r = Muro(descr:="Muro elenco 4711")
		r.CalcMassaSup()
		r.CalcU()
		' ID 4711 in the shared user archive keeps this wall apart from other tests' rows. Elimina
		' by IDpar must also remove its layers from paretiMat.
		r.Salva(ZenvozoIO.connUte, "pareti", "paretiMat", 0, 4711)
		Assert.Equal(1, ZenvozoIO.CaricaPareti(1, grd, "elenco 4711", 0, 10, 0))
		Assert.Equal("4711", grd.Rows(0).HeaderCell.Value)
		Assert.Equal(r.U, CDbl(grd.Rows(0).Cells("U").Value), 9)
		r.Elimina(ZenvozoIO.connUte, "pareti", "IDpar", 4711)
		Assert.Equal(0, ZenvozoIO.CaricaPareti(1, grd, "elenco 4711", 0, 10, 0))
		Assert.Equal(0L, Scalare(ZenvozoIO.connUte, "SELECT COUNT(*) FROM paretiMat WHERE IDpar=4711"))
	End Sub

	<Fact>
	Sub SalvaInArchivioPerDescrizione()
		Ambiente.Avvia()
		Using cnn = ApriSQLite(Ambiente.NuovoFile("archivio"))
			Dim b = ZenvozoIO.Salva.Nessuna
			' Without explicit keys, Salva numbers walls by itself: A gets IDpar 1 and B gets 2. A
			' new description saves unasked and sets b to Sì.
			Muro(descr:="A").Salva(cnn, b)
			Assert.Equal(ZenvozoIO.Salva.Sì, b)
			b = ZenvozoIO.Salva.Nessuna
			Muro(descr:="B").Salva(cnn, b)
			Assert.Equal(2L, Scalare(cnn, "SELECT IDpar FROM pareti WHERE descr='B'"))

			Dim a4 = Muro(descr:="A")
			' a4 has four layers, so strati, the layer count of IDpar 1, reads 3 while the stored
			' A is kept and 4 once it is overwritten. The wall count stays 2 because overwriting
			' replaces the row rather than adding one.
			a4.materiali.Add(Strato("INT", "Intonaco", 0.01, 0.7, 1400, 1000))
			Dim strati = Function() Scalare(cnn, "SELECT COUNT(*) FROM paretiMat WHERE IDpar=1")
			' Builds a dialog handler that clicks the button with the given caption.
			Dim clic = Function(testo As String) New Action(Of Form)(Sub(f) f.Controls.OfType(Of Button).First(Function(x) x.Text = testo).PerformClick())

			' Already there: the form asks. "No" keeps the stored wall, "Sì a tutti" overwrites it.
			b = ZenvozoIO.Salva.Sì
			Dim visti = Ambiente.ConDialoghi(Sub() a4.Salva(cnn, b), clic("No"))
			Assert.Contains("Elemento 'A' già presente, sovrascrivere?", visti.Single)
			Assert.Equal(ZenvozoIO.Salva.No, b)
			Assert.Equal(3L, strati())
			b = ZenvozoIO.Salva.Sì
			Ambiente.ConDialoghi(Sub() a4.Salva(cnn, b), clic("Sì a tutti"))
			Assert.Equal(ZenvozoIO.Salva.SìTutti, b)
			Assert.Equal(4L, strati())
			Assert.Equal(2L, Scalare(cnn, "SELECT COUNT(*) FROM pareti"))
			' After "No a tutti" a wall already there stays, unasked; a new one is still saved.
			b = ZenvozoIO.Salva.NoTutti
			Assert.Empty(Ambiente.ConDialoghi(Sub() Muro(descr:="A").Salva(cnn, b), clic("Sì")))
			Assert.Equal(4L, strati())
			Muro(descr:="C").Salva(cnn, b)
			Assert.Equal(3L, Scalare(cnn, "SELECT COUNT(*) FROM pareti"))

			' Nessuna asks with a Yes/No box.
			b = ZenvozoIO.Salva.Nessuna
			' Answering No leaves the four layers. Answering Yes overwrites A with the three-layer
			' wall and sets b to Sì.
			visti = Ambiente.ConDialoghi(Sub() Muro(descr:="A").Salva(cnn, b), Sub(f) f.DialogResult = DialogResult.No)
			Assert.Single(visti)
			Assert.Equal(4L, strati())
			Ambiente.ConDialoghi(Sub() Muro(descr:="A").Salva(cnn, b), Sub(f) f.DialogResult = DialogResult.Yes)
			Assert.Equal(ZenvozoIO.Salva.Sì, b)
			Assert.Equal(3L, strati())
		End Using
	End Sub

	<Fact>
	Sub ImportaLeRigheSpuntate()
		Ambiente.Avvia()
		Dim file = Ambiente.NuovoFile("importa")
		Dim cnn = ApriSQLite(file)
		Dim grd As New DataGridView With {.AllowUserToAddRows = False}
		grd.Columns.Add(New DataGridViewCheckBoxColumn)
		For i = 1 To 3
			Dim p = Muro(descr:="P" & i)
			p.CalcMassaSup()
			p.CalcU()
			p.Salva(cnn, "pareti", "paretiMat", 0, i)
			' Rows 1 and 3 are ticked and each header holds the wall's ID. Importa returns only
			' ticked walls, in grid order, each with its three layers, and the progress bar
			' reaches 3, one step per row.
			grd.Rows.Add(i <> 2)
			grd.Rows(i - 1).HeaderCell.Value = i.ToString
		Next
		Dim prg As New ProgressBar

		Dim cmd As IDbCommand = cnn.CreateCommand
		Dim iris = (New ClsPareteIris).Importa(cmd, grd, prg).Cast(Of ClsPareteIris).ToList
		Assert.Equal({"P1", "P3"}, iris.Select(Function(p) p.Descr))
		Assert.Equal(3, iris(1).materiali.Count)
		Assert.Equal(3, prg.Value)

		Dim cmdO As IDbCommand = Ambiente.ConnOleDb(file).CreateCommand
		' The Leto importer reads the same rows through OLE DB and must arrive at the same U.
		Dim leto = (New ClsPareteLeto(ZenvozoIO.Prog.Clima)).Importa(cmdO, grd, prg, ZenvozoIO.Prog.Clima).Cast(Of ClsPareteLeto).ToList
		Assert.Equal({"P1", "P3"}, leto.Select(Function(p) p.Descr))
		Assert.Equal(iris(0).U, leto(0).U, 9)
		cnn.Close()
	End Sub
End Class
