''' <summary>
''' Tests that a ClsPareteLeto built from a ClsPareteTermica or a ClsElemTerra takes over its U,
''' ChiInt and layers, and sums its per-orientation areas into Area. They check solar absorption as
''' Alpha·area·U·0.04 for each orientation, both with the wall's own U and with the zone-and-period
''' reference U. They also check the colour that follows the outer surface and orientation. The
''' second test saves and reloads the wall through both an SQLite and an OleDb connection, after
''' first creating the parOrient rows for wall 4. Ambiente.Avvia runs before anything else in each
''' test.
''' </summary>
Public Class TestParetiLeto
	<Fact>
	Sub AreeSoleggiamentoEColoreDellaParete()
		Ambiente.Avvia()
		Dim t As ClsPareteTermica = Muro()
		t.CalcMassaSup()
		t.CalcU()
		Dim l As New ClsPareteLeto(ZenvozoIO.Prog.Clima, t)
		Assert.Equal(3, l.materiali.Count)
		Assert.Equal(t.U, l.U)
		Assert.Equal(t.ChiInt, l.ChiInt)
		l.AreeOrient(1) = 10
		l.AreeOrient(3) = 5
		Assert.Equal(15, l.Area)
		l.SupEst.Alpha = 0.6
		' With Alpha 0.6 and 10 m² in orientation 1, the expected value is 0.24·U, so it scales
		' directly with the computed U.
		Assert.Equal(0.6 * 10 * t.U * 0.04, l.Asol(1), 12)
		' Reference U of a wall in zone E: 0.30, or 0.26 from the second period on.
		Assert.Equal(0.6 * 10 * 0.3 * 0.04, l.AsolRif(1, 0, "E"), 12)
		Assert.Equal(0.6 * 10 * 0.26 * 0.04, l.AsolRif(1, 5, "E"), 12)
		Assert.Equal(ZenvozoGraf.Colore("MUR"), l.Colore)
		l.SupEst.Colore = Color.White
		l.Orient = 0
		' A white outer surface with orientation 0 gives the "CLS" category colour instead of
		' "MUR".
		Assert.Equal(ZenvozoGraf.Colore("CLS"), l.Colore)

		Dim et As New ClsElemTerra With {.Descr = "Pavimento su terreno", .Spess = 0.4, .Area = 50, .U = 0.5, .ChiInt = 60}
		Dim lt As New ClsPareteLeto(ZenvozoIO.Prog.Clima, et)
		Assert.Equal(50, lt.Area)
		Assert.Equal(0.5, lt.U)
		Assert.Equal(60, lt.ChiInt)
	End Sub

	<Fact>
	Sub SalvaEApreConGliOrientamentiInEntrambiIProvider()
		Ambiente.Avvia()
		' The same save-and-reload sequence runs once with SQLite (False) and once with OleDb
		' (True).
		For Each conJet In {False, True}
			Dim file = Ambiente.NuovoFile("leto")
			Dim cnn As Object
			Using c As New Data.SQLite.SQLiteConnection("Data Source=" & file)
				c.Open()
				Dim cmd As New Data.SQLite.SQLiteCommand("CREATE TABLE parOrient (IDpar INTEGER, orient INTEGER, area DOUBLE DEFAULT 0, L0 DOUBLE DEFAULT 0, H0 DOUBLE DEFAULT 0, L1 DOUBLE DEFAULT 0, H1 DOUBLE DEFAULT 0, L2 DOUBLE DEFAULT 0, H2 DOUBLE DEFAULT 0, angOstrEst DOUBLE DEFAULT 0, angAggOrizz DOUBLE DEFAULT 0, angAggVert DOUBLE DEFAULT 0)", c)
				cmd.ExecuteNonQuery()
				' Nine rows, one per orientation 0–8, all for wall 4.
				For o = 0 To 8
					cmd.CommandText = "INSERT INTO parOrient (IDpar, orient) VALUES (4, " & o & ")"
					cmd.ExecuteNonQuery()
				Next
			End Using
			cnn = If(conJet, Ambiente.ConnOleDb(file), New Data.SQLite.SQLiteConnection("Data Source=" & file))
			' Only the SQLite connection is opened here.
			If Not conJet Then cnn.Open()

			Dim t As ClsPareteTermica = Muro()
			t.CalcMassaSup()
			t.CalcU()
			Dim l As New ClsPareteLeto(ZenvozoIO.Prog.Clima, t) With {.isolante = "EPS", .tipoInv = 2}
			l.AreeOrient(2) = 12
			l.AreeOrient(5) = 3
			l.Ombre.Ang(1, 2) = 30
			l.Ombre.L(0, 2) = 1.5
			l.SupEst.Alpha = 0.75 : l.SupEst.Colore = Color.SteelBlue
			l.Salva(cnn, "pareti", "paretiMat", 0, 4)
			l.SalvaOrient(cnn, 4)

			Dim r As New ClsPareteLeto(ZenvozoIO.Prog.Clima)
			r.Apri(cnn, "pareti", "paretiMat", 0, 4)
			r.ApriOrient(cnn, 4)
			Assert.Equal("EPS", r.isolante)
			Assert.Equal(2, r.tipoInv)
			Assert.Equal(t.U, r.U, 9)
			Assert.Equal(3, r.materiali.Count)
			Assert.Equal(12, r.AreeOrient(2))
			Assert.Equal(3, r.AreeOrient(5))
			Assert.Equal(15, r.Area)
			Assert.Equal(30, r.Ombre.Ang(1, 2))
			Assert.Equal(1.5, r.Ombre.L(0, 2))
			Assert.Equal((0.75, Color.SteelBlue.ToArgb), (r.SupEst.Alpha, r.Colore.ToArgb))
			cnn.Close()
		Next
	End Sub
End Class
