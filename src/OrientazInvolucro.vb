''' <summary>
''' Orientation of an envelope element as it is drawn: values above 0 are walls, 0 a roof and the
''' negative values floors.
''' </summary>
Public Enum OrientazInvolucro
	Verticale = 0
	VerticaleInt = -1
	VerticaleFlip = -2
End Enum
