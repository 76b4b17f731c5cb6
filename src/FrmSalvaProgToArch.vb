''' <summary>
''' Asks whether to overwrite an element already in the archive. (Declaration; the wall issue fills it.)
''' </summary>
Public Class FrmSalvaProgToArch
	Inherits Form
	Public lblSalva As New Label
	Public DR As ZenvozoIO.Salva
End Class
