''' <summary>
''' Holds fixed coefficient tables and lookup rules, and returns them from shared functions keyed by
''' the letter code ZC, an orientation or element code, and period or intervention codes.
''' PeriodoUrif and PeriodoUlim turn use, date and region codes into the 0/1 column index that Urif
''' and Ulim read. RigaSV picks the row that the three-argument H1Tlim reads from mH1T. Those rows
''' carry the same figures as the fixed values in the five-argument H1Tlim. SetComparisonResult and
''' SetDinaVal hand out entries of one shared list of symbol, colour and font tuples.
''' </summary>
Public NotInheritable Class ZenvozoRif
    '
    Public Shared ReadOnly GglShRif As Double = 0.35
    '
    Private Shared ReadOnly mUrifPar(,) As Double = {{0.45, 0.43}, {0.45, 0.43}, {0.38, 0.34}, {0.34, 0.29}, {0.3, 0.26}, {0.28, 0.24}}
    ''' <summary>
    ''' Each table has one row per ZC letter A to F, counted as an offset from "A". It has two
    ''' columns, picked by the period index. Urif, Ulim and Udetr reach the tables only through the
    ''' jagged arrays below.
    ''' </summary>
    Private Shared ReadOnly mUrifCop(,) As Double = {{0.38, 0.35}, {0.38, 0.35}, {0.36, 0.33}, {0.3, 0.26}, {0.25, 0.22}, {0.23, 0.2}}
    Private Shared ReadOnly mUrifPav(,) As Double = {{0.46, 0.44}, {0.46, 0.44}, {0.4, 0.38}, {0.32, 0.29}, {0.3, 0.26}, {0.28, 0.24}}
    Private Shared ReadOnly mUrifSer(,) As Double = {{3.2, 3.0}, {3.2, 3.0}, {2.4, 2.2}, {2.0, 1.8}, {1.8, 1.4}, {1.5, 1.1}}
    ''' <summary>
    ''' The array order, not the declaration order, fixes the orient index: 0 reads the Cop table, 1
    ''' Par, 2 Pav and 3 Ser. mUlim and mUdetr use the same order.
    ''' </summary>
    Private Shared ReadOnly mUrif As Double()(,) = {mUrifCop, mUrifPar, mUrifPav, mUrifSer}
    '
    Private Shared ReadOnly mUlimPar(,) As Double = {{0.45, 0.4}, {0.45, 0.4}, {0.4, 0.36}, {0.36, 0.32}, {0.3, 0.28}, {0.28, 0.26}}
    Private Shared ReadOnly mUlimCop(,) As Double = {{0.34, 0.32}, {0.34, 0.32}, {0.34, 0.32}, {0.28, 0.26}, {0.26, 0.24}, {0.24, 0.22}}
    Private Shared ReadOnly mUlimPav(,) As Double = {{0.48, 0.42}, {0.48, 0.42}, {0.42, 0.38}, {0.36, 0.32}, {0.31, 0.29}, {0.3, 0.28}}
    Private Shared ReadOnly mUlimSer(,) As Double = {{3.2, 3.0}, {3.2, 3.0}, {2.4, 2.0}, {2.1, 1.8}, {1.9, 1.4}, {1.7, 1.0}}
    Private Shared ReadOnly mUlim As Double()(,) = {mUlimCop, mUlimPar, mUlimPav, mUlimSer}
    '
    Private Shared ReadOnly mUdetrPar(,) As Double = {{0.54, 0.38}, {0.41, 0.38}, {0.34, 0.3}, {0.29, 0.26}, {0.27, 0.23}, {0.26, 0.22}}
    Private Shared ReadOnly mUdetrCop(,) As Double = {{0.32, 0.27}, {0.32, 0.27}, {0.32, 0.27}, {0.26, 0.22}, {0.24, 0.2}, {0.23, 0.19}}
    Private Shared ReadOnly mUdetrPav(,) As Double = {{0.6, 0.4}, {0.46, 0.4}, {0.4, 0.3}, {0.34, 0.28}, {0.3, 0.25}, {0.28, 0.23}}
    Private Shared ReadOnly mUdetrSer(,) As Double = {{3.7, 2.6}, {2.4, 2.6}, {2.1, 1.75}, {2.0, 1.67}, {1.8, 1.3}, {1.6, 1.0}}
    Private Shared ReadOnly mUdetr As Double()(,) = {mUdetrCop, mUdetrPar, mUdetrPav, mUdetrSer}
    '
    Public Shared ReadOnly mH1T(,) As Double = {{0.58, 0.58, 0.55, 0.53, 0.5, 0.48},
                                                {0.63, 0.63, 0.6, 0.58, 0.55, 0.53},
                                                {0.8, 0.8, 0.8, 0.8, 0.75, 0.7},
                                                {0.73, 0.73, 0.7, 0.68, 0.65, 0.62}}
    '
    Private Shared ReadOnly supVlim() As Double = {0.09, 0.14, 0.19, 0.24, 0.28, 0.33, 0.38, 0.43, 0.47, 0.52, 0.57, 0.62, 0.67, 0.71, 0.76, 0.81, 0.86, 0.9, 0.95, 1.0}
    ''' <summary>
    ''' Parallel to supVlim: entry i applies when supV is below supVlim(i) and not below any earlier
    ''' bound. All five tables match supVlim's 20 entries.
    ''' </summary>
    Private Shared ReadOnly H1TlimAB() As Double = {0.72, 0.82, 0.92, 1.01, 1.1, 1.18, 1.26, 1.34, 1.41, 1.47, 1.53, 1.59, 1.64, 1.68, 1.72, 1.76, 1.79, 1.82, 1.84, 1.86}
    Private Shared ReadOnly H1TlimC() As Double = {0.6, 0.64, 0.71, 0.78, 0.85, 0.91, 0.97, 1.03, 1.08, 1.14, 1.18, 1.23, 1.27, 1.31, 1.35, 1.38, 1.42, 1.44, 1.47, 1.49}
    Private Shared ReadOnly H1TlimD() As Double = {0.58, 0.58, 0.59, 0.65, 0.7, 0.75, 0.81, 0.86, 0.9, 0.95, 0.99, 1.03, 1.07, 1.11, 1.14, 1.18, 1.21, 1.24, 1.26, 1.29}
    Private Shared ReadOnly H1TlimE() As Double = {0.55, 0.55, 0.55, 0.55, 0.58, 0.62, 0.66, 0.7, 0.74, 0.78, 0.82, 0.85, 0.89, 0.92, 0.95, 0.99, 1.02, 1.04, 1.07, 1.1}
    Private Shared ReadOnly H1TlimF() As Double = {0.53, 0.53, 0.53, 0.53, 0.53, 0.53, 0.56, 0.6, 0.63, 0.66, 0.69, 0.72, 0.75, 0.79, 0.82, 0.85, 0.87, 0.9, 0.93, 0.96}
    '
    Private Shared ReadOnly legendResult As New List(Of Tuple(Of Char, Color, Font)) From {
            New Tuple(Of Char, Color, Font)("û"c, Color.Red, New Font("Wingdings", 14, FontStyle.Bold)),
            New Tuple(Of Char, Color, Font)("ü"c, Color.Green, New Font("Wingdings", 14, FontStyle.Bold)),
            New Tuple(Of Char, Color, Font)("¡"c, Color.Purple, New Font("Wingdings", 14, FontStyle.Bold)),
        New Tuple(Of Char, Color, Font)("K"c, Color.Orange, New Font("Wingdings", 14, FontStyle.Bold)),
            New Tuple(Of Char, Color, Font)("⚠"c, Color.Orange, New Font("Segoe UI Symbol", 14, FontStyle.Bold))
        }
    '
    Public Shared Function Urif(ByVal orient As Int32, ByVal ZC As String, ByVal bColAnno As Byte) As Double
        '
        Dim col As Byte = bColAnno
        ' Period code 2 reuses column 1, so codes 0, 1 and 2 map onto the two table columns. Asc
        ' reads only the first character of ZC. A letter before "A" returns 0 instead of indexing.
        ' Example: orient 1, ZC "C" and code 2 read mUrifPar row 2, column 1, giving 0.34.
        If (col = 2) Then col = 1
        '
        If Asc(ZC) - Asc("A"c) >= 0 Then Return mUrif(orient)(Asc(ZC) - Asc("A"c), col)
        '
        Return 0
        '
    End Function
    '
    Public Shared Function Ulim(ByVal orient As Int32, ByVal ZC As String, ByVal bColAnno As Byte) As Double
        '
        Dim col As Byte = bColAnno
        ' Same lookup as Urif, over mUlim. Example: orient 0, ZC "D" and code 0 give mUlimCop(3,
        ' 0) = 0.28.
        If (col = 2) Then col = 1
        '
        If Asc(ZC) - Asc("A"c) >= 0 Then Return mUlim(orient)(Asc(ZC) - Asc("A"c), col)
        '
        Return 0
        '
    End Function
    '
    Public Shared Function Udetr(ByVal orient As Int32, ByVal ZC As String, ByVal bColAnno As Byte) As Double
        '
        Dim col As Byte = bColAnno
        ' Same lookup again, over mUdetr. Example: orient 3, ZC "A" and code 1 give mUdetrSer(0,
        ' 1) = 2.6.
        If (col = 2) Then col = 1
        '
        If Asc(ZC) - Asc("A"c) >= 0 Then Return mUdetr(orient)(Asc(ZC) - Asc("A"c), col)
        '
        Return 0
        '
    End Function
    '
    Public Shared Function H1Tlim(ByVal iRigaSV As Int32, ByVal ZC As String) As Double
        '
        Return mH1T(iRigaSV, Asc(ZC) - Asc("A"c))
        '
    End Function
    '
    Public Shared Function RigaSV(ByVal bTipoInterv As Byte, ByVal sv As Double) As Int32
        '
        If (bTipoInterv = 1 Or bTipoInterv = 3) Then
            ' bTipoInterv 1 or 3 picks row 3 whatever sv is. Otherwise the thresholds are tested
            ' from the top down, so sv = 0.7 gives row 0, sv = 0.5 gives row 1 and sv = 0.2 gives
            ' row 2.
            Return 3            ' tavolato in copertura O intervento a raso

        ElseIf (sv >= 0.7) Then
            Return 0            ' ancoraggio a <= 0.4 m dall'estradosso

        ElseIf (sv >= 0.4) Then
            Return 1            ' ancoraggio a  0.4-  0.7 m dall'estradosso

        Else
            Return 2            ' ancoraggio a >= 0.7 m dall'estradosso
        End If
    End Function
    '
    Public Shared Function TipoParete(ByVal orient As Int32) As Int32
        '
        Select Case (orient)
            ' orient -2 and -1 map to 2 and 0 maps to 0. Every other value, positive or below -2,
            ' maps to 1.
            Case -2, -1
                Return 2

            Case 0
                Return 0

            Case Else
                Return 1
        End Select
    End Function
    '
    Public Shared Function PeriodoUrif(ByVal destUso As Byte, ByVal data As Byte, ByVal regione As String) As Byte
        '
        ' destUso => 0=civile, 1=kindergarten, 2=ospedali, 3=sito archeu
        ' data => 0=pre 1974, 1=1974-2006, 2=post 2006
        '
        If (regione.Equals("LOMBARDIA")) Then
            Return 1    ' Lombardia
        Else
            ' And binds tighter than Or, and True converts to 1. Use 0 with data 1 or 2 gives 1,
            ' while use 1 needs data 2. Uses 2 and 3 always give 0.
            Return Convert.ToByte(destUso = 1 And data > 1 Or destUso = 0 And data > 0)
        End If
        '
    End Function
    '
    Public Shared Function PeriodoUlim(ByVal destUso As Byte, ByVal data As Byte, ByVal regione As String, Optional ByVal bSerr As Boolean = False) As Byte
        '
        ' destUso => 0=civile, 1=kindergarten, 2=ospedali, 3=sito archeu
        ' data => 0=pre 1974, 1=1974-2006, 2=post 2006
        '
        If (regione.Equals("LOMBARDIA") And Not bSerr) Then
            Return 1
        Else
            ' When bSerr is True, Convert.ToByte gives 1, lowering the threshold from data > 1 to
            ' data > 0. "LOMBARDIA" returns 1 outright only when bSerr is False. Example: use 0
            ' with data 1 gives 0 normally and 1 with bSerr. Uses 2 and 3 give 0.
            Return Convert.ToByte(destUso = 1 And data > 1 - Convert.ToByte(bSerr) Or destUso = 0 And data > 1 - Convert.ToByte(bSerr))
        End If
        '
    End Function
    '
    Public Shared Function PeriodoUdetr(ByVal data As Byte) As Byte
        '
        Return Convert.ToByte(data > 0)        ' data => 0=pre 1974, 1=post 1974
        '
    End Function
    '
    Public Shared Function PsiRif(ByVal ZC As String, ByVal ct As String, ByRef bInt As Byte) As Double
        '
        Dim res As Double = 0
        '
        Select Case (ct)

            ' ct and ZC are compared here as whole strings, unlike the Asc lookups. Any unlisted
            ' ct or ZC leaves res at 0.
            Case "B" ' facciata verso corte interna 

                ' bInt is only read, though it is passed ByRef. The value 1 selects the higher set
                ' and any other value the lower set.
                If (bInt = 1) Then
                    Select Case (ZC)
                        Case "A", "B" : res = 0.57
                        Case "C" : res = 0.46
                        Case "D" : res = 0.44
                        Case "E" : res = 0.4
                        Case "F" : res = 0.39
                    End Select
                Else
                    Select Case (ZC)
                        Case "A", "B" : res = 0.39
                        Case "C" : res = 0.32
                        Case "D" : res = 0.32
                        Case "E" : res = 0.29
                        Case "F" : res = 0.29
                    End Select
                End If

            Case "Wa", "W"      ' facciata verso esterno

                Select Case (ZC)
                    Case "A", "B" : res = 0.1
                    Case "C" : res = 0.09
                    Case "D" : res = 0.1
                    Case "E" : res = 0.1
                    Case "F" : res = 0.11
                End Select

            Case "Wb" ' tegolini tra padiglioni

                Select Case (ZC)
                    Case "A", "B" : res = 0.07
                    Case "C" : res = 0.07
                    Case "D" : res = 0.08
                    Case "E" : res = 0.08
                    Case "F" : res = 0.08
                End Select

            Case "Wc" ' lucernaio

                Select Case (ZC)
                    Case "A", "B" : res = 0.12
                    Case "C" : res = 0.12
                    Case "D" : res = 0.12
                    Case "E" : res = 0.12
                    Case "F" : res = 0.12
                End Select

            Case "Wd" ' confinante con aree esterne oppure altri corpi coperti non facenti parte dello stesso ospedale

                Select Case (ZC)
                    Case "A", "B" : res = 0.28
                    Case "C" : res = 0.25
                    Case "D" : res = 0.21
                    Case "E" : res = 0.22
                    Case "F" : res = 0.22
                End Select

            Case Else

                res = 0

        End Select
        '
        Return res
        '
    End Function
    '
    Public Shared Function H1Tlim(ByVal bInterv As Byte, ByVal bAnno As Byte, ByVal ZC As String, ByVal sv As Double, ByVal supV As Double) As Double
        '
        Dim res As Double = 0
        '
        If (bInterv = 2) Then
            ' Only intervention code 2 with period code 2 scales with supV. Other period codes
            ' under intervention 2 take a fixed value per letter.
            If (bAnno = 2) Then
                For i As Int32 = 0 To supVlim.Count - 1
                    ' supVlim is ascending, so the first bound above supV fixes the index.
                    ' Example: supV 0.2 passes 0.09, 0.14 and 0.19 and stops at 0.24, index 3,
                    ' where ZC "C" gives 0.78. A supV of 1.0 or more matches nothing, and res
                    ' stays 0.
                    If (supV < supVlim(i)) Then
                        Select Case (ZC)
                            Case "A", "B" : res = H1TlimAB(i)
                            Case "C" : res = H1TlimC(i)
                            Case "D" : res = H1TlimD(i)
                            Case "E" : res = H1TlimE(i)
                            Case "F" : res = H1TlimF(i)
                        End Select
                        Exit For
                    End If
                Next
            Else
                Select Case (ZC)
                    Case "A", "B" : res = 0.73
                    Case "C" : res = 0.7
                    Case "D" : res = 0.68
                    Case "E" : res = 0.65
                    Case "F" : res = 0.62
                End Select
            End If
        Else
            ' Any other bInterv picks by sv. From 0 to 0.4 inclusive it takes the first value,
            ' above that up to 0.7 inclusive the second, and above 0.7 or below 0 the third.
            ' Example: ZC "D" with sv 0.4 gives 0.8, and with sv 0.7 gives 0.58.
            Select Case (ZC)
                Case "A", "B" : If (sv >= 0 AndAlso sv <= 0.4) Then res = 0.8 Else If (sv >= 0.4 AndAlso sv <= 0.7) Then res = 0.63 Else res = 0.58
                Case "C" : If (sv >= 0 AndAlso sv <= 0.4) Then res = 0.8 Else If (sv >= 0.4 AndAlso sv <= 0.7) Then res = 0.6 Else res = 0.55
                Case "D" : If (sv >= 0 AndAlso sv <= 0.4) Then res = 0.8 Else If (sv >= 0.4 AndAlso sv <= 0.7) Then res = 0.58 Else res = 0.53
                Case "E" : If (sv >= 0 AndAlso sv <= 0.4) Then res = 0.75 Else If (sv >= 0.4 AndAlso sv <= 0.7) Then res = 0.55 Else res = 0.5
                Case "F" : If (sv >= 0 AndAlso sv <= 0.4) Then res = 0.7 Else If (sv >= 0.4 AndAlso sv <= 0.7) Then res = 0.53 Else res = 0.48
            End Select
        End If
        '
        Return res
        '
    End Function
    '
    Public Shared Function AsolLim(ByVal destUso As Byte) As Double
        '
        If (destUso = 1) Then Return 0.03 Else Return 0.04
        '
        ' destUso => 0=civile, 1=kindergarten, 2=ospedali, 3=sito archeu
        '
    End Function
    '
    Public Shared Function Kfv(ByVal bAnno As Byte, ByVal bNuovo As Byte) As Double
        '
        Select Case (bAnno)
            Case 0 : Return 65         ' cedimento esponenziale per fondazioni pre 1974
            Case 1 : Return 50         ' cedimento elastico per fondazioni post 1974
            ' Any bAnno above 1 ends here. Only bNuovo = 1 gives 20, and every other value gives
            ' 40.
            Case Else
                If (bNuovo = 1) Then Return 20  ' cedimento elastico per fondazioni nuove post 2006
                Return 40                       ' cedimento elastico per fondazioni esistenti post 1975
        End Select
        '
        'bAnno => 0=pre 1974, 1=1974-2006, 2=post 2006
        'bNuovo => 0=esistente, 1=nuova (non presente)
        '
    End Function
    '
    Public Shared Function SetComparisonResult(ByVal index As Int32) As Tuple(Of Char, Color, Font)
        '
        If (index < 0 OrElse index > legendResult.Count - 1) Then
            ' An out-of-range index falls back to entry 0 rather than throwing. The shared tuple
            ' itself is returned, so its Font instance is shared by every caller.
            Return legendResult(0)
        End If
        '
        Return legendResult(index)
        '
    End Function
    '
    Public Shared Function SetDinaVal(ByVal index As Int32) As Tuple(Of Char, Color, Font)
        '
        If (index <= 0) Then
            ' A zero or negative index gives entry 0 and any positive index gives entry 1. Entries
            ' 2 to 4 are never returned here.
            Return legendResult(0)
        End If
        '
        Return legendResult(1)
        '
    End Function
    '
End Class
