''' <summary>
''' A layered wall with its thermal values: surface resistances, U, and the periodic values of
''' EN ISO 13786 (periodic transmittance Yie, areal heat capacities ChiInt and ChiEst). Layer 0 of
''' materiali is the outer side.
''' </summary>
Public Class ClsPareteTermica
	Inherits ClsPareteBase

	''' <summary>
	''' Period of EN ISO 13786, one day in seconds.
	''' </summary>
	Private Const PERIODO As Double = 86400

	Protected mRse As Double
	Protected mRsi As Double
	Protected mU As Double
	Protected mYie As Double
	Protected mChiInt As Double
	Protected mChiEst As Double
	Protected mBint As Byte
	''' <summary>
	''' Raised by the Area getter, so that the owner (e.g. a window's panel) can set the area first.
	''' </summary>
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

	''' <summary>
	''' 1 for an element towards an unheated or inner space: the outer surface then takes Rsi.
	''' </summary>
	Public Property Bint As Byte
		Get
			Return mBint
		End Get
		Set(value As Byte)
			mBint = value
		End Set
	End Property

	''' <summary>
	''' 1-based number of the innermost strongly ventilated air layer (INA, Vent = 2), 0 if none.
	''' The layers outside it do not count, and the cavity takes Rsi in place of Rse.
	''' </summary>
	Public ReadOnly Property Bvent As Integer
		Get
			Bvent = 0
			For i = 0 To materiali.Count - 1
				If materiali(i).cat = "INA" AndAlso materiali(i).Vent = 2 Then Bvent = i + 1
			Next
		End Get
	End Property

	''' <summary>
	''' Surface mass without the plasters (cat INT).
	''' </summary>
	Public ReadOnly Property MassaSupInt As Double
		Get
			Return materiali.Where(Function(m) m.cat <> "INT").Sum(Function(m) m.MassaSup)
		End Get
	End Property

	''' <summary>
	''' Total heat capacity Σ ρ·c·d in kJ/m²K.
	''' </summary>
	Public ReadOnly Property Chi As Double
		Get
			Return materiali.Sum(Function(m) m.Rho * m.C * m.Spess) / 1000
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

	''' <summary>
	''' The copy keeps the stored totals and thermal values, as ClsPareteBase.Clone does.
	''' </summary>
	Public Shadows Function Clone() As ClsPareteTermica
		Dim pt As New ClsPareteTermica With {.Descr = Descr, .mOrient = mOrient}
		For Each m In materiali
			pt.materiali.Add(m.Clone)
		Next
		pt.mSpess = mSpess
		pt.mMassaSup = mMassaSup
		pt.mArea = mArea
		pt.mRse = mRse
		pt.mRsi = mRsi
		pt.mU = mU
		pt.mYie = mYie
		pt.mChiInt = mChiInt
		pt.mChiEst = mChiEst
		pt.mBint = mBint
		pt.SupEst = SupEst.Clone
		Return pt
	End Function

	''' <summary>
	''' Surface resistances by orientation (walls 0.13, roofs 0.10 with upward flow, floors 0.17;
	''' Rse 0.04 or Rsi when Bint = 1), U and the periodic values of EN ISO 13786.
	''' </summary>
	Public Sub CalcU()
		Select Case mOrient
			Case Is > 0
				mRsi = 0.13
			Case 0
				mRsi = 0.1
			Case Else
				mRsi = 0.17
		End Select
		mRse = If(mBint = 1, mRsi, 0.04)

		' A strongly ventilated cavity ends the wall: the layers outside it are left out and the
		' cavity counts as a second inner surface.
		Dim iIni As Integer = Bvent
		Dim rEst As Double = If(iIni > 0, mRsi, mRse)
		Dim rTot As Double = rEst + mRsi
		Dim Z As ClsMatrCompl = MatrRes(rEst)
		For i = iIni To materiali.Count - 1
			Dim m = materiali(i)
			If m.cat = "INA" OrElse m.Rho * m.C <= 0 Then
				Dim r As Double = If(m.cat = "INA" AndAlso m.Vent = 1, m.resDebVent, m.Res)
				rTot += r
				Z = ProdMat(Z, MatrRes(r))
			Else
				rTot += m.Res
				Z = ProdMat(Z, MatrStrato(m))
			End If
		Next
		Z = ProdMat(Z, MatrRes(mRsi))
		mU = 1 / rTot

		Dim modZ12 As Double = Z.Z12.Modulo
		mYie = 1 / modZ12
		mChiInt = PERIODO / (2 * Math.PI) * Modulo(Z.Z11.Re - 1, Z.Z11.Im) / modZ12 / 1000
		mChiEst = PERIODO / (2 * Math.PI) * Modulo(Z.Z22.Re - 1, Z.Z22.Im) / modZ12 / 1000
	End Sub

	''' <summary>
	''' Matrix of an air layer or surface of resistance R: [[1, -R], [0, 1]].
	''' </summary>
	Private Shared Function MatrRes(R As Double) As ClsMatrCompl
		Dim Z As New ClsMatrCompl
		Z.Z11.Re = 1
		Z.Z12.Re = -R
		Z.Z22.Re = 1
		Return Z
	End Function

	''' <summary>
	''' Heat transfer matrix of a homogeneous layer, EN ISO 13786 with penetration depth δ.
	''' </summary>
	Private Shared Function MatrStrato(m As ClsMateriale) As ClsMatrCompl
		Dim delta As Double = Math.Sqrt(m.Lambda * PERIODO / (Math.PI * m.Rho * m.C))
		Dim xi As Double = m.Spess / delta
		Dim ch = Math.Cosh(xi), sh = Math.Sinh(xi), co = Math.Cos(xi), si = Math.Sin(xi)
		Dim Z As New ClsMatrCompl
		Z.Z11.Re = ch * co
		Z.Z11.Im = sh * si
		Z.Z22.Re = Z.Z11.Re
		Z.Z22.Im = Z.Z11.Im
		Z.Z12.Re = -delta / (2 * m.Lambda) * (sh * co + ch * si)
		Z.Z12.Im = -delta / (2 * m.Lambda) * (ch * si - sh * co)
		Z.Z21.Re = -m.Lambda / delta * (sh * co - ch * si)
		Z.Z21.Im = -m.Lambda / delta * (sh * co + ch * si)
		Return Z
	End Function

	''' <summary>
	''' U is optional in the row: a table without it keeps the current value.
	''' </summary>
	Public Overrides Sub Apri(DR As IDataReader)
		MyBase.Apri(DR)
		Try
			mU = CDbl(DR("U"))
		Catch
		End Try
	End Sub

	''' <summary>
	''' Writes the wall as ClsPareteBase does, then U; a table without U gets the column.
	''' </summary>
	Public Overrides Sub Salva(cnn As OleDb.OleDbConnection, tabella As String, tabellaMat As String, ID As Integer, IDpar As Integer)
		MyBase.Salva(cnn, tabella, tabellaMat, ID, IDpar)
		ZenvozoIO.UpdateCampo(cnn, tabella, "U", "DOUBLE", 0, mU, ID, "IDpar", IDpar)
	End Sub

	Public Overrides Sub Salva(cnn As SQLite.SQLiteConnection, tabella As String, tabellaMat As String, ID As Integer, IDpar As Integer)
		MyBase.Salva(cnn, tabella, tabellaMat, ID, IDpar)
		ZenvozoIO.UpdateCampo(cnn, tabella, "U", "DOUBLE", 0, mU, ID, "IDpar", IDpar)
	End Sub
End Class
