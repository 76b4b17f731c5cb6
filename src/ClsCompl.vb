''' <summary>
''' Complex number for the periodic heat transfer matrices of EN ISO 13786.
''' </summary>
Public Class ClsCompl
	Public Re As Double
	Public Im As Double

	Public Function Modulo() As Double
		Return ZenvozoUtil.Modulo(Re, Im)
	End Function
End Class
