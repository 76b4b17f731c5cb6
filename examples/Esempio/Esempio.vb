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

		ZenvozoIO.ChiudiConnServer()
	End Sub
End Module
