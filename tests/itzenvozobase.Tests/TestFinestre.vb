''' <summary>
''' Windows: U from their parts, solar factors and gains, archives.
''' </summary>
Public Class TestFinestre
	''' <summary>
	''' 1.2 × 1.5 m, Ff 0.2, double glazing U 1.1 g 0.6, frame U 1.5, 5 m of glass edge, one
	''' window facing south (orientation 1), in Roma.
	''' </summary>
	Friend Shared Function Campione() As ClsFinestra
		Ambiente.Avvia()
		ZenvozoIO.Prog.Clima.Sigla = "RM"
		ZenvozoIO.Prog.Clima.ID = 3
		Dim f As New ClsFinestra(ZenvozoIO.Prog.Clima) With {.Descr = "Campione", .Lw = 1.2, .Hw = 1.5, .Ff = 0.2}
		f.Trasp.NrVetri = 2
		f.Trasp.U = 1.1
		f.Trasp.Ggln = 0.6
		f.Telaio.U = 1.5
		f.GiuntoTrasp.LunghTot = 5
		f.Nr(1) = 1
		Return f
	End Function

	<Fact>
	Sub ULaCalcolanoLePartiEResisteSeImpostataAMano()
		Dim f = Campione()
		' (1.1·1.44 + 1.5·0.36 + 0.06·5) / 1.8, wood frame, uncoated panes
		Assert.Equal(2.424 / 1.8, f.U, 6)
		f.U = 2
		Assert.Equal(2, f.U)
		f.Telaio.U = 1.8
		Assert.Equal(2.532 / 1.8, f.U, 6)
		f.Oscur.DeltaR = 0.15
		f.Oscur.Fshut = 0.6
		Dim Ushut = 1 / (1.8 / 2.532 + 0.15)
		Assert.Equal(Ushut, f.Ushut, 6)
		Assert.Equal(0.6 * Ushut + 0.4 * 2.532 / 1.8, f.Ucorr, 6)
		Assert.Equal(1 / (1.8 / 2.532 - 0.17), f.Hpl(0), 6)
		Assert.Equal(1 / (1 / Ushut - 0.17), f.Hpl(1), 6)
		' no screen: Scherm.Fshut is 1, so the reference U gets all the shutter
		Assert.Equal(1 / (1 / 2.0 + 0.15), f.UcorrRif(2), 6)
		f.IndQ = 4
		Assert.Equal(2.5, f.Q)
	End Sub

	''' <summary>
	''' Psi of the glass edge (EN ISO 10077-1 table): panes, low-e faces towards a cavity, frame
	''' material and BMiglio. The coated face of the last pane is read from that pane.
	''' </summary>
	<Fact>
	Sub PsiDelGiuntoDaVetriRivestimentiETelaio()
		Dim psi = Function(nr As Integer, mat As Byte, migl As Byte, rivesti As Action(Of ClsTrasp)) As Double
					  Dim f = Campione()
					  f.Trasp.NrVetri = nr
					  f.Telaio.IndMat = mat
					  rivesti?.Invoke(f.Trasp)
					  f.GiuntoTrasp.BMiglio = migl
					  Return f.GiuntoTrasp.Psi
				  End Function
		Dim lowE As Action(Of ClsTrasp) = Sub(t) t(t.NrVetri).epsEst = 0.1
		Assert.Equal(0, psi(1, 0, 0, Nothing))
		Assert.Equal(0.06, psi(2, 0, 0, Nothing))
		Assert.Equal(0.08, psi(2, 0, 0, lowE))
		Assert.Equal(0.06, psi(2, 0, 1, lowE))
		Assert.Equal(0.05, psi(2, 6, 0, lowE))
		Assert.Equal(0.01, psi(2, 6, 1, Nothing))
		Assert.Equal(0.11, psi(2, 7, 0, lowE))
		Assert.Equal(0.08, psi(2, 7, 0, Nothing))
		' triple glazing: one low-e face on the middle pane leaves two uncoated
		Assert.Equal(0.06, psi(3, 0, 0, Sub(t) t(2).epsInt = 0.1))
		Assert.Equal(0.08, psi(3, 0, 0, Sub(t)
											t(1).epsInt = 0.1
											t(2).epsEst = 0.1
										End Sub))
	End Sub

	''' <summary>
	''' Opaque panel: its area by BOpa, the joint around it by Tipo (sashes, Hg or Hg2) and BOpa.
	''' </summary>
	<Fact>
	Sub PannelloOpacoEGiuntoPerTipoEBOpa()
		Dim f = Campione()
		f.BOpa = 2
		f.Pann.U = 0.8
		f.GiuntoTrasp.LunghTot = 0
		f.BcalcU = True
		Assert.Equal(0, f.Trasp.Area)
		Assert.Equal(1.44, f.Pann.Area, 6)
		Assert.Equal((1.5 * 0.36 + 0.8 * 1.44) / 1.8, f.U, 6)
		f.Area = 2
		Assert.Equal((1.5 * 0.4 + 0.8 * 1.6) / 2, f.U, 6)
		f.BOpa = 0
		Assert.Equal(0, f.Pann.Area)
		Assert.Equal(1.6, f.Trasp.Area, 6)

		Dim lungh = Function(tipo As Byte, opa As Byte) As Double
						Dim g = Campione()
						g.Lg = 0.5 : g.Hg = 1.2 : g.Hg2 = 0.4
						g.Tipo = tipo : g.BOpa = opa
						g.GiuntoPann.LunghTot = 9
						Return g.GiuntoPann.LunghTot
					End Function
		Assert.Equal(2 * (0.5 + 1.2) * 2, lungh(2, 1), 6)
		Assert.Equal(2 * (0.5 + 1.2) * 2, lungh(2, 2), 6)
		Assert.Equal(9, lungh(2, 0))
		Assert.Equal(2 * (0.5 + 0.4) * 2, lungh(6, 1), 6)
		Assert.Equal(9, lungh(6, 2))
		Assert.Equal(9, lungh(10, 1))
	End Sub

	''' <summary>
	''' Effective g by shading type; Scherm.Fshut is asked from the window except when given.
	''' </summary>
	<Fact>
	Sub GglShPerTipoDiSchermatura()
		Dim f = Campione()
		Const g = 0.54
		Assert.Equal(g, f.GglSh, 6)
		Assert.Equal(1, f.Scherm.Fshut, 6)
		With f.Scherm
			.TipoCalc = 1 : .Fshut = 0.5
			Assert.Equal(g * 0.5, f.GglSh, 6)
			Assert.Equal(0.5, .Fshut)
			.TipoCalc = 2 : .Besterna = 0 : .Rho = 0.1 : .Alpha = 0.2 : .Tau = 0.3
			Dim Ue = 1 / (1 / 1.1 + 1 / 30)
			Assert.Equal(g * (1 - g * 0.1 - 0.2 * Ue / 30), f.GglSh, 6)
			Assert.Equal(f.GglSh / g, .Fshut, 6)
			.Besterna = 1
			Ue = 1 / (1 / 1.1 + 1 / 5 + 1 / 10)
			Assert.Equal(0.3 * g + 0.2 * Ue / 10 + 0.3 * (1 - g) * Ue / 5, f.GglSh, 6)
			.Besterna = 2
			Ue = 1 / (1 / 1.1 + 1 / 3)
			Assert.Equal(g * 0.3 + g * (0.2 + (1 - g) * 0.1) * Ue / 3, f.GglSh, 6)
		End With
	End Sub

	<Fact>
	Sub FwAZeroGradiEAdAngoloGrande()
		Dim f = Campione()
		Assert.Equal((0.8 * 100 + 300) / 400, f.Fw(100, 300, 0), 6)
		' Q 2.5 at 81° (z 0.9), double glazing: 1 - 0.1 z² - 8 z^(5.2 + 0.7 Q) + 7.1 z^(5.38 + 0.81 Q)
		f.IndQ = 4
		Dim ff1 = 1 - 0.1 * 0.81 - 8 * 0.9 ^ 6.95 + 7.1 * 0.9 ^ 7.405
		Assert.Equal((0.8 * 100 + ff1 * 300) / 400, f.Fw(100, 300, 81), 6)
	End Sub

	''' <summary>
	''' Solar gains of the south window in July: Fw of double glazing (0.81), shading of the Clima
	''' at the angles given, Scherm.Fshut and FshutRif.
	''' </summary>
	<Fact>
	Sub ApportiSolariConFwOmbreESchermi()
		Dim f = Campione()
		Dim base = 0.6 * 0.8 * 1.8
		Assert.Equal(base * 0.81, f.Asol(1, 7), 6)
		Assert.Equal(base * 0.81, f.AsolEst(1), 6)
		f.Ombre.Ang(1, 1) = 30
		Dim cli = ZenvozoIO.Prog.Clima
		Assert.Equal(cli.Fov(7, 1, 1) * base * 0.81, f.Asol(1, 7), 6)
		f.Scherm.TipoCalc = 1
		f.Scherm.Fshut = 0.5
		f.Scherm.FshutRif = 0.4
		Assert.Equal(0.5 * cli.Fov(7, 1, 1) * base * 0.81, f.Asol(1, 7), 6)
		Assert.Equal(0.4 * cli.Fov(7, 1, 1) * base * 0.81, f.AsolRif(1, 7), 6)
		Assert.Equal(0.5 * base * 0.81, f.AsolEst(1), 6)
		f.Trasp.NrVetri = 3
		Assert.NotEqual(0.5 * base * 0.81, f.AsolEst(1), 6)
		' single glazing takes its own Fw rows (0.85 south in July)
		Dim v As New ClsFinestra(cli) With {.Lw = 1.2, .Hw = 1.5, .Ff = 0.2}
		v.Trasp.NrVetri = 1 : v.Trasp.Ggln = 0.6 : v.Nr(1) = 1
		Assert.Equal(base * 0.85, v.Asol(1, 7), 6)
	End Sub
End Class
