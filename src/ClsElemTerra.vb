''' <summary>
''' Element in contact with the ground, as its values enter a Leto wall.
''' </summary>
Public Class ClsElemTerra
	Public Property Descr As String
	Public Property Spess As Double
	Public Property Area As Double
	Public Property U As Double
	Public Property ChiInt As Double
End Class
