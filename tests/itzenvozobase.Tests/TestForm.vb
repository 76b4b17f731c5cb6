''' <summary>
''' Helpers that the program's forms share.
''' </summary>
Public Class TestForm
	''' <summary>
	''' Expected colours come from the scheme: panels take ColSfondo, plain buttons and the
	''' Fixed3D-bordered label take ColDett, and label text takes ColTesti. The panel's children are
	''' reached although they sit one level down. The button named btnInfo1 ends up transparent and
	''' the grid cells light yellow, and neither colour comes from the scheme.
	''' </summary>
	<Fact>
	Sub ColFormColoraIControlliAnnidati()
		Ambiente.Avvia()
		Dim frm As New Form
		Dim pnl As New Panel
		Dim btn As New Button, info As New Button With {.Name = "btnInfo1"}
		Dim lbl As New Label, lblBordo As New Label With {.BorderStyle = BorderStyle.Fixed3D}
		Dim grd As New DataGridView
		grd.Columns.Add("a", "a")
		pnl.Controls.AddRange({btn, lbl, grd})
		frm.Controls.AddRange({pnl, info, lblBordo})
		Dim col As New ClsSistCol With {.ColSfondo = Color.Azure, .ColTesti = Color.Navy, .ColDett = Color.Teal}
		Dim prog As New ClsProg With {.SistCol = col}
		prog.ColForm(frm)
		Assert.Equal(Color.Azure, pnl.BackColor)
		Assert.Equal(Color.Teal, btn.BackColor)
		Assert.Equal(Color.Transparent, info.BackColor)
		Assert.Equal(Color.Navy, lbl.ForeColor)
		Assert.Equal(Color.Teal, lblBordo.BackColor)
		Assert.Equal(Color.LightYellow, grd.Columns(0).DefaultCellStyle.BackColor)
		' InitFormFiglio is expected to maximise the form and remove its control box.
		ZenvozoForm.InitFormFiglio(frm)
		Assert.Equal(FormWindowState.Maximized, frm.WindowState)
		Assert.False(frm.ControlBox)
	End Sub

	''' <summary>
	''' '3a,5' loses the letter and keeps the decimal comma, with one dialog shown. With 1 as the
	''' second argument, the minus and the comma go too ('-3,5' becomes '35'). With limits 0 and 10,
	''' '12' becomes the Double 10, while '7' stays as text and no dialog appears.
	''' </summary>
	<Fact>
	Sub ValCellaRipulisceELimita()
		Dim cella As Object = "3a,5"
		Dim visti = Ambiente.ConDialoghi(Sub() ZenvozoForm.ValCella(cella), Sub(f) f.Close())
		Assert.Equal("3,5", cella)
		Assert.Single(visti)
		cella = "-3,5"
		Ambiente.ConDialoghi(Sub() ZenvozoForm.ValCella(cella, 1), Sub(f) f.Close())
		Assert.Equal("35", cella)
		cella = "12"
		Ambiente.ConDialoghi(Sub() ZenvozoForm.ValCella(cella, 0, 10, 0), Sub(f) f.Close())
		Assert.Equal(10.0, cella)
		cella = "7"
		Assert.Empty(Ambiente.ConDialoghi(Sub() ZenvozoForm.ValCella(cella, 0, 10, 0), Sub(f) f.Close()))
		Assert.Equal("7", cella)
	End Sub

	''' <summary>
	''' MesiGrd adds twelve month rows and a thirteenth headed ANNUALE. Column 1 is hidden, so the
	''' label for column 2 sits at grid Left 5 + row headers 40 + column 0's 50 = 95.
	''' </summary>
	<Fact>
	Sub MesiGrdEPosLblGrd()
		Dim frm As New Form
		Dim grd As New DataGridView With {.AllowUserToAddRows = False, .Left = 5, .RowHeadersWidth = 40}
		frm.Controls.Add(grd)
		For i = 0 To 2
			grd.Columns.Add("c" & i, "c" & i)
			grd.Columns(i).Width = 50
		Next
		grd.Columns(1).Visible = False
		ZenvozoForm.MesiGrd(grd, 1)
		Assert.Equal(13, grd.Rows.Count)
		Assert.Equal(ZenvozoUtil.Mese(1), grd.Rows(0).HeaderCell.Value)
		Assert.Equal("ANNUALE", grd.Rows(12).HeaderCell.Value)
		Dim lbl As New Label
		Call New ZenvozoForm().PosLblGrd(lbl, grd, 2)
		Assert.Equal(5 + 40 + 50, lbl.Left)
	End Sub

	''' <summary>
	''' Table2 hands back the same object on each read, and its two columns add up to 17 cm.
	''' </summary>
	<Fact>
	Sub Table2DelReport()
		Dim t = ZenvozoRtfRep.Table2
		Assert.Same(t, ZenvozoRtfRep.Table2)
		Assert.Equal(2, t.Columns.Count)
		Assert.Equal(17, t.Columns(0).Width.Centimeter + t.Columns(1).Width.Centimeter, 6)
	End Sub
End Class
