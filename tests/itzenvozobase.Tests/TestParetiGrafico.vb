''' <summary>
''' Checks the picture and report output of the sample ClsPareteIris walls. The drawing test renders
''' the wall for each orientation into a PictureBox and a PNG file, reads pixels back through
''' StessoColore, and checks that PointToIndex maps the same points to their layers. It then draws
''' straight onto a bitmap's Graphics to test single-layer and highlight drawing. The report test
''' writes a wall into a MigraDoc section and searches its DDL text and its RTF rendering.
''' </summary>
Public Class TestParetiGrafico
	''' <summary>
	''' Compares ARGB values, since a pixel read back is an unnamed Color and Color equality also
	''' compares names.
	''' </summary>
	Private Shared Sub StessoColore(atteso As Color, bmp As Bitmap, pt As Point)
		Assert.Equal(atteso.ToArgb, bmp.GetPixel(pt.X, pt.Y).ToArgb)
	End Sub

	''' <summary>
	''' A 200 × 200 picture: 170 px for 0.345 m of layers, brick from 7 to 131 px, insulation from
	''' 131 px on, counted from the outer side (left, top, or bottom for a floor).
	''' </summary>
	<Fact>
	Sub GraficoDisegnaGliStratiPerOrientamento()
		Ambiente.Avvia()
		Dim pic As New PictureBox With {.Width = 200, .Height = 200}
		For Each caso In {(1, New Point(79, 100), New Point(160, 100)),
						  (0, New Point(100, 79), New Point(100, 160)),
						  (-1, New Point(100, 115), New Point(100, 40))}
			Dim p = Muro(caso.Item1)
			' Each file name carries the orientation, so the three pictures do not overwrite one
			' another.
			Dim file = IO.Path.Combine(Ambiente.CartellaTest, "graf" & caso.Item1 & ".png")
			p.Grafico(pic, 1, file)
			Assert.NotNull(pic.Image)
			' PointToIndex maps the same pixels whose colours are checked below back to layer 1,
			' the brick, and layer 2, the insulation.
			Assert.Equal(1, p.PointToIndex(caso.Item2, 200, 200))
			Assert.Equal(2, p.PointToIndex(caso.Item3, 200, 200))
			Using bmp As New Bitmap(file)
				StessoColore(ZenvozoGraf.Colore("MUR"), bmp, caso.Item2)
				StessoColore(ZenvozoGraf.Colore("ISO"), bmp, caso.Item3)
			End Using
		Next

		Dim m = Muro(1)
		Using bmp As New Bitmap(200, 200), g = Graphics.FromImage(bmp)
			' Without the plaster, the brick fills 0.25/0.33 of the width from the left margin.
			m.GraficoDiretto(g, 200, 200, 0)
			StessoColore(ZenvozoGraf.Colore("MUR"), bmp, New Point(12, 100))
			StessoColore(ZenvozoGraf.Colore("ISO"), bmp, New Point(150, 100))
			' EvidenziaStrato paints over layer 1, so pixel 79 no longer has the brick colour.
			m.EvidenziaStrato(g, 1, 200, 200)
			Assert.NotEqual(ZenvozoGraf.Colore("MUR").ToArgb, bmp.GetPixel(79, 100).ToArgb)
			g.Clear(Color.White)
			' DisegnaStrato draws layer 2 alone into the cleared bitmap: its colour at the centre,
			' white at x 60.
			m.DisegnaStrato(g, 100, 100, 200, 200, 2)
			StessoColore(ZenvozoGraf.Colore("ISO"), bmp, New Point(100, 100))
			StessoColore(Color.White, bmp, New Point(60, 100))
		End Using
	End Sub

	<Fact>
	Sub ScriviParCompilaLaSezione()
		Ambiente.Avvia()
		Dim p = Muro()
		' The cavity goes in at index 1, moving the brick to 2 and the insulation to 3, so
		' materiali(3).Diff belongs to the insulation.
		p.materiali.Insert(1, Strato("INA", "Intercapedine", 0.04, 0.2, 1.2, 1000, 2))
		p.CalcMassaSup()
		p.CalcU()
		Dim doc As New MigraDoc.DocumentObjectModel.Document
		Dim sec = doc.AddSection
		Dim png = IO.Path.Combine(FileIO.SpecialDirectories.Temp, "graf1.png")
		' graf1.png is deleted first, so finding it afterwards shows ScriviPar wrote it during
		' this call.
		IO.File.Delete(png)
		p.ScriviPar(sec, 1)
		Assert.True(IO.File.Exists(png))
		' DdlWriter turns the document into text, so labels, units and formatted values can be
		' searched for.
		Dim ddl = MigraDoc.DocumentObjectModel.IO.DdlWriter.WriteToString(doc)
		For Each testo In {"Laterizio", "Intercapedine", "kg/m³", "W/mK", "Trasmittanza [W/m²K]", p.U.ToString("0.000"),
						   p.MassaSupInt.ToString("0.0"), p.Chi.ToString("0.0"), (p.materiali(3).Diff * 1000000).ToString("0.000")}
			Assert.Contains(testo, ddl)
		Next
		' the rendered report holds the picture's PNG data
		Assert.Contains("\pngblip", New MigraDoc.RtfRendering.RtfDocumentRenderer().RenderToString(doc, System.IO.Path.GetTempPath))
	End Sub
End Class
