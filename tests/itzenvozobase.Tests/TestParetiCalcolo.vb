''' <summary>
''' Sample walls of the wall tests. Layer 0 is the outer side.
''' </summary>
Public Module ParetiCampione
	''' <summary>
	''' Mu is always 10 and vent defaults to 0, so only the cavity tests pass a ventilation code.
	''' </summary>
	Public Function Strato(cat As String, descr As String, spess As Double, lambda As Double, rho As Double, c As Double, Optional vent As Byte = 0) As ClsMateriale
		Return New ClsMateriale With {.cat = cat, .Descr = descr, .Spess = spess, .Lambda = lambda, .Rho = rho, .C = c, .Mu = 10, .Vent = vent}
	End Function

	''' <summary>
	''' Plaster 0.015, brick 0.25, insulation 0.08 (the example's wall).
	''' </summary>
	Public Function Muro(Optional orient As Integer = 1, Optional descr As String = "Muro prova") As ClsPareteIris
		' orient defaults to 1, and with these three layers Spess is 0.015 + 0.25 + 0.08 = 0.345
		' m.
		Dim p As New ClsPareteIris With {.Descr = descr, .Orient = orient}
		p.materiali.Add(Strato("INT", "Intonaco", 0.015, 0.7, 1400, 1000))
		p.materiali.Add(Strato("MUR", "Laterizio", 0.25, 0.5, 1600, 840))
		p.materiali.Add(Strato("ISO", "Isolante", 0.08, 0.035, 30, 1450))
		Return p
	End Function
End Module

Public Class TestParetiCalcolo
	<Fact>
	Sub MuroDaStrati()
		' MassaSup = 1400×0.015 + 1600×0.25 + 30×0.08 = 21 + 400 + 2.4 = 423.4. MassaSupInt drops
		' the plaster's 21, leaving 402.4. Chi = (21×1000 + 400×840 + 2.4×1450)/1000 = 360.48.
		Dim p = Muro()
		p.CalcMassaSup()
		p.CalcU()
		Assert.Equal(0.345, p.Spess, 9)
		Assert.Equal(423.4, p.MassaSup, 6)
		Assert.Equal(402.4, p.MassaSupInt, 6)
		Assert.Equal(360.48, p.Chi, 6)
		' 1 / (0.04 + 0.015/0.7 + 0.25/0.5 + 0.08/0.035 + 0.13); EN ISO 13786 values worked apart.
		Assert.Equal(0.335893, p.U, 5)
		Assert.Equal(0.048819, p.Yie, 5)
		Assert.Equal(6.383, p.ChiInt, 2)

		' Clone copies the layers, so a thicker layer in the copy leaves the original's 0.015. U
		' carries over unchanged, and Yie does too when cloning through the base type.
		Dim c = p.Clone
		c.materiali(0).Spess = 1
		Assert.Equal(0.015, p.materiali(0).Spess)
		Assert.Equal(p.U, c.U)
		Dim ct As ClsPareteTermica = DirectCast(p, ClsPareteTermica).Clone
		Assert.Equal(p.Yie, ct.Yie)

		' Insulation outside, plaster inside: same U, the inner side now heavy.
		p.InvertiEstInt()
		Assert.Equal({"ISO", "MUR", "INT"}, p.materiali.Select(Function(m) m.cat))
		p.CalcU()
		Assert.Equal(0.335893, p.U, 5)
		Assert.Equal(56.53, p.ChiInt, 1)

		' CloneSpess keeps each layer's thickness but zeroes Lambda and Lungh.
		Dim s = p.CloneSpess
		Assert.Equal(0, s.Lungh)
		Assert.Equal(0, s.materiali(1).Lambda)
		Assert.Equal(0.25, s.materiali(1).Spess)
		' Lungh comes to 1.035, three times the 0.345 thickness.
		p.CalcLungh()
		Assert.Equal(1.035, p.Lungh, 9)
		' SpessMat leaves out the TRN layer, and with argument 1 it adds that layer's 0.5: 0.345 +
		' 0.5 = 0.845.
		p.materiali.Add(Strato("TRN", "Terreno", 0.5, 2, 2000, 1000))
		Assert.Equal(0.345, p.SpessMat, 9)
		Assert.Equal(0.845, p.SpessMat(1), 9)
	End Sub

	<Fact>
	Sub RsiPerOrientamentoERseVersoNonRiscaldato()
		Dim rStrati = 0.015 / 0.7 + 0.25 / 0.5 + 0.08 / 0.035
		' Each case is (orient, Bint, Rse, Rsi). Orientation sets Rsi to 0.13, 0.10 or 0.17, and
		' Bint 1 replaces Rse 0.04 with that orientation's Rsi. U is 1/(Rse + layers + Rsi) in
		' every case.
		For Each caso In {(1, 0, 0.04, 0.13), (0, 0, 0.04, 0.1), (-1, 0, 0.04, 0.17), (1, 1, 0.13, 0.13), (-1, 1, 0.17, 0.17)}
			Dim p = Muro(caso.Item1)
			p.Bint = caso.Item2
			p.CalcU()
			Assert.Equal(caso.Item3, p.Rse, 9)
			Assert.Equal(caso.Item4, p.Rsi, 9)
			Assert.Equal(1 / (caso.Item3 + rStrati + caso.Item4), p.U, 9)
		Next
	End Sub

	<Fact>
	Sub IntercapedineFortementeEDebolmenteVentilata()
		Dim p As New ClsPareteTermica With {.Orient = 1}
		p.materiali.Add(Strato("MUR", "Paramento", 0.12, 0.6, 1600, 840))
		p.materiali.Add(Strato("INA", "Intercapedine", 0.04, 0.2, 1.2, 1000, 2))
		p.materiali.Add(Strato("ISO", "Isolante", 0.06, 0.04, 30, 1450))
		p.materiali.Add(Strato("MUR", "Laterizio", 0.2, 0.5, 1600, 840))
		p.CalcU()
		' The cavity is layer 2: the outer brick drops out and the cavity counts as Rsi.
		Assert.Equal(2, p.Bvent)
		Assert.Equal(1 / (0.13 + 0.06 / 0.04 + 0.2 / 0.5 + 0.13), p.U, 9)

		' With Vent 1 every layer and Rse 0.04 stay, and the cavity counts half of its 0.04/0.2 =
		' 0.2, that is 0.1.
		p.materiali(1).Vent = 1
		p.CalcU()
		Assert.Equal(0, p.Bvent)
		Assert.Equal(1 / (0.04 + 0.12 / 0.6 + 0.2 / 2 + 0.06 / 0.04 + 0.2 / 0.5 + 0.13), p.U, 9)
	End Sub

	<Fact>
	Sub YieDiMuroMassivoELeggero()
		Dim cls As New ClsPareteTermica With {.Orient = 1}
		' For 0.3 m of concrete, U = 1/(0.04 + 0.3/1.8 + 0.13) = 1/0.3367 = 2.9703, while Yie
		' drops to 0.8968. Light insulation keeps Yie within 1% of U.
		cls.materiali.Add(Strato("CLS", "Calcestruzzo", 0.3, 1.8, 2400, 1000))
		cls.CalcU()
		Assert.Equal(2.9703, cls.U, 4)
		Assert.Equal(0.8968, cls.Yie, 4)

		Dim iso As New ClsPareteTermica With {.Orient = 1}
		iso.materiali.Add(Strato("ISO", "Isolante", 0.05, 0.035, 30, 1450))
		iso.CalcU()
		Assert.InRange(iso.Yie / iso.U, 0.99, 1.0)

		' No heat capacity: a plain chain of resistances, Yie = U.
		iso.materiali(0).Rho = 0
		iso.CalcU()
		Assert.Equal(iso.U, iso.Yie, 12)
	End Sub
End Class
