''' <summary>
''' The shared helpers: numbers, psychrometrics, complex matrices, reference tables and strings.
''' </summary>
Public Class TestUtil
	<Fact>
	Sub RegrTrovaLaRettaDeiMinimiQuadrati()
		' y = 2 + 3x on four points; arrays are 1-based.
		Dim Y() As Double = {0, 5, 8, 11, 14}
		' Row 0 and column 0 stay unused, and column 1 is all ones for the intercept, so the fit
		' for x = 1..4 and y = 5, 8, 11, 14 gives be(1) = 2 and be(2) = 3.
		Dim X(4, 2) As Double
		For i = 1 To 4
			X(i, 1) = 1
			X(i, 2) = i
		Next
		Dim be(2) As Double
		ZenvozoUtil.Regr(Y, X, be)
		Assert.Equal(2, be(1), 6)
		Assert.Equal(3, be(2), 6)
	End Sub

	<Fact>
	Sub PressSatEInvPressSatSonoInverseSuiDueRami()
		' The temperatures cover below, at and above zero.
		For Each t In {-10.0, 0.0, 25.0}
			Assert.Equal(t, ZenvozoUtil.InvPressSat(ZenvozoUtil.PressSat(t)), 6)
		Next
		Assert.Equal(610.5, ZenvozoUtil.PressSat(0), 6)
		Assert.Equal(1000, ZenvozoUtil.InvUmidAss(ZenvozoUtil.UmidAss(1000)), 6)
	End Sub

	<Fact>
	Sub ProdMatMoltiplicaNellOrdineDato()
		Dim a As New ClsMatrCompl, b As New ClsMatrCompl
		a.Z11.Re = 1 : a.Z12.Im = 2 : a.Z21.Re = 3 : a.Z22.Re = 4
		b.Z11.Re = 0 : b.Z12.Re = 1 : b.Z21.Re = 1 : b.Z22.Im = 1
		Dim ab = ZenvozoUtil.ProdMat(a, b)
		' A·B = [[2i, 1 + i·2i], [4, 3 + 4i]]
		Assert.Equal(0, ab.Z11.Re) : Assert.Equal(2, ab.Z11.Im)
		' Z12 = 1·1 + 2i·i = 1 − 2 = −1.
		Assert.Equal(-1, ab.Z12.Re) : Assert.Equal(0, ab.Z12.Im)
		Assert.Equal(4, ab.Z21.Re) : Assert.Equal(3, ab.Z22.Re) : Assert.Equal(4, ab.Z22.Im)
		Dim ba = ZenvozoUtil.ProdMat(b, a)
		' In B·A, Z11 = 0·1 + 1·3 = 3 with no imaginary part, so the order of the operands
		' matters.
		Assert.NotEqual(ab.Z11.Im, ba.Z11.Im)
		Dim q = ZenvozoUtil.DivCompl(ab.Z22, ab.Z22)
		Assert.Equal(1, q.Re, 9) : Assert.Equal(0, q.Im, 9)
		' |3 + 4i| = √(9 + 16) = 5.
		Assert.Equal(5, ab.Z22.Modulo(), 9)
	End Sub

	<Fact>
	Sub ColonneExcelLetteraENumero()
		' The pairs 26/27 and 702/703 cross the step from one to two letters and from two to
		' three.
		For Each c In {1, 26, 27, 28, 702, 703}
			Assert.Equal(c, ZenvozoForm.LetteraColonna(ZenvozoForm.ColonnaLettera(c)))
		Next
		Assert.Equal("AB", ZenvozoForm.ColonnaLettera(28))
		' Zero gives an empty string, and a text containing a digit gives 0.
		Assert.Equal("", ZenvozoForm.ColonnaLettera(0))
		Assert.Equal(0, ZenvozoForm.LetteraColonna("A1"))
	End Sub

	<Fact>
	Sub NomeDuplNumeraIDoppioni()
		Dim pareti As New List(Of Object) From {New ClsPareteBase With {.Descr = "Muro"}, New ClsPareteBase With {.Descr = "Muro(1)"}}
		Assert.Equal("Muro(2)", ZenvozoStringhe.NomeDupl("Muro", pareti))
		' The "(1)" suffix is dropped before numbering, so both calls find Muro and Muro(1) taken
		' and return Muro(2).
		Assert.Equal("Muro(2)", ZenvozoStringhe.NomeDupl("Muro(1)", pareti))
		Assert.Equal("Tetto", ZenvozoStringhe.NomeDupl("Tetto", pareti))
		' Objects without Descr compare by ToString.
		Assert.Equal("a(1)", ZenvozoStringhe.NomeDupl("a", New List(Of Object) From {"a"}))
	End Sub

	<Fact>
	Sub InterpolazioniEdEstremi()
		Assert.Equal(2, ZenvozoUtil.Interp(15, 10, 20, 1, 3))
		' When both bounds are equal, the lower value 1 is returned.
		Assert.Equal(1, ZenvozoUtil.Interp(15, 10, 10, 1, 3))
		Assert.Equal(3, ZenvozoUtil.Interp2(0.5, 0.5, 0, 1, 0, 1, 0, 2, 4))
		Dim v() As Double = {3, -1, 7}
		Assert.Equal(7, ZenvozoUtil.ValoreMassimo(v))
		Assert.Equal(-1, ZenvozoUtil.ValoreMinimo(v))
		Assert.Equal(28, ZenvozoUtil.GiorniMese(2))
		' Month 13 gives 31.
		Assert.Equal(31, ZenvozoUtil.GiorniMese(13))
		' Hour 8760 maps to 1 January 2015 at 01:00.
		Assert.Equal(New Date(2015, 1, 1, 1, 0, 0), ZenvozoUtil.OraToData(8760))
		' From 31 Dec 2015 00:00 to 3 Jan 2016 07:00 is 3 days and 7 hours, so 72 + 7 = 79.
		Assert.Equal(79, New ZenvozoUtil().DataToOra(New Date(2016, 1, 3, 7, 0, 0), New Date(2015, 12, 31)))
	End Sub

	<Fact>
	Sub TabelleDiRiferimentoPerZonaEPeriodo()
		' orient 1 (walls), zone E, period 1; period 2 folds onto column 1.
		Assert.Equal(0.26, ZenvozoRif.Urif(1, "E", 1))
		' TipoParete(5) with period 2 gives the same 0.26 as orientation 1.
		Assert.Equal(0.26, ZenvozoRif.Urif(ZenvozoRif.TipoParete(5), "E", 2))
		Assert.Equal(0.31, ZenvozoRif.Ulim(ZenvozoRif.TipoParete(-1), "E", 0))
		Assert.Equal(0, ZenvozoRif.Udetr(0, " ", 0))
		Assert.Equal(1, ZenvozoRif.PeriodoUrif(3, 0, "LOMBARDIA"))
		Assert.Equal(0, ZenvozoRif.PeriodoUrif(0, 0, "LAZIO"))
		Assert.Equal(1, ZenvozoRif.PeriodoUlim(0, 1, "LOMBARDIA", True))
		Assert.Equal(0.78, ZenvozoRif.H1Tlim(2, 2, "C", 0, 0.2))
		Assert.Equal(0.6, ZenvozoRif.H1Tlim(ZenvozoRif.RigaSV(0, 0.5), "C"))
		Assert.Equal(0.1, ZenvozoRif.PsiRif("E", "W", 0))
		Assert.Equal("Orizzontale", ZenvozoStringhe.Sorient(0, 0))
		Assert.Equal("SO", ZenvozoStringhe.Sorient(8, 1))
		Assert.Equal("Controterra", ZenvozoStringhe.SAmbConf(-1))
		Assert.Equal("Balcone con serramento", ZenvozoUtil.NomeCatPonti("Bw1"))
		' 8760 is 365 × 24 hours.
		Assert.Equal(ZenvozoCostanti.Nt, 8760)
	End Sub

	<Fact>
	Sub FiltriDiTastieraEStringhe()
		' A typed comma becomes a decimal point.
		Assert.Equal("."c, ZenvozoUtil.Reali(","c))
		Assert.Equal("-"c, ZenvozoUtil.Interi("-"c))
		' A minus sign is blocked here and becomes a null char, unlike in Interi.
		Assert.Equal(vbNullChar, CStr(ZenvozoUtil.InteriPos("-"c)))
		' A single quote is doubled, as SQL string literals need.
		Assert.Equal("l''aria", ZenvozoUtil.Apo2("l'aria"))
		Assert.Equal("a &amp;&lt;b&gt;", ZenvozoUtil.EntitXml("a &<b>"))
		Assert.Equal("3.5", ZenvozoUtil.VirgPunto("3,5"))
	End Sub
End Class
