''' <summary>
''' Drawing helpers shared by the forms: layer colours and the header tick box of a grid.
''' </summary>
Public NotInheritable Class ZenvozoGraf
	''' <summary>
	''' One colour per material category of catMat; any other category is grey.
	''' </summary>
	Private Shared ReadOnly coloriCat As New Dictionary(Of String, Color) From {
		{"INT", Color.BlanchedAlmond},
		{"MUR", Color.IndianRed},
		{"CLS", Color.DarkGray},
		{"ISO", Color.Gold},
		{"INA", Color.AliceBlue},
		{"LEG", Color.Peru},
		{"SOL", Color.RosyBrown},
		{"RES", Color.MediumPurple},
		{"TRN", Color.SaddleBrown},
		{"MET", Color.SteelBlue},
		{"VET", Color.LightCyan},
		{"IMP", Color.DimGray}
	}

	Public Shared Function Colore(cat As String) As Color
		Dim col As Color
		If cat IsNot Nothing AndAlso coloriCat.TryGetValue(cat, col) Then Return col
		Return Color.LightGray
	End Function

	''' <summary>
	''' Places chk over the header cell of the n-th check-box column of grd (0 the first), centred
	''' in it; chk is hidden while that column is not displayed.
	''' </summary>
	Public Shared Sub DisegnaChkSelInGrd(chk As CheckBox, grd As DataGridView, n As Integer)
		Dim col As DataGridViewColumn = grd.Columns.OfType(Of DataGridViewCheckBoxColumn).ElementAtOrDefault(n)
		If col Is Nothing OrElse Not col.Visible OrElse Not col.Displayed Then
			chk.Visible = False
			Return
		End If
		Dim r As Rectangle = grd.GetCellDisplayRectangle(col.Index, -1, False)
		chk.Location = New Point(grd.Left + r.Left + (r.Width - chk.Width) \ 2, grd.Top + r.Top + (r.Height - chk.Height) \ 2)
		chk.Visible = True
		chk.BringToFront()
	End Sub
End Class
