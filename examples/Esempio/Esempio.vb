''' <summary>
''' The host's part only: the program's start, then a few lines for each kind of job.
''' </summary>
Module Esempio
	Sub Main()
		ZenvozoIO.ImpostaDB()
		ZenvozoIO.Prog = New ClsProg With {.Clima = New ClsClima}

		' Clima di un comune d'esempio
		With ZenvozoIO.Prog.Clima
			.Sigla = "MI"
			.ID = 1
			Console.WriteLine("Provincia: {0} ({1}), comune: {2}", .Prov, .Regione, .Comune)
			Console.WriteLine("Gradi giorno: {0:0}, zona climatica: {1}, Te gennaio: {2:0.0} °C", .GG, .Zc, .Te(1))
		End With

		' Parete di tre strati, dall'esterno: isolante, laterizio, intonaco
		Dim parete As New ClsPareteTermica With {.Descr = "Parete d'esempio", .Orient = 1}
		parete.materiali.Add(New ClsMateriale With {.cat = "ISO", .Descr = "Isolante", .Spess = 0.08, .Lambda = 0.035, .Rho = 30, .C = 1450})
		parete.materiali.Add(New ClsMateriale With {.cat = "MUR", .Descr = "Laterizio", .Spess = 0.25, .Lambda = 0.5, .Rho = 1600, .C = 840})
		parete.materiali.Add(New ClsMateriale With {.cat = "INT", .Descr = "Intonaco", .Spess = 0.015, .Lambda = 0.7, .Rho = 1400, .C = 1000})
		parete.CalcMassaSup()
		parete.CalcU()
		Console.WriteLine("Parete: U {0:0.000} W/m²K, Yie {1:0.000} W/m²K, massa superficiale {2:0} kg/m²", parete.U, parete.Yie, parete.MassaSup)

		' Finestra a sud a Roma: 1.2 × 1.5 m, doppio vetro U 1.1 e g 0.6, telaio U 1.5
		With ZenvozoIO.Prog.Clima
			.Sigla = "RM"
			.ID = 3
		End With
		Dim fin As New ClsFinestra(ZenvozoIO.Prog.Clima) With {.Descr = "Finestra d'esempio", .Lw = 1.2, .Hw = 1.5, .Ff = 0.2}
		fin.Trasp.NrVetri = 2
		fin.Trasp.U = 1.1
		fin.Trasp.Ggln = 0.6
		fin.Telaio.U = 1.5
		fin.GiuntoTrasp.LunghTot = 4.3 ' perimetro visibile del vetro, m
		fin.Nr(1) = 1
		Dim asol As Double = fin.Asol(1, 7)
		Console.WriteLine("Finestra: Uw {0:0.000} W/m²K, area solare equivalente a luglio verso sud {1:0.000} m², apporto {2:0} kWh",
						  fin.U, asol, asol * ZenvozoIO.Prog.Clima.Irr(7, 1) * ZenvozoUtil.GiorniMese(7))

		ZenvozoIO.ChiudiConnServer()
	End Sub
End Module
