''' <summary>
''' Outer surface of a wall: its colour (white means not set) and its solar absorptance.
''' </summary>
Public Class ClsSuperficie
	Public Property Colore As Color = Color.White
	Public Property Alpha As Double = 0.6

	Public Function Clone() As ClsSuperficie
		Return New ClsSuperficie With {.Colore = Colore, .Alpha = Alpha}
	End Function

	''' <summary>
	''' The columns are optional: a missing one keeps the current value.
	''' </summary>
	Public Sub Apri(DR As IDataReader)
		Try
			Alpha = CDbl(DR("alpha"))
		Catch
		End Try
		Try
			Colore = Color.FromArgb(CInt(DR("colR")), CInt(DR("colG")), CInt(DR("colB")))
		Catch
		End Try
	End Sub
End Class
