''' <summary>
''' Climate of a place from datiClimatici.mdb (sample rows: MI, RM, PA and two comuni each).
''' </summary>
Public Class TestClima
	''' <summary>The host's way to pick a commune: norm, province, then commune.</summary>
	Friend Shared Sub Luogo(cli As ClsClima, sigla As String, id As Integer)
		' IndNorma and IndGG go first, before the place is chosen. ID is set to 0 before the real
		' id, so the commune is always assigned as a change from 0, even when it is the one
		' already chosen.
		cli.IndNorma = 1 : cli.IndGG = 0
		cli.Sigla = sigla : cli.ID = 0 : cli.ID = id
	End Sub

	''' <summary>
	''' Months 1 to 12, for summing or averaging the monthly properties, which are indexed from 1.
	''' </summary>
	Private Shared Function Mesi() As IEnumerable(Of Integer)
		Return Enumerable.Range(1, 12)
	End Function

	<Fact>
	Sub SceltaDelLuogoPerSiglaEComuneOCodiceIstat()
		Ambiente.Avvia()
		Dim cli = ZenvozoIO.Prog.Clima
		Luogo(cli, "RM", 3)
		With cli
			Assert.Equal(("Roma", "LAZIO", "Roma", "058091", 20.0), (.Prov, .Regione, .Comune, .Istat, .Alt))
			Assert.Equal(41.883, .Lat, 3)
			' Roma: 166 heating days, split as 0 in October, 30 in November and 15 in April.
			Assert.Equal((1415.0, "D", 166, 0, 30, 15), (.GG, .Zc, .Drisc, .Risc(10), .Risc(11), .Risc(4)))
			' FAmin is expected to be the linear interpolation at 1415 GG between the values 21.3
			' at 1401 GG and 34 at 2100 GG.
			Assert.Equal(ZenvozoUtil.Interp(1415, 1401, 2100, 21.3, 34), .FAmin, 6)
			Assert.Equal(ZenvozoUtil.Interp(1415, 1401, 2100, 17.3, 22.5), .FVmax, 6)
			Assert.Equal((0.0, 8.0, 815.0), (.Tprog, .Te(1), .Press(1)))
			' Relative humidity is the monthly vapour pressure over saturation at Te(1) = 8, so
			' 815 / PressSat(8, 0).
			Assert.Equal(815 / ZenvozoUtil.PressSat(8, 0), .Urel(1), 6)
			Assert.Equal(Mesi.Average(Function(m) .Te(m)), .Tme, 6)
			' TmeRisc is the mean of Te, weighted by each month's heating days and divided by the
			' 166 days.
			Assert.Equal(Mesi.Sum(Function(m) .Risc(m) * .Te(m)) / 166, .TmeRisc, 6)
			' The denominator is 20 - Tprog. It is 20 here because Tprog is 0, and 30 once Tprog
			' is -10.
			Assert.Equal((20 - .TmeRisc) / 20, .FC, 6)
			Assert.Equal(.IrrDir(1) + .IrrDiff(1), .Irr(1, 0), 6)
			' January irradiance is expected to be equal for orientations 4 and 6.
			Assert.Equal(.Irr(1, 4), .Irr(1, 6), 6)
			Assert.True(.Ims > 0 AndAlso .IrrOra(12, 0) > .IrrOra(12, 5) AndAlso .IrrOra(0, 0) = 0)
			Assert.True(.Fhor(1, 1, 0) = 1 AndAlso .Fhor(1, 1, 4) < .Fhor(1, 1, 1) AndAlso .Fov(1, 1, 2) < 1 AndAlso .Ffin(1, 1, 2) < 1 AndAlso .FhorD(1) < 1)
			' Ground temperature in January is the mean of December's Te and the annual mean.
			Assert.Equal((.Te(12) + .Tme) / 2, .TeTerra(1), 6)
			' Sky temperature comes from vapour pressure: with p = 815, exp(-0.815) ≈ 0.4426, so
			' 18 - 22.84 ≈ -4.84.
			Assert.Equal(18 - 51.6 * Math.Exp(-.Press(1) / 1000), .Tsky(1), 6)
			Assert.True(.Hr(1) > 0 AndAlso .H(1) > 0 AndAlso .TempOraCG(14, 1) > .Te(1))
			' The daily maximum falls at hour 15.
			Assert.Equal(.Tmax, .TempOraEst(15))
			Assert.True(Mesi.All(Function(m) .Fshut(m) > 0 AndAlso .Fshut(m) < 1))
			' Bin indices run from 0 to BinMax - BinMin inclusive.
			Dim bin = Enumerable.Range(0, .BinMax - .BinMin + 1)
			For Each m In Mesi()
				' Per month, heating-hour bins sum to 24 times the heating days, and all-hour bins
				' sum to 24 times the days of the month.
				Assert.Equal(24.0 * .Risc(m), bin.Sum(Function(b) .TbinH(m, b)), 6)
				Assert.Equal(24.0 * ZenvozoUtil.GiorniMese(m), bin.Sum(Function(b) .TbinW(m, b)), 6)
			Next

			' Istat from another province: a padded code, and the reference province follows.
			Luogo(cli, "PA", 5)
			.Istat = "15146"
			' Milano: 2404 GG, zone E, 183 days, 17 of them in October. Both Sigla and SiglaRif
			' become MI although PA was chosen.
			Assert.Equal(("Milano", "MI", "MI", 2404.0, "E", 183, 17), (.Comune, .Sigla, .SiglaRif, .GG, .Zc, .Drisc, .Risc(10)))
			Assert.Equal(2.4, .Te(1), 6)
			' An unknown code leaves the current commune in place.
			.Istat = "999999"
			Assert.Equal("Milano", .Comune)
		End With
	End Sub

	<Fact>
	Sub CambioDiNormaEDiAltitudine()
		Ambiente.Avvia()
		Dim cli = ZenvozoIO.Prog.Clima
		Luogo(cli, "PA", 5)
		With cli
			.Istat = "058104"
			Assert.Equal(("Tivoli", 235.0, 1806.0), (.Comune, .Alt, .GG))
			' Tivoli is 215 m above Roma's 20 m, and Te drops 1 °C per 170 m: 8 - 1.265 ≈ 6.735.
			Assert.Equal(8 - 215 / 170, .Te(1), 6)
			.IndNorma = 0
			' Norm 0 takes Roma's January base as 7.6 instead of 8.
			Assert.Equal(7.6 - 215 / 170, .Te(1), 6)
			Assert.Equal(184.05, .IrrMediaRoma)
			.IndNorma = 1
			Assert.Equal(8 - 215 / 170, .Te(1), 6)
			Assert.Equal(180.84, .IrrMediaRoma)
			' IndGG 1 gives 1809 GG for Tivoli instead of 1806.
			.IndGG = 1
			Assert.Equal(1809.0, .GG)
			Dim urel = .Urel(1)
			' 100 m higher adds 182 GG and another 100/170 °C drop. Tprog becomes minus the lapse
			' from the reference 20 m. Urel is kept, and Press is recomputed from it.
			.Alt = 335
			Assert.Equal(1809 + 182, .GG, 6)
			Assert.Equal(8 - 315 / 170, .Te(1), 6)
			Assert.Equal(-(335 - 20) / 170, .Tprog, 6)
			Assert.Equal(urel, .Urel(1), 6)
			Assert.Equal(urel * ZenvozoUtil.PressSat(.Te(1), 0), .Press(1), 6)
			.IndNorma = 0
			' Going back to norm 0 is expected to reset IndGG to 0.
			Assert.Equal(0, CInt(.IndGG))
		End With
	End Sub

	<Fact>
	Sub ZoneSogliePeriodoDiRiscaldamentoERegolaLombarda()
		Ambiente.Avvia()
		' A new ClsClima, so Prog.Clima is not disturbed. Each tuple holds sigla, ID, altitude (0
		' keeps the commune's own), zone, heating days, and the days in October, November, March
		' and April.
		Dim cli As New ClsClima
		Dim casi = {("PA", 5, 0.0, "B", 121, 0, 0, 31, 0), ("PA", 6, 0.0, "C", 137, 0, 16, 31, 0),
			("RM", 3, 1020.0, "F", 200, 27, 30, 31, 22), ("MI", 1, -78.0, "E", 183, 17, 30, 31, 15)}
		For Each c In casi
			Luogo(cli, c.Item1, c.Item2)
			If c.Item3 <> 0 Then cli.Alt = c.Item3
			Assert.Equal((c.Item4, c.Item5, c.Item6, c.Item7, c.Item8, c.Item9), (cli.Zc, cli.Drisc, cli.Risc(10), cli.Risc(11), cli.Risc(3), cli.Risc(4)))
			' The monthly heating days always add up to Drisc.
			Assert.Equal(c.Item5, Mesi.Sum(Function(m) cli.Risc(m)))
		Next
		' Milano at -78 m has 2040 GG, zone D by the thresholds, E in Lombardy.
		Assert.Equal(2040.0, cli.GG, 6)
		' At 522 m Milano moves to zone F.
		cli.Alt = 522
		Assert.Equal("F", cli.Zc)
	End Sub

	<Fact>
	Sub ValoriDelGiornoESuperficiCarico()
		Ambiente.Avvia()
		Dim cli = ZenvozoIO.Prog.Clima
		Luogo(cli, "MI", 1)
		With cli
			' TeDay interpolates between month midpoints. Day 1 of January lies between
			' mid-December at -15.5 and mid-January at 15.5.
			Assert.Equal(ZenvozoUtil.Interp(1, -15.5, 15.5, .Te(12), .Te(1)), .TeDay(1, 1), 6)
			' After mid-January the next midpoint is mid-February, at day 31 + 14 of a 28-day
			' February.
			Assert.Equal(ZenvozoUtil.Interp(20, 15.5, 31 + 14, .Te(1), .Te(2)), .TeDay(1, 20), 6)
			Assert.Equal(ZenvozoUtil.Interp(20, 15.5, 31 + 15.5, .Te(12), .Te(1)), .TeDay(12, 20), 6)
			' Day 5 of March lies between mid-February at -14 and mid-March at 15.5, counting from
			' the start of March.
			Assert.Equal(ZenvozoUtil.Interp(5, -14, 15.5, .Irr(2, 1), .Irr(3, 1)), .IrrDay(3, 5, 1), 6)
			Dim oriz = .IrradiazioneGiorno(0, 0)
			' The surface tilted π/2 is expected to get more than the horizontal in January and
			' less in July.
			Dim sud = .IrradiazioneGiorno(Math.PI / 2, 0)
			Assert.Equal(.IrrDir(1) + .IrrDiff(1), oriz(1), 6)
			Assert.True(sud(1) > oriz(1) AndAlso sud(7) < oriz(7))
			' Days 1 to 365; the season runs from 15 October to 15 April.
			Assert.Equal(New Byte() {1, 0, 0, 1, 0}, {.Brisc(100), .Brisc(115), .Brisc(287), .Brisc(293), .Brisc(190)})
			.Tprog = -10
			Assert.Equal((20 - .TmeRisc) / 30, .FC, 6)
			.IndNorma = 0
			' Under norm 0, January diffuse irradiance is 2.2 / 3.6.
			Assert.Equal(2.2 / 3.6, .IrrDiff(1), 6)
			Assert.Equal(.IrrDir(1) + .IrrDiff(1), .Irr(1, 0), 6)
			Dim copia As New ClsClima
			' CopyFrom carries the norm index along with the place.
			copia.CopyFrom(cli)
			Assert.Equal(0, copia.IndNorma)
		End With
	End Sub

	<Fact>
	Sub SalvaEApriNelFileDiProgetto()
		Ambiente.Avvia()
		Dim cli = ZenvozoIO.Prog.Clima
		Luogo(cli, "RM", 4)
		cli.Alt = 300
		Dim file = Ambiente.NuovoFile("prog")
		Using c As New Data.SQLite.SQLiteConnection("Data Source=" & file)
			c.Open()
			' The project's clima table, with the columns Salva writes and Apri reads.
			Call New Data.SQLite.SQLiteCommand("CREATE TABLE clima(sigla TEXT, siglaRif TEXT, IDcom INTEGER, alt DOUBLE, indNorma INTEGER, indGG INTEGER, latGr DOUBLE, latMin INTEGER, longGr DOUBLE, longMin INTEGER, latSec INTEGER, longSec INTEGER)", c).ExecuteNonQuery()
		End Using
		Dim cnn = Ambiente.ConnOleDb(file)
		cli.Salva(cnn)
		Dim aperto As New ClsClima
		aperto.Apri(cnn)
		' ID 4 of RM is Tivoli, and the saved altitude 300 survives the round trip.
		Assert.Equal(("Tivoli", "RM", 300.0, 1, 41.967), (aperto.Comune, aperto.SiglaRif, aperto.Alt, aperto.IndNorma, Math.Round(aperto.Lat, 3)))
		Assert.Equal(cli.GG, aperto.GG, 6)
		Assert.Equal(cli.Te(1), aperto.Te(1), 6)
		cnn.Close()

		' A project of the other kind keeps the place in edificio, commune under IDcomune.
		Using c As New Data.SQLite.SQLiteConnection("Data Source=" & Ambiente.NuovoFile("edificio"))
			c.Open()
			Call New Data.SQLite.SQLiteCommand("CREATE TABLE edificio(sigla TEXT, siglaRif TEXT, IDcomune INTEGER, alt DOUBLE); INSERT INTO edificio VALUES('MI','MI',2,200)", c).ExecuteNonQuery()
			' Apri also accepts a SQLite connection directly.
			aperto.Apri(c)
		End Using
		Assert.Equal(("Sesto San Giovanni", 200.0), (aperto.Comune, aperto.Alt))
		' 200 m is 60 m above the altitude the 2437 GG refer to, at 1.82 GG per metre: about
		' 2546.2.
		Assert.Equal(2437 + 1.82 * 60, aperto.GG, 6)
	End Sub

	<Fact>
	Sub PressioneOUmiditaMancantiSiRicavano()
		Ambiente.Avvia()
		Dim cli As New ClsClima
		Luogo(cli, "MI", 1)
		' solo(k) is 15 flags, true only at index 0 and at k.
		Dim solo = Function(k As Integer) Enumerable.Range(0, 15).Select(Function(i) i = k OrElse i = 0).ToArray
		cli.Urel(1) = 0.5
		' With only flag 13 given, the reference pressure is derived from Urel 0.5 and Te(1) 2.4.
		cli.CalcolaDatiImport(solo(13))
		Assert.Equal(0.5 * ZenvozoUtil.PressSat(2.4, 0), cli.PressRif(1), 6)
		cli.Urel(1) = 0.9
		' With every flag true, the stored pressure is expected to stay as it was; the new Urel
		' 0.9 is not used.
		cli.CalcolaDatiImport(Enumerable.Repeat(True, 15).ToArray)
		Assert.Equal(0.5 * ZenvozoUtil.PressSat(2.4, 0), cli.PressRif(1), 6)
	End Sub
End Class
