''' <summary>
''' Colour scheme of the program's forms, applied by ZenvozoForm.ColControlli.
''' </summary>
Public Class ClsSistCol
	Public Property ColSfondo As Color = SystemColors.Control
	Public Property ColTesti As Color = SystemColors.ControlText
	Public Property ColDett As Color = SystemColors.ControlLight
	Public Property ColDettTesti As Color = SystemColors.ControlText
	Public Property ColSel As Color = SystemColors.Highlight
	Public Property ColSelTesti As Color = SystemColors.HighlightText
End Class
