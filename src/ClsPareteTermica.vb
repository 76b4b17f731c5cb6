''' <summary>
''' A wall with its thermal values. (Declaration; the wall issue fills the calculation.)
''' </summary>
Public Class ClsPareteTermica
	Inherits ClsPareteBase

	Protected mRse As Double
	Protected mRsi As Double
	Protected mU As Double
	Protected mYie As Double
	Protected mChiInt As Double
	Protected mChiEst As Double
	Protected mBint As Byte
	Public Event GetArea()

	Public Property Rse As Double
		Get
			Return mRse
		End Get
		Set(value As Double)
			mRse = value
		End Set
	End Property

	Public Property Rsi As Double
		Get
			Return mRsi
		End Get
		Set(value As Double)
			mRsi = value
		End Set
	End Property

	Public Property U As Double
		Get
			Return mU
		End Get
		Set(value As Double)
			mU = value
		End Set
	End Property

	Public Property Yie As Double
		Get
			Return mYie
		End Get
		Set(value As Double)
			mYie = value
		End Set
	End Property

	Public Property ChiInt As Double
		Get
			Return mChiInt
		End Get
		Set(value As Double)
			mChiInt = value
		End Set
	End Property

	Public Property Bint As Byte
		Get
			Return mBint
		End Get
		Set(value As Byte)
			mBint = value
		End Set
	End Property

	Public ReadOnly Property Bvent As Integer
		Get
			Return 0
		End Get
	End Property

	Public ReadOnly Property MassaSupInt As Double
		Get
			Return 0
		End Get
	End Property

	Public ReadOnly Property Chi As Double
		Get
			Return 0
		End Get
	End Property

	Public Property SupEst As New ClsSuperficie

	Public Overrides Property Area As Double
		Get
			RaiseEvent GetArea()
			Return mArea
		End Get
		Set(value As Double)
			mArea = value
		End Set
	End Property

	Public Shadows Function Clone() As ClsPareteTermica
		Return Me
	End Function

	Public Sub CalcU()
	End Sub
End Class
