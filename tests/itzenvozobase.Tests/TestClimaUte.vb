''' <summary>
''' User places in climaU.mdb: the archive dialog and the Excel import.
''' </summary>
Public Class TestClimaUte
	''' <summary>
	''' Searches the whole control tree by name and takes the first match. It throws if nothing is
	''' found.
	''' </summary>
	Private Shared Function Ctl(frm As Form, nome As String) As Object
		Return frm.Controls.Find(nome, True)(0)
	End Function

	Private Shared Function Conta(sql As String, ParamArray valori As Object()) As Long
		Using c As New Data.SQLite.SQLiteConnection("Data Source=" & IO.Path.Combine(Ambiente.CartellaTest, "climaU.mdb"))
			c.Open()
			Dim cmd As New Data.SQLite.SQLiteCommand(sql, c)
			For i = 0 To valori.Length - 1
				cmd.Parameters.AddWithValue("@p" & i, valori(i))
			Next
			Return CLng(cmd.ExecuteScalar())
		End Using
	End Function

	<Fact>
	Sub LocalitaUtenteSalvateRiaperteEdEliminateDallArchivio()
		Ambiente.Avvia()
		Dim cli = ZenvozoIO.Prog.Clima
		TestClima.Luogo(cli, "MI", 1)
		' No user place has ID 999, so the place stays Milano.
		cli.ApriUte(cli.ConnCliUte, 999)
		Assert.Equal(("Milano", 2.4), (cli.Comune, cli.Te(1)))
		cli.ApriUte(cli.ConnCliUte, 1)
		' The sample user place has norm -1 and no zone ("---").
		Assert.Equal(("Rifugio esempio", -1, "---", 2000.0, -6.5, 247.0, 0.7), (cli.Comune, cli.IndNorma, cli.Zc, cli.Alt, cli.Te(1), cli.Press(1), cli.Urel(1)))
		' Irr(1, 0) is direct plus diffuse, 0.57 + 1.15.
		Assert.Equal(0.57 + 1.15, cli.Irr(1, 0), 6)
		' The same place is saved twice, under IDs 90 and 91, each with its own name.
		For Each c In {(90, "Da eliminare"), (91, "Da tenere")}
			cli.ID = c.Item1 : cli.Comune = c.Item2
			cli.SalvaUte(cli.ConnCliUte)
		Next
		Dim copia As New ClsClima
		' Reopened in a fresh object, to show the data came from the archive and not from memory.
		copia.ApriUte(copia.ConnCliUte, 90)
		Assert.Equal(("Da eliminare", 46.5, 2000.0, -6.5, 247.0, 0.7, 4.05), (copia.Comune, copia.Lat, copia.Alt, copia.Te(1), copia.Press(1), copia.Urel(1), copia.Irr(1, 1)))

		Using frm As New FrmLocUte
			frm.Show()
			Application.DoEvents()
			Dim grd As DataGridView = Ctl(frm, "GrdLoc"), chk As CheckBox = Ctl(frm, "ChkSel"), btn As Button = Ctl(frm, "btnElim")
			grd.Refresh() : Application.DoEvents()
			' Row index -1 gives the header cell of the check column.
			Dim r = grd.GetCellDisplayRectangle(grd.Columns("colChk").Index, -1, False)
			Assert.True(chk.Visible AndAlso Not btn.Enabled)
			' The select-all checkbox has to lie within that header cell horizontally.
			Assert.InRange(chk.Left - grd.Left, r.Left, r.Right - chk.Width)
			' Names starting with Milano are skipped, since the Excel test adds Milano entries to
			' the same archive. The rest are expected in alphabetical order.
			Assert.Equal({"Da eliminare", "Da tenere", "Rifugio esempio"}, grd.Rows.Cast(Of DataGridViewRow).Select(Function(x) CStr(x.Cells(0).Value)).Where(Function(n) Not n.StartsWith("Milano")))
			' Ticking the header checks every row and enables deletion.
			chk.Checked = True
			Assert.True(btn.Enabled)
			' Every row except the one to delete is unticked, so only ID 90 goes.
			For Each row As DataGridViewRow In grd.Rows
				If CStr(row.Cells(0).Value) <> "Da eliminare" Then row.Cells("colChk").Value = False
			Next
			' The confirmation box is answered Yes. Exactly one box is expected.
			Dim visti = Ambiente.ConDialoghi(Sub() btn.PerformClick(), Sub(f) f.DialogResult = DialogResult.Yes)
			Assert.Single(visti)
			' After deletion the header box is cleared and the button is disabled again.
			Assert.False(chk.Checked OrElse btn.Enabled)
			Assert.DoesNotContain("Da eliminare", grd.Rows.Cast(Of DataGridViewRow).Select(Function(x) CStr(x.Cells(0).Value)))
		End Using
		Assert.Equal(0L, Conta("SELECT COUNT(*) FROM localita WHERE IDloc=90") + Conta("SELECT COUNT(*) FROM datiMensili WHERE IDloc=90"))
		' IDs 1 and 91 keep their 12 monthly rows each, so 24 in all.
		Assert.Equal(24L, Conta("SELECT COUNT(*) FROM datiMensili WHERE IDloc IN (1, 91)"))
		' Restores Milano, because Prog.Clima is shared by all the tests.
		TestClima.Luogo(cli, "MI", 1)
	End Sub

	''' <summary>A one-sheet xlsx: header row, then the rows given (numbers only).</summary>
	Private Shared Function Xlsx(righe As Double()()) As String
		' The parts are written to a folder, and the folder is then zipped into the .xlsx.
		Dim dir = IO.Path.Combine(Ambiente.CartellaTest, Guid.NewGuid.ToString("N"))
		Const ns = "http://schemas.openxmlformats.org/"
		Dim rel = Function(tipo As String, dest As String) String.Format("<Relationships xmlns=""{0}package/2006/relationships""><Relationship Id=""rId1"" Type=""{0}officeDocument/2006/relationships/{1}"" Target=""{2}""/></Relationships>", ns, tipo, dest)
		' Row 1 holds only the text "Mese" in A1. Data rows start at row 2.
		Dim foglio As New Text.StringBuilder("<row r=""1""><c r=""A1"" t=""inlineStr""><is><t>Mese</t></is></c></row>")
		For i = 0 To righe.Length - 1
			foglio.AppendFormat("<row r=""{0}"">", i + 2)
			For j = 0 To righe(i).Length - 1
				' Column letters come from 65 + j, so up to column Z. Invariant culture keeps the
				' decimal point a dot.
				foglio.AppendFormat(Globalization.CultureInfo.InvariantCulture, "<c r=""{0}{1}""><v>{2}</v></c>", ChrW(65 + j), i + 2, righe(i)(j))
			Next
			foglio.Append("</row>")
		Next
		Dim parti As New Dictionary(Of String, String) From {
			{"[Content_Types].xml", String.Format("<Types xmlns=""{0}package/2006/content-types""><Default Extension=""rels"" ContentType=""application/vnd.openxmlformats-package.relationships+xml""/><Default Extension=""xml"" ContentType=""application/xml""/><Override PartName=""/xl/workbook.xml"" ContentType=""application/vnd.openxmlformats-officedocument.spreadsheetml.sheet.main+xml""/><Override PartName=""/xl/worksheets/sheet1.xml"" ContentType=""application/vnd.openxmlformats-officedocument.spreadsheetml.worksheet+xml""/></Types>", ns)},
			{"_rels/.rels", rel("officeDocument", "xl/workbook.xml")},
			{"xl/_rels/workbook.xml.rels", rel("worksheet", "worksheets/sheet1.xml")},
			{"xl/workbook.xml", String.Format("<workbook xmlns=""{0}spreadsheetml/2006/main"" xmlns:r=""{0}officeDocument/2006/relationships""><sheets><sheet name=""Dati"" sheetId=""1"" r:id=""rId1""/></sheets></workbook>", ns)},
			{"xl/worksheets/sheet1.xml", String.Format("<worksheet xmlns=""{0}spreadsheetml/2006/main""><sheetData>{1}</sheetData></worksheet>", ns, foglio)}}
		For Each p In parti
			Dim f = IO.Path.Combine(dir, p.Key)
			IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(f))
			IO.File.WriteAllText(f, p.Value)
		Next
		' CreateFromDirectory puts the parts at the root of the zip, where the package paths
		' expect them.
		IO.Compression.ZipFile.CreateFromDirectory(dir, dir & ".xlsx")
		Return dir & ".xlsx"
	End Function

	<Fact>
	Sub ImportazioneDaExcelCreaLocalitaConNomeUnico()
		Ambiente.Avvia()
		Dim cli = ZenvozoIO.Prog.Clima
		TestClima.Luogo(cli, "MI", 1)
		' Columns: month, temperature, direct, diffuse, vapour pressure.
		Dim file = Xlsx(Enumerable.Range(1, 12).Select(Function(m) New Double() {m, m - 3, 1 + m / 10, 0.5, 600 + 10 * m}).ToArray)
		' The file reaches the form through Tag.
		Using frm As New FrmImportaExcel With {.Tag = file}
			frm.Show()
			Application.DoEvents()
			' The sheet grid shows the header plus the 12 data rows.
			Assert.Equal(13, CType(Ctl(frm, "GrdFoglio"), DataGridView).Rows.Count)
			Dim grd As DataGridView = Ctl(frm, "GrdDati")
			' One data row for each of the 15 importable quantities.
			Assert.Equal(15, grd.Rows.Count)
			' January data starts at sheet row 2.
			CType(Ctl(frm, "NumGennaio"), NumericUpDown).Value = 2
			' Data rows 0, 1, 2 and 12 are taken from sheet columns 2 to 5 (B to E). Row 12 is the
			' vapour pressure.
			For Each c In {(0, 2), (1, 3), (2, 4), (12, 5)}
				grd.Rows(c.Item1).Cells("colSel").Value = True
				grd.Rows(c.Item1).Cells("colCol").Value = c.Item2
			Next
			' Imported twice. The first import keeps the name Milano and the second becomes
			' Milano(1).
			For i = 1 To 2
				Dim visti = Ambiente.ConDialoghi(Sub() CType(Ctl(frm, "btnImporta"), Button).PerformClick(), Sub(f) f.DialogResult = DialogResult.OK)
				' Mono's message box paints its text: only an untitled box with OK is seen ("Errore" otherwise).
				Assert.Equal({"|OK"}, visti)
			Next
		End Using
		Dim id = Conta("SELECT IDloc FROM localita WHERE nome=@p0", "Milano(1)")
		Assert.Equal(1L, Conta("SELECT COUNT(*) FROM localita WHERE nome=@p0", "Milano"))
		Assert.Equal(12L, Conta("SELECT COUNT(*) FROM datiMensili WHERE IDloc=@p0", id))
		Dim letto As New ClsClima
		letto.ApriUte(letto.ConnCliUte, CInt(id))
		' January: temperature 1 - 3, direct 1 + 0.1, diffuse 0.5, pressure 610.
		Assert.Equal((-2.0, 1.1, 0.5, 610.0), (letto.Te(1), letto.IrrDir(1), letto.IrrDiff(1), letto.Press(1)))
		' The missing humidity is derived from the imported pressure.
		Assert.Equal(610 / ZenvozoUtil.PressSat(-2, 0), letto.Urel(1), 6)
		' November: 11 - 3 = 8.
		Assert.Equal(8.0, letto.Te(11))
		TestClima.Luogo(cli, "MI", 1)
	End Sub
End Class
