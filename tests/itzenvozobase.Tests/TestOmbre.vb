''' <summary>
''' Shading by horizon, overhang and fin angles, and the wall and window sides of its storage.
''' </summary>
Public Class TestOmbre
	''' <summary>
	''' Horizon 15° falls between steps 1 and 2, and fin 37.5° between fin steps 1 and 2, so each of
	''' those factors is the mean of its two steps. Overhang 75° reads step 3 as is. The expected
	''' value is their product times the input 0.5 at index 7.
	''' </summary>
	<Fact>
	Sub FattoreInterpolatoTraIPassiEOltreLUltimo()
		Dim f = TestFinestre.Campione()
		Dim cli = ZenvozoIO.Prog.Clima
		Dim o As New ClsOmbre(cli, 1)
		o.Ang(0, 1) = 15
		o.Ang(1, 1) = 75
		o.Ang(2, 1) = 37.5
		o.CalcFshGl(0.5, 1, 7)
		Dim atteso = (cli.Fhor(7, 1, 1) + cli.Fhor(7, 1, 2)) / 2 * cli.Fov(7, 1, 3) * (cli.Ffin(7, 1, 1) + cli.Ffin(7, 1, 2)) / 2 * 0.5
		Assert.Equal(atteso, o.FshGl(1, 7), 9)
		Assert.True(atteso < 0.5)
		' CalcFshGlRif builds the same product but scales it by its own 0.8.
		o.CalcFshGlRif(0.8, 1, 7)
		Assert.Equal(atteso / 0.5 * 0.8, o.FshGlRif(1, 7), 9)
		' Orientation 0 has horizon 40 and no other angle, so the factors multiply to 1 and FshGl
		' keeps 0.5.
		o.Ang(0, 0) = 40
		o.CalcFshGl(0.5, 0, 7)
		Assert.Equal(0.5, o.FshGl(0, 7))
		' 55° lies past the last step, so the horizon factor is step 4's value with no
		' interpolation.
		o.Ang(0, 1) = 55
		o.CalcFshGl(1, 1, 7)
		Assert.Equal(cli.Fhor(7, 1, 4) * cli.Fov(7, 1, 3) * (cli.Ffin(7, 1, 1) + cli.Ffin(7, 1, 2)) / 2, o.FshGl(1, 7), 9)
	End Sub

	''' <summary>
	''' Tipo 0 (walls) on parOrient keyed IDpar, tipo 1 (windows) on finOrient keyed ID; a table
	''' without L/H keeps the angles.
	''' </summary>
	<Fact>
	Sub SalvaEApriSuParOrientEFinOrient()
		Ambiente.Avvia()
		Dim file = Ambiente.NuovoFile("ombre")
		Dim s As New SQLite.SQLiteConnection("Data Source=" & file)
		s.Open()
		' A recursive CTE creates nine parOrient rows, orientations 0 to 8 for IDpar 4, and one
		' finOrient row is added for ID 4 at orientation 2.
		For Each comando As String In {"CREATE TABLE parOrient (IDpar INT, orient INT, area DOUBLE, angOstrEst DOUBLE, angAggOrizz DOUBLE, angAggVert DOUBLE, L0 DOUBLE, H0 DOUBLE, L1 DOUBLE, H1 DOUBLE, L2 DOUBLE, H2 DOUBLE)",
				"CREATE TABLE finOrient (ID INT, orient INT, nr INT, angOstrEst DOUBLE, angAggOrizz DOUBLE, angAggVert DOUBLE)",
				"WITH RECURSIVE o(x) AS (SELECT 0 UNION ALL SELECT x+1 FROM o WHERE x<8) INSERT INTO parOrient (IDpar, orient) SELECT 4, x FROM o",
				"INSERT INTO finOrient (ID, orient) VALUES (4, 2)"}
			TestFinestreArchivio.Esegui(s, comando)
		Next
		Dim par As New ClsOmbre(ZenvozoIO.Prog.Clima, 0)
		' Values at orientations 8 and 3 must survive Salva and Apri on IDpar 4. The clone is then
		' changed to show it shares no array with par2.
		par.Ang(2, 8) = 20 : par.L(2, 8) = 1.5 : par.H(0, 3) = 0.7
		par.Salva(s, 4)
		Dim par2 = New ClsOmbre(ZenvozoIO.Prog.Clima, 0)
		par2.Apri(s, 4)
		Assert.Equal((20.0, 1.5, 0.7), (par2.Ang(2, 8), par2.L(2, 8), par2.H(0, 3)))
		Dim c = par2.Clone
		c.Ang(2, 8) = 0
		Assert.Equal(20, par2.Ang(2, 8))
		s.Close()

		' The SQLite connection stays closed while the OLE DB one writes to the same file, and is
		' reopened only to read back.
		Dim fin As New ClsOmbre(ZenvozoIO.Prog.Clima, 1)
		fin.Ang(1, 2) = 45 : fin.L(1, 2) = 1
		Dim cnn = Ambiente.ConnOleDb(file)
		fin.Salva(cnn, 4, 2)
		cnn.Close()
		s.Open()
		Dim fin2 As New ClsOmbre(ZenvozoIO.Prog.Clima, 1)
		fin2.Apri(s, 4)
		s.Close()
		Assert.Equal((45.0, 0.0), (fin2.Ang(1, 2), fin2.L(1, 2)))
	End Sub
End Class
