' Shared numeric and text helpers: a comfort temperature, hour/date conversions, array extremes,
' keystroke filters for numeric input, string escaping, least-squares regression, linear and
' planar interpolation, saturation vapour pressure with humidity conversions, and complex
' arithmetic. Some helpers build on others: Regr builds the normal equations and passes them to
' the private Chol solver, and ProdMat assembles 2x2 complex matrix products from ProdCompl.
' InvPressSat inverts the standard branch of PressSat, and InvUmidAss inverts UmidAss, both
' through the shared ZenvozoCostanti.Patm. The only outside state read is ZenvozoCostanti.Nt and
' Patm.
Option Explicit On

Public NotInheritable Class ZenvozoUtil
	''' <summary>
	''' Linear in Te: Te = 0 gives 18.8, and Te = 10 gives 22.1.
	''' </summary>
	Public Shared Function Tcomfort(ByVal Te As Double) As Double
		'temperatura di confort U.N.I. 10339/95
		Return 18.8 + 0.33 * Te
	End Function

	Public Shared Function OraToData(ByVal ore As Integer) As Date
		' Mod binds tighter than +, so the hour is wrapped into 0 to Nt-1 and then shifted by one.
		' Hour 0 therefore maps to one hour after midnight of the base date.
		ore = ore Mod ZenvozoCostanti.Nt + 1
		OraToData = New DateTime(2015, 1, 1).AddHours(ore)
	End Function

	Public Shared Function DataToOra(ByVal dt As Date) As Integer
		' Only the day is used and the time of day is ignored. Day 1 gives 24, not 0.
		DataToOra = dt.DayOfYear * 24
	End Function

	Public Function DataToOra(ByVal dt As Date, ByVal DataIni As Date) As Integer
		' Whole days elapsed times 24, plus dt's own hour. Example: dt 2 days and 5 hours after a
		' DataIni at midnight gives 48 + 5 = 53.
		Return (dt - DataIni).Days * 24 + dt.Hour
	End Function

	''' <summary>
	''' A Nothing array returns 0. Otherwise it is a linear scan seeded with the first element.
	''' </summary>
	Public Shared Function ValoreMassimo(ByRef vett() As Double) As Double
		Dim i As Integer
		Dim vMax As Double
		If vett Is Nothing Then
			ValoreMassimo = 0
		Else
			vMax = vett(0)
			For i = 1 To vett.GetLength(0) - 1
				If vMax < vett(i) Then vMax = vett(i)
			Next
			ValoreMassimo = vMax
		End If
	End Function

	Public Shared Function ValoreMinimo(ByRef vett() As Double) As Double
		Dim i As Integer
		Dim vMin As Double
		If vett Is Nothing Then
			ValoreMinimo = 0
		Else
			vMin = vett(0)
			For i = 1 To vett.GetLength(0) - 1
				If vMin > vett(i) Then vMin = vett(i)
			Next
			ValoreMinimo = vMin
		End If
	End Function

	''' <summary>
	''' Year 2023 is not a leap year, so February always has 28 days. Values above 12 are clamped to
	''' December, and 0 returns 0.
	''' </summary>
	Public Shared Function GiorniMese(ByVal index As Integer) As Integer
		If index = 0 Then
			Return 0
		End If
		If index > 12 Then
			index = 12
		End If
		Return Date.DaysInMonth(2023, index)
	End Function

	Public Shared Function NomeCatPonti(ByVal sigla As String) As String
		' Matching is exact and case-sensitive, so "bw" is not found while "Bw" and "BW1" are.
		' Unknown codes give "".
		Select Case sigla
			Case "A" : Return "Nodo a croce"
			Case "B" : Return "Balcone"
			Case "Bw", "Bw1", "Bw2", "BW1", "BW2" : Return "Balcone con serramento"
			Case "C" : Return "Angolo"
			Case "Ca" : Return "Angolo convesso"
			Case "Cb" : Return "Angolo concavo"
			Case "IF" : Return "Solaio interpiano"
			Case "NF" : Return "Solaio sotto ambiente non riscaldato"
			Case "P" : Return "Pilastro"
			Case "PP" : Return "Piano pilotis"
			Case "R" : Return "Copertura"
			Case "SF" : Return "Solaio su ambiente non riscaldato"
			Case "S" : Return "Cambiamento di spessore o materiale"
			Case "W" : Return "Serramento"
			Case "Wa" : Return "Serramento davanzale"
			Case "Wb" : Return "Serramento spalla"
			Case "Wc" : Return "Serramento architrave"
			Case "Wd" : Return "Serramento cassonetto"
			Case "IW" : Return "Parete interna"
			Case "GF" : Return "Controterra"
			Case "SN" : Return "Elementi non omogenei"
			Case "RD" : Return "Sistemi radianti"
			Case "SB" : Return "Cassonetti"
			Case Else : Return ""
		End Select
	End Function

	Public Shared Function EntitXml(ByVal str As String) As String
		If str Is Nothing Then
			Return ""
		End If

		' Sostituisce <, > e & con i rispettivi caratteri escape per XML
		str = Replace(str, "&", "&amp;")
		str = Replace(str, "<", "&lt;")
		str = Replace(str, ">", "&gt;")

		Return str
	End Function

	Public Shared Function DoppioSlash(ByVal str As String) As String
		' Backslashes become forward slashes, and then each "//" pair is split into "/ / ".
		' Example: "a\\b" becomes "a//b" and then "a/ / b". The pairs are replaced left to right
		' without overlap, so "///" becomes "/ / /".
		str = Replace(str, "\", "/")
		str = Replace(str, "//", "/ / ")
		' The check runs after the Replace calls and turns a Nothing result into "".
		If str Is Nothing Then str = ""
		Return str
	End Function

	Public Shared Function VirgPunto(ByVal str As String) As String
		VirgPunto = If((str Is Nothing), "", Replace(str, ",", "."))
	End Function

	''' <summary>
	''' A letter or punctuation character becomes vbNullChar with a beep. '-' counts as punctuation,
	''' so it is rejected here as well.
	''' </summary>
	Public Shared Function InteriPos(ByVal car As Char) As Char
		If Char.IsLetter(car) Or Char.IsPunctuation(car) Then
			car = vbNullChar
			Console.Beep()
		End If
		InteriPos = car
	End Function

	Public Shared Function Interi(ByVal car As Char) As Char
		' Same as InteriPos, except that '-' is let through so negative integers can be typed.
		If (Char.IsLetter(car) Or Char.IsPunctuation(car)) AndAlso
						   CStr(car) <> "-" Then
			car = vbNullChar
			Console.Beep()
		End If
		Interi = car
	End Function

	Public Shared Function Reali(ByVal car As Char) As Char
		If Char.IsLetter(car) Then
			car = vbNullChar
			Console.Beep()
		End If
		' Any other punctuation becomes '.', so a typed ',' turns into a decimal point. Symbols
		' such as '+' are not punctuation and pass unchanged.
		If Char.IsPunctuation(car) AndAlso CStr(car) <> "-" Then
			car = "."c
		End If
		Reali = car
	End Function

	Public Shared Function Apo2(ByVal str As String) As String
		Apo2 = ""
		If Not String.IsNullOrEmpty(str) Then
			' Doubles single quotes: "l'aria" becomes "l''aria".
			Apo2 = Replace(str, "'", "''")
		End If
	End Function

	''' <summary>
	''' Solves the normal equations (XᵀX)·be = XᵀY. The arrays are 1-based and index 0 is ignored:
	''' the rows of X run 1..UBound(Y) and the columns 1..UBound(be), so be must be sized beforehand
	''' to the number of unknowns.
	''' </summary>
	Public Shared Sub Regr(ByRef Y() As Double, ByRef X(,) As Double, ByRef be() As Double)
		' Y: valore vettore degli elementi dipendenti (input)
		' X: valore della matrice degli elementi indipendenti (input)
		' be: valore vettore delle incognite (output)
		'metodo dei minimi quadrati
		Dim i, j As Integer, M, P As Integer
		' Errors are not raised: execution continues at the statement after the one that failed.
		On Error Resume Next
		M = UBound(Y, 1)
		P = UBound(be, 1)
		Dim ri(P) As Double
		Dim C(P, P) As Double
		For j = 1 To P
			ri(j) = 0
			For i = 1 To M
				ri(j) += X(i, j) * Y(i)
			Next
		Next
		For j = 1 To P
			' Only the lower triangle of XᵀX is computed, and it is mirrored into the upper
			' triangle because the matrix is symmetric.
			For i = 1 To j
				C(j, i) = 0
				For k = 1 To M
					C(j, i) += X(k, j) * X(k, i)
				Next
				C(i, j) = C(j, i)
			Next
		Next
		Chol(C, ri, be)
	End Sub

	Public Shared Function GiornoSett(ByVal Index As Integer) As String
		Dim giorni As String() = {"dom", "lun", "mar", "mer", "gio", "ven", "sab"}

		If Index < 0 OrElse Index >= giorni.Length Then
			Return ""
		End If

		Return giorni(Index)
	End Function


	Public Shared Function Mese(ByVal Index As Integer) As String
		If Index >= 1 AndAlso Index <= 12 Then
			Return StrConv(MonthName(Index, False), VbStrConv.ProperCase)
		Else
			Return "---"
		End If
	End Function

	''' <summary>
	''' Factors A = L·Lᵀ into aux, solves L·z = Y forward into X, then solves Lᵀ·x = z backward in
	''' place. Example: A = [[4,2],[2,3]], Y = [2,1] gives L11 = 2, L21 = 1, L22 = √2, then z = (1,
	''' 0) and x = (0.5, 0). A must be symmetric positive definite; otherwise Math.Sqrt returns NaN,
	''' which raises no error.
	''' </summary>
	Private Shared Sub Chol(ByRef A(,) As Double, ByRef Y() As Double, ByRef X As Double())
		'metodo di cholesky
		On Error Resume Next
		Dim i, j, k, n As Integer
		n = UBound(Y, 1)
		Dim aux(n, n) As Double
		Dim c As Double
		For i = 1 To n
			c = 0
			For k = 1 To i - 1
				c += System.Math.Pow(aux(i, k), 2)
			Next
			aux(i, i) = System.Math.Sqrt(A(i, i) - c)
			For j = i + 1 To n
				c = 0
				For k = 1 To i - 1
					c += aux(i, k) * aux(j, k)
				Next
				aux(j, i) = (A(j, i) - c) / aux(i, i)
			Next
		Next
		For i = 1 To n
			c = 0
			For j = 1 To i - 1
				c += aux(i, j) * X(j)
			Next
			X(i) = (Y(i) - c) / aux(i, i)
		Next
		For i = n To 1 Step -1
			c = 0
			For j = i + 1 To n
				c += aux(j, i) * X(j)
			Next
			X(i) = (X(i) - c) / aux(i, i)
		Next
	End Sub
	''' <summary>
	''' Interpola linearmente un valore intermedio tra due punti (x1, y1) e (x2, y2).
	''' </summary>
	''' <param name="x">Il valore intermedio per cui si calcola y.</param>
	''' <param name="x1">Primo punto x.</param>
	''' <param name="x2">Secondo punto x.</param>
	''' <param name="y1">Primo punto y.</param>
	''' <param name="y2">Secondo punto y.</param>
	''' <returns>Il valore y interpolato.</returns>
	Public Shared Function Interp(ByVal x As Double, ByVal x1 As Double, ByVal x2 As Double, ByVal y1 As Double, ByVal y2 As Double) As Double
		' Evita la divisione per zero se x1 è uguale a x2
		If x1 = x2 Then
			Return y1 ' Restituisci y1 se i valori di x sono lo stesso
		End If

		' Points outside x1..x2 are extrapolated. Example: x = 5 on (0,0)-(10,20) gives 10.
		Return y1 + (x - x1) * (y2 - y1) / (x2 - x1)
	End Function

	Public Shared Function Interp2(ByVal x As Double, ByVal y As Double,
							  ByVal x1 As Double, ByVal x2 As Double,
							  ByVal y1 As Double, ByVal y2 As Double,
							  ByVal z11 As Double,
							  ByVal z21 As Double,
							  ByVal z12 As Double) As Double
		'se casi anomali ritorna il valore della "i-esima" casella
		Dim vRet As Double = z11

		' z11 plus independent slopes along x and y, with no cross term, so the result is a plane
		' through z11, z21 and z12. Example: the midpoint of a unit square with z11 = 0, z21 = 2,
		' z12 = 4 gives 0 + 1 + 2 = 3. A degenerate axis drops its term.
		If x1 <> x2 Then
			'la colonna è valida
			vRet += (x - x1) * (z21 - z11) / (x2 - x1)
		End If
		If y1 <> y2 Then
			'la riga è valida
			vRet += (y - y1) * (z12 - z11) / (y2 - y1)
		End If

		Return vRet
	End Function

	Public Shared Function PressSat(ByVal theta As Double, Optional ByVal bIcaro As Byte = 0) As Double
		'pressione parziale del vapore acqueo saturo (Pa) - formule di Magnus
		Dim e0, a, b As Double

		' In the standard formula, theta = 0 uses the first coefficient pair and gives exactly e0
		' = 610.5. Only temperatures below zero switch coefficients. The bIcaro variant uses a
		' single set for all temperatures.
		If bIcaro = 0 Then
			'formule standard
			e0 = 610.5
			If theta > 0 Then
				a = 17.269
				b = 237.3
			Else
				a = 21.875
				b = 265.5
			End If
		Else
			'formule per IcaroPlus
			e0 = 611.2
			a = 17.62
			b = 243.12
		End If
		PressSat = e0 * System.Math.Exp(a * theta / (b + theta))
	End Function

	Public Shared Function UmidAss(ByVal press As Double) As Double
		' InvUmidAss is the algebraic inverse: solving x = 622·p/(Patm − p) for p gives
		' Patm·x/(622 + x).
		UmidAss = 622 * press / (ZenvozoCostanti.Patm - press)
	End Function

	Public Shared Function InvUmidAss(ByVal x As Double) As Double
		InvUmidAss = ZenvozoCostanti.Patm * x / (622 + x)
	End Function

	Public Shared Function InvPressSat(ByVal press As Double) As Double
		'Temperatura (°C) in funzione della pressione parziale dell'aria satura

		Dim P0, a, b, d As Double
		P0 = 610.5
		' Below P0 the temperature is below zero, so the branch chosen matches the one PressSat
		' used. At press = P0, d = 0 and the result is 0 °C.
		If press < P0 Then
			a = 21.875
			b = 265.5
		Else
			a = 17.269
			b = 237.3
		End If
		' The logarithm of 0 is undefined, so zero pressure returns −265.5.
		If press = 0 Then
			b = 265.5
			InvPressSat = -b
		Else
			d = System.Math.Log(press / P0)
			' Inverts p = P0·exp(a·t/(b + t)): with d = ln(p/P0), t = b·d/(a − d).
			InvPressSat = b * d / (a - d)
		End If
	End Function

	Public Shared Function Modulo(ByVal x As Double, ByVal y As Double) As Double
		' Euclidean length: (3, 4) gives 5.
		Modulo = System.Math.Sqrt(x * x + y * y)
	End Function

	Public Shared Function Media(ByVal lst As List(Of Double)) As Double
		' Gestione casi limite
		If lst Is Nothing OrElse lst.Count = 0 Then
			Return 0
		End If

		' Calcolo della media
		Return lst.Average()
	End Function

	Public Shared Function SommaCompl(ByVal x As ClsCompl, ByVal y As ClsCompl) As ClsCompl
		SommaCompl = New ClsCompl
		' semplice somma algebrica
		SommaCompl.Re = x.Re + y.Re
		SommaCompl.Im = x.Im + y.Im
	End Function

	Public Shared Function ProdCompl(ByVal x As ClsCompl, ByVal y As ClsCompl) As ClsCompl
		ProdCompl = New ClsCompl
		' prodotto dei numeri complessi
		ProdCompl.Re = x.Re * y.Re - x.Im * y.Im
		' (a+bi)(c+di) = (ac − bd) + (ad + bc)i.
		ProdCompl.Im = x.Re * y.Im + x.Im * y.Re
	End Function

	Public Shared Function DivCompl(ByVal x As ClsCompl, ByVal y As ClsCompl) As ClsCompl
		DivCompl = New ClsCompl
		' rapporto tra numeri complessi
		DivCompl.Re = (x.Re * y.Re + x.Im * y.Im) / (y.Modulo() ^ 2)
		DivCompl.Im = (-x.Re * y.Im + x.Im * y.Re) / (y.Modulo() ^ 2)
	End Function

	Public Shared Function ProdMat(ByVal A As ClsMatrCompl, ByVal B As ClsMatrCompl) As ClsMatrCompl
		' prodotto tra matrici complesse
		ProdMat = New ClsMatrCompl
		With ProdMat
			' Row-by-column product of 2x2 complex matrices. Each entry calls ProdCompl separately
			' for its real and imaginary parts, so every complex product is computed twice.
			.Z11.Re = ProdCompl(A.Z11, B.Z11).Re + ProdCompl(A.Z12, B.Z21).Re
			.Z11.Im = ProdCompl(A.Z11, B.Z11).Im + ProdCompl(A.Z12, B.Z21).Im
			.Z12.Re = ProdCompl(A.Z11, B.Z12).Re + ProdCompl(A.Z12, B.Z22).Re
			.Z12.Im = ProdCompl(A.Z11, B.Z12).Im + ProdCompl(A.Z12, B.Z22).Im
			.Z21.Re = ProdCompl(A.Z21, B.Z11).Re + ProdCompl(A.Z22, B.Z21).Re
			.Z21.Im = ProdCompl(A.Z21, B.Z11).Im + ProdCompl(A.Z22, B.Z21).Im
			.Z22.Re = ProdCompl(A.Z21, B.Z12).Re + ProdCompl(A.Z22, B.Z22).Re
			.Z22.Im = ProdCompl(A.Z21, B.Z12).Im + ProdCompl(A.Z22, B.Z22).Im
		End With
	End Function
End Class
