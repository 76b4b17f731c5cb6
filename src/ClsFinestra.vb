' Models a window type for thermal calculations: its size, how many identical windows face each of
' nine orientations, and the component objects for frame, glazing, opaque panel, the two joints,
' shutters and screens, which it combines into an area-weighted transmittance and monthly solar
' gains. The components request derived inputs through events handled here (their areas, joint
' lengths, joint psi, the screen's Fshut), and they raise SetUcalc so that the next read of U
' recomputes it. BOpa decides whether the glazing, the panel or both are present, and that one
' rule steers the area handlers, Clone, loading and saving. Data are read from and written to
' OleDb or SQLite databases: the finestre row first, then each component under the same ID,
' retrying with an IDfin column when the ID column is rejected.
Imports System.Data.OleDb
Imports System.Data.SQLite

''' <summary>
''' Overrides the ClsInvolucro import, open, save and delete members for the finestre table and its
''' component tables.
''' </summary>
Public Class ClsFinestra
    Inherits ClsInvolucro
#Region "Variabili private"
    ''' <summary>
    ''' 0 means data entered in m and m², 1 in mm and mm², 2 in mm and m²; the setter also copies it
    ''' into the frame.
    ''' </summary>
    Private mTipoDato As Byte
    ''' <summary>
    ''' A stored area; a value of 0 means the Area getter falls back to Lw * Hw.
    ''' </summary>
    Private mArea As Double
    '''<remarks>Numreo di finestre orientate</remarks>
    Protected mNr() As Integer = New Integer(8) {}
    ''' <summary>
    ''' Share of the single window area given to the frame; the glazing or panel gets the remaining
    ''' 1 - Ff.
    ''' </summary>
    Private mFf As Double = 0.2
    ''' <summary>
    ''' Last transmittance, either loaded from the database, set directly, or produced by CalcU when
    ''' mBcalcU is raised.
    ''' </summary>
    Private mU As Double
    Private mOmbre As ClsOmbre
    ''' <summary>
    ''' Per-orientation (0..8) and per-month (1..12) factor used by the solar gain methods; column 0
    ''' of each row is never written by the constructor or AggiornaFw.
    ''' </summary>
    Private mFw(8, 12) As Double
    ''' <summary>
    ''' Each array has 13 entries, index 0..12.
    ''' </summary>
    Public phiSol(12), phiEx(12), phiSolRif(12) As Double
    Private mOscur As New ClsOscur
    Private mScherm As New ClsScherm
    ''' <summary>
    ''' A value of 1 means "no explicit value", so the Q getter then looks it up in its table from
    ''' IndQ.
    ''' </summary>
    Private mQ As Double = 1
    Private mIndQ As Byte
    ''' <summary>
    ''' Dirty flag for U: while True the next read of U calls CalcU and clears it.
    ''' </summary>
    Private mBcalcU As Boolean = False
#End Region
#Region "Componenti finestra"
    'Variabili private
    Private mTelaio As New ClsTelaio
    Private mTrasp As New ClsTrasp
    Private mPann As New ClsPareteTermica
    Private mGiuntoTrasp As New ClsGiunto
    Private mGiuntoPann As New ClsGiunto
#End Region
#Region "Variab. per costr. finestra"
#Region "   -  Variabili private"
    ''' <summary>
    ''' Window kind; NrAnte and GiuntoPannLunghTot split it into the ranges 1-4, 5-8 and above 8.
    ''' </summary>
    Private mTipo As Byte
    ''' <summary>
    ''' 0 means glazing only, 2 means panel only, 1 means both; every branch in this class tests it
    ''' as &lt; 2 for glazing and &gt; 0 for panel.
    ''' </summary>
    Private mBopa As Byte
    Protected mLw As Double
    Protected mHw As Double
    Private mLg As Double
    Private mHg As Double
    Private mHg2 As Double
#End Region
#End Region
#Region "   -  i m p o s t a t o r i"
    ''' <summary>
    ''' Empty here, left for derived classes to fill a grid row.
    ''' </summary>
    Public Overridable Sub ScriviRiga(ByRef grd As DataGridView, ByVal index As Integer)
    End Sub
    ''' <summary>
    ''' The climate object is passed to the shading object, which Clone later reads back through
    ''' mOmbre.Clima.
    ''' </summary>
    Public Sub New(ByRef cli As ClsClima)
        ' Handlers are wired to the components built by the field initialisers, which already
        ' exist when the constructor body runs.
        InitHandler()
        mOmbre = New ClsOmbre(cli, 1)
        ' Every orientation and month starts with factor 1, so the gains are unreduced until
        ' AggiornaFw loads real values from the Fw table.
        For j As Integer = 1 To 12
            For i As Integer = 0 To 8
                mFw(i, j) = 1
            Next i
        Next j
    End Sub
    ''' <summary>
    ''' Subscribes this window to the requests and change notices of its default components; the
    ''' component property setters repeat the same wiring for any replacement object.
    ''' </summary>
    Private Sub InitHandler()
        'Tasp
        AddHandler Trasp.NrVetriChanged, AddressOf AggiornaFw
        'Telaio
        AddHandler Telaio.GetArea, AddressOf TelaioArea
        'Trasp.
        AddHandler Trasp.GetArea, AddressOf TraspArea
        'Giunto trasp
        AddHandler GiuntoTrasp.GetLunghTot, AddressOf GiuntoTraspLunghTot
        'Pann
        AddHandler Pann.GetArea, AddressOf PannArea
        'Giunto pann
        AddHandler GiuntoPann.GetLunghTot, AddressOf GiuntoPannLunghTot
        AddHandler GiuntoTrasp.GetPsi, AddressOf GiuntoTraspPsi
        AddHandler Scherm.GetFshut, AddressOf SchermFshut

        '***
        AddHandler Trasp.SetUcalc, AddressOf SetUcalc
        AddHandler Telaio.SetUcalc, AddressOf SetUcalc
        AddHandler GiuntoTrasp.SetUcalc, AddressOf SetUcalc
        AddHandler GiuntoPann.SetUcalc, AddressOf SetUcalc
    End Sub
    ''' <summary>
    ''' Builds a new window over the same climate and copies the scalar fields directly, bypassing
    ''' setters such as Area and IndQ that would otherwise raise the recalculation flag or reset Q.
    ''' </summary>
    Public Overridable Function Clone() As ClsFinestra
        Dim finClone As New ClsFinestra(mOmbre.Clima)
        With finClone
            .Descr = Descr
            .mTipo = mTipo
            .mBopa = mBopa
            .mLw = mLw
            .mHw = mHw
            .mLg = mLg
            .mHg = mHg
            .mHg2 = mHg2
            .mArea = mArea
            .mTipoDato = mTipoDato
            .mFf = mFf
            .mU = mU
            .Eps = Eps
            .mIndQ = mIndQ
            .mQ = mQ
            .mFw = mFw.Clone
            ' Component clones are assigned through the properties, not the fields, so the setters
            ' attach this clone's handlers to the new objects.
            .Telaio = mTelaio.Clone
            ' Glazing and its joint are copied only when BOpa is 0 or 1, and the panel and its
            ' joint only when BOpa is 1 or 2; otherwise the clone keeps its own default
            ' components.
            If mBopa < 2 Then
                .Trasp = mTrasp.Clone
                .GiuntoTrasp = mGiuntoTrasp.Clone
            End If
            If mBopa > 0 Then
                .Pann = mPann.Clone
                .GiuntoPann = mGiuntoPann.Clone
            End If
            .mOscur = mOscur.Clone
            ' A screen with TipoCalc 0 is left as the clone's default object.
            If mScherm.TipoCalc > 0 Then .Scherm = mScherm.Clone
            For i As Integer = 0 To 8
                .mNr(i) = mNr(i)
                .mOmbre = mOmbre.Clone
            Next i
        End With
        Return finClone
    End Function
    '''<summary>Lunghezza finestra cm</summary>
    Public Overridable Property Lw() As Double
        Get
            Return mLw
        End Get
        Set(ByVal Value As Double)
            ' Writing Area = 0 clears any stored area, so Area falls back to the new Lw * Hw, and
            ' the Area setter raises the U flag when the stored value actually changed.
            If mLw <> Value Then
                mLw = Value
                Area = 0 'Per aggiornare l'area
            End If
        End Set
    End Property
    '''<summary>Altezza finestra cm</summary>
    Public Overridable Property Hw() As Double
        Get
            Return mHw
        End Get
        Set(ByVal Value As Double)
            If mHw <> Value Then
                mHw = Value
                Area = 0
            End If
        End Set
    End Property
    Public Property Lg() As Double
        Get
            Return mLg
        End Get
        Set(ByVal Value As Double)
            mLg = Value
        End Set
    End Property
    Public Property Hg() As Double
        Get
            Return mHg
        End Get
        Set(ByVal Value As Double)
            mHg = Value
        End Set
    End Property
    Public Property Hg2() As Double
        Get
            Return mHg2
        End Get
        Set(ByVal Value As Double)
            mHg2 = Value
        End Set
    End Property
    '''<summary>Area della finestra singola mq</summary>
    Public Property Area() As Double
        Get
            ' Example: with no stored area, Lw = 1.2 and Hw = 1.5 give 1.8; a stored area of 2
            ' wins regardless of Lw and Hw.
            If mArea > 0 Then
                Area = mArea
            Else
                Area = Lw * Hw
            End If
        End Get
        Set(ByVal Value As Double)
            If mArea <> Value Then
                mArea = Value
                BcalcU = True
            End If
        End Set
    End Property
    '''<summary>Area totale delle finestre mq</summary>
    Public ReadOnly Property AreaTot() As Double
        Get
            ' Single area times the sum of the nine counts; Area 1.8 with Nr(0) = 2 and Nr(4) = 1
            ' gives 1.8 * 3 = 5.4.
            Return Enumerable.Range(0, 9).Sum(Function(i) Area * Nr(i))
        End Get
    End Property
    '''<summary>Numero di finestre in orientamento 0-northern 1-nord-est...</summary>
    Default Public Property Nr(ByVal Index As Integer) As Integer
        Get
            ' Index must be 0..8; any other value throws from the array access.
            Return mNr(Index)
        End Get
        Set(ByVal Value As Integer)
            mNr(Index) = Value
        End Set
    End Property
    Public ReadOnly Property NrTot() As Integer
        Get
            Return Enumerable.Range(0, 9).Sum(Function(i) Me.Nr(i))
        End Get
    End Property
    Public Property Tipo() As Byte
        Get
            Return mTipo
        End Get
        Set(ByVal Value As Byte)
            mTipo = Value
        End Set
    End Property
    Public ReadOnly Property NrAnte() As Integer
        Get
            ' Tipo 1-4 maps to itself, 5-8 maps back to 1-4 and 9 upward subtracts 8; for example,
            ' Tipo 6 gives 2 and Tipo 0 gives 0.
            If Tipo < 5 Then Return Tipo
            If Tipo < 9 Then Return Tipo - 4
            Return Tipo - 8
        End Get
    End Property
    Public Property BOpa() As Byte
        Get
            Return mBopa
        End Get
        Set(ByVal Value As Byte)
            mBopa = Value
        End Set
    End Property
    Public Property Ombre() As ClsOmbre
        Get
            Return mOmbre
        End Get
        Set(ByVal Value As ClsOmbre)
            mOmbre = Value
        End Set
    End Property
    '''<summary>Oggetto per la descrizione delle proprietà dinamiche/variabili della finestra</summary>
    Public Property Oscur() As ClsOscur
        Get
            Return mOscur
        End Get
        Set(ByVal Value As ClsOscur)
            mOscur = Value
        End Set
    End Property
    '''<summary>Oggetto per la descrizione delle proprietà dinamiche/variabili della finestra</summary>
    Public Property Scherm() As ClsScherm
        Get
            Return mScherm
        End Get
        Set(ByVal Value As ClsScherm)
            ' The handler is moved from the old screen to the new one so that only the current
            ' screen's requests are answered by SchermFshut.
            RemoveHandler Scherm.GetFshut, AddressOf SchermFshut
            mScherm = Value
            AddHandler Scherm.GetFshut, AddressOf SchermFshut
        End Set
    End Property

    Public Property Telaio() As ClsTelaio
        Get
            Return mTelaio
        End Get
        Set(ByVal Value As ClsTelaio)
            ' Handlers are removed from the outgoing frame before the swap so that a replaced
            ' frame can no longer change this window's areas or flags.
            RemoveHandler Telaio.GetArea, AddressOf TelaioArea
            RemoveHandler Telaio.SetUcalc, AddressOf SetUcalc
            mTelaio = Value
            AddHandler Telaio.GetArea, AddressOf TelaioArea
            AddHandler Telaio.SetUcalc, AddressOf SetUcalc
        End Set
    End Property
    Public Property Trasp() As ClsTrasp
        Get
            Return mTrasp
        End Get
        Set(ByVal Value As ClsTrasp)
            RemoveHandler Trasp.NrVetriChanged, AddressOf AggiornaFw
            RemoveHandler Trasp.GetArea, AddressOf TraspArea
            RemoveHandler Trasp.SetUcalc, AddressOf SetUcalc
            mTrasp = Value
            AddHandler Trasp.NrVetriChanged, AddressOf AggiornaFw
            AddHandler Trasp.GetArea, AddressOf TraspArea
            AddHandler Trasp.SetUcalc, AddressOf SetUcalc
        End Set
    End Property
    Public Property Pann() As ClsPareteTermica
        Get
            Return mPann
        End Get
        Set(ByVal Value As ClsPareteTermica)
            RemoveHandler Pann.GetArea, AddressOf PannArea
            mPann = Value
            AddHandler Pann.GetArea, AddressOf PannArea
        End Set
    End Property
    Public Property GiuntoTrasp() As ClsGiunto
        Get
            Return mGiuntoTrasp
        End Get
        Set(ByVal Value As ClsGiunto)
            RemoveHandler GiuntoTrasp.GetLunghTot, AddressOf GiuntoTraspLunghTot
            RemoveHandler GiuntoTrasp.GetPsi, AddressOf GiuntoTraspPsi
            RemoveHandler GiuntoTrasp.SetUcalc, AddressOf SetUcalc
            mGiuntoTrasp = Value
            AddHandler GiuntoTrasp.GetLunghTot, AddressOf GiuntoTraspLunghTot
            AddHandler GiuntoTrasp.GetPsi, AddressOf GiuntoTraspPsi
            AddHandler GiuntoTrasp.SetUcalc, AddressOf SetUcalc
        End Set
    End Property
    Public Property GiuntoPann() As ClsGiunto
        Get
            Return mGiuntoPann
        End Get
        Set(ByVal Value As ClsGiunto)
            RemoveHandler GiuntoPann.GetLunghTot, AddressOf GiuntoPannLunghTot
            RemoveHandler GiuntoPann.SetUcalc, AddressOf SetUcalc
            mGiuntoPann = Value
            AddHandler GiuntoPann.GetLunghTot, AddressOf GiuntoPannLunghTot
            AddHandler GiuntoPann.SetUcalc, AddressOf SetUcalc
        End Set
    End Property
    Public Property IndQ() As Byte
        Get
            Return mIndQ
        End Get
        Set(ByVal value As Byte)
            ' Setting Q to 1 clears any explicit value, so the Q getter reads the table entry for
            ' the new index.
            If mIndQ <> value Then
                mIndQ = value
                Q = 1
            End If
        End Set
    End Property
    Public Property Q() As Double
        Get
            ' An explicit Q other than 1 takes precedence over the table.
            If mQ <> 1 Then Return mQ
            Dim Q0() As Double = New Double() {1, 2, 2, 2.5, 3.5, 3.5, 4, 4.5, 6, 10, 10, 10, 10}
            ' IndQ is 1-based over the 13-entry table; 0 or anything above 13 yields 1, and IndQ =
            ' 5, for example, reads Q0(4) = 3.5.
            If IndQ < 1 OrElse IndQ > Q0.Length Then Return 1
            Return Q0(IndQ - 1)
        End Get
        Set(ByVal value As Double)
            mQ = value
        End Set
    End Property
    Public Property Eps() As Double
        Get
            ' Eps has no field of its own; it reads and writes the outer emissivity of the current
            ' glazing object.
            Return Trasp.EpsEst
        End Get
        Set(ByVal value As Double)
            Trasp.EpsEst = value
        End Set
    End Property
    Public ReadOnly Property Hpl(ByVal bShut As Byte) As Double
        Get
            If bShut = 0 Then
                ' Example: U = 2 gives 1 / (0.5 - 0.17) ≈ 3.03; bShut other than 0 uses the
                ' shuttered transmittance instead.
                Hpl = 1 / (1 / U - 0.17)
            Else
                Hpl = 1 / (1 / Ushut - 0.17)
            End If
        End Get
    End Property
    '''<summary>Indica come i dati sono stati immessi, 0 in m e m², 1 in mm e mm², 2 in mm e m²</summary>
    Public Property TipoDato() As Byte
        Get
            Return mTipoDato
        End Get
        Set(ByVal Value As Byte)
            mTipoDato = Value
            ' The frame receives the same unit mode, so both read the dimensions in the same
            ' units.
            Telaio.TipoDato = mTipoDato
        End Set
    End Property

    ''' <summary>
    ''' Attached to the SetUcalc events of glazing, frame and both joints, so a change in any of
    ''' them forces U to be recomputed on its next read.
    ''' </summary>
    Public Sub SetUcalc()
        mBcalcU = True 'Stante questo valore il valore si calcolerà in automatico chiamando Uw
    End Sub
#End Region
#Region "   -  H a n d l e r s"
    Public Overridable Sub TelaioArea()
        ' Frame area is the Ff share of the single window area, for example 0.2 * 1.8 = 0.36.
        Telaio.Area = Ff * Area
    End Sub
    Public Overridable Sub TraspArea()
        ' Panel-only windows have no glazing area; with BOpa = 1 this handler leaves the glazing
        ' area as it is.
        If BOpa = 2 Then
            Trasp.Area = 0
            Exit Sub
        End If
        If BOpa = 0 Then Trasp.Area = (1 - Ff) * Area
    End Sub
    Public Overridable Sub GiuntoTraspLunghTot()

    End Sub

    Public Overridable Sub PannArea()
        ' Mirror of TraspArea: glazing-only windows get no panel area, panel-only windows get 1 -
        ' Ff of the area, and BOpa = 1 leaves the panel area unchanged.
        If BOpa = 0 Then
            Pann.Area = 0
            Exit Sub
        End If
        If BOpa = 2 Then Pann.Area = (1 - Ff) * Area
    End Sub


    Public Sub GiuntoPannLunghTot()
        ' AndAlso binds tighter than OrElse, so the length is set when Tipo is 1-4 with any panel
        ' or Tipo is 5-8 with BOpa = 1; Tipo above 8 never changes it.
        If Tipo > 8 Then Exit Sub
        ' Perimeter of one leaf times the leaf count; Tipo 2 with Lg = 0.5 and Hg = 1.2 gives 2 *
        ' 1.7 * 2 = 6.8, and Tipo 5-8 uses Hg2 instead of Hg.
        If Tipo < 5 AndAlso BOpa > 0 OrElse Tipo >= 5 AndAlso BOpa = 1 Then GiuntoPann.LunghTot = 2 * (Lg + If(Tipo < 5, Hg, Hg2)) * NrAnte
    End Sub
    Public Sub GiuntoTraspPsi()
        ' A single pane or none has no glazing joint, so psi is 0.
        If Trasp.NrVetri < 2 Then
            GiuntoTrasp.Psi = 0
        Else
            Dim nBassoEm As Integer = 0
            ' Counts panes with a low-emissivity face (at most 0.8): the first pane is checked on
            ' its inner face, the last on its outer face, and a middle pane on either face.
            If Trasp(1).epsInt <= 0.8 Then nBassoEm += 1
            For i As Integer = 2 To Trasp.NrVetri
                If i = Trasp.NrVetri Then
                    If Trasp(i).epsEst <= 0.8 Then nBassoEm += 1
                Else
                    If Trasp(i).epsInt <= 0.8 Or Trasp(i).epsEst <= 0.8 Then nBassoEm += 1
                End If
            Next
            ' Example: two panes with no such face give 2 - 0 = 2 and take the first table;
            ' coating one of them gives 1 and takes the second; the frame material index and
            ' BMiglio = 1 then pick the value.
            If Trasp.NrVetri - nBassoEm > 1 Then
                Select Case Telaio.IndMat
                    Case 6
                        GiuntoTrasp.Psi = If(GiuntoTrasp.BMiglio = 1, 0.01, 0.02)
                    Case 7
                        GiuntoTrasp.Psi = If(GiuntoTrasp.BMiglio = 1, 0.06, 0.08)
                    Case Else
                        GiuntoTrasp.Psi = If(GiuntoTrasp.BMiglio = 1, 0.05, 0.06)
                End Select
            Else
                Select Case Telaio.IndMat
                    Case 6
                        GiuntoTrasp.Psi = If(GiuntoTrasp.BMiglio = 1, 0.04, 0.05)
                    Case 7
                        GiuntoTrasp.Psi = If(GiuntoTrasp.BMiglio = 1, 0.08, 0.11)
                    Case Else
                        GiuntoTrasp.Psi = If(GiuntoTrasp.BMiglio = 1, 0.06, 0.08)
                End Select
            End If
        End If
    End Sub
    Public Sub SchermFshut()
        ' Ratio of the screened to the unscreened glazing factor, forced to 1 when the glazing
        ' factor is 0 to avoid dividing by zero; with TipoCalc 0 the ratio is exactly 1.
        Scherm.Fshut = If(Trasp.Ggl = 0, 1, GglSh / Trasp.Ggl)
    End Sub
#End Region
#Region "   -  p r o p r i e t à"
    '''<summary>Fattore fi, di forma, per la singola finestra</summary>
    Public Property Ff() As Double
        Get
            Return mFf
        End Get
        Set(ByVal Value As Double)
            ' Changing the frame share flags the frame for recalculation, not this window's own U.
            If mFf <> Value Then
                mFf = Value
                Telaio.BcalcU = True
            End If
        End Set
    End Property
    '''<summary>Fattore solare areico effettivo g dell'intera apertura</summary>
    '''<remarks> Invece di Uno vediamo Scherm.TipaCalc sarà pari a 0 in assenza di schermature.
    ''' Idem per gli altri. Quindi c'è Scherm.Fshut che passa a 1. Possiamo quindi fare lo stesso
    ''' calcolo generale</remarks>
    Public ReadOnly Property GglSh() As Double
        Get
            ' A TipoCalc other than 0, 1 or 2, or in case 2 a Besterna other than 0, 1 or 2,
            ' leaves every branch and the property returns the Double default 0.
            Select Case Scherm.TipoCalc
                Case 0 'Nessuno schermo
                    Return Trasp.Ggl
                Case 1 'Tenda alla veneziana o palzzina
                    ' This case reads the screen's current Fshut, so SchermFshut then writes back
                    ' the same value it read.
                    Return Trasp.Ggl * Scherm.Fshut
                Case 2 'Pluriframo schermo esterno
                    Dim Ue, Rse, Rseh As Double
                    Select Case Scherm.Besterna
                        Case 0 'In vetro o in plexiglass
                            ' Ue is the glazing transmittance in series with Rseh; with no glazing
                            ' transmittance Ue is taken as Rseh itself.
                            Rseh = 30
                            If Trasp.U = 0 Then
                                Ue = Rseh
                            Else
                                ' Example: Trasp.U = 1.5 gives Ue = 1 / (0.667 + 0.033) ≈ 1.43.
                                Ue = 1 / (1 / Trasp.U + 1 / Rseh)
                            End If
                            Return Trasp.Ggl * (1 - Trasp.Ggl * Scherm.Rho - Scherm.Alpha * Ue / Rseh)
                        Case 1 'Palzzina o veneziana
                            Rse = 5
                            Rseh = 10
                            If Trasp.U = 0 Then
                                ' Here the series chain has three terms, so with Trasp.U = 0 only
                                ' Rse and Rseh remain: 1 / (0.2 + 0.1) ≈ 3.33.
                                Ue = 1 / (1 / Rse + 1 / Rseh)
                            Else
                                Ue = 1 / (1 / Trasp.U + 1 / Rse + 1 / Rseh)
                            End If
                            Return Scherm.Tau * Trasp.Ggl + Scherm.Alpha * Ue / Rseh + Scherm.Tau * (1 - Trasp.Ggl) * Ue / Rse
                        Case 2 'Tessuto poroso
                            ' Same series pattern with Rse alone; Trasp.U = 0 makes Ue equal Rse.
                            Rse = 3
                            If Trasp.U = 0 Then
                                Ue = Rse
                            Else
                                Ue = 1 / (1 / Trasp.U + 1 / Rse)
                            End If
                            Return Trasp.Ggl * Scherm.Tau + Trasp.Ggl * (Scherm.Alpha + (1 - Trasp.Ggl) * Scherm.Rho) * Ue / Rse
                    End Select
            End Select
        End Get
    End Property
    '''<summary>Fattore solare areico effettivo g
    ''' della sola trasparente dell'intera superficie </summary>
    Public ReadOnly Property Ggln() As Double
        Get
            Return Trasp.Ggln
        End Get
    End Property

    '''<summary>Trasmittanza termica della singola finestra</summary>
    Public Property U() As Double
        Get
            ' Lazy evaluation: both statements after Then belong to the If, so the flag is cleared
            ' only after a recalculation.
            If mBcalcU Then CalcU() : mBcalcU = False
            Return mU
        End Get
        Set(value As Double)
            ' Both statements are conditional, so assigning the same value leaves a pending
            ' recalculation flag raised.
            If mU <> value Then mU = value : mBcalcU = False
        End Set
    End Property
    Public Property BcalcU() As Boolean
        Get
            Return mBcalcU
        End Get
        Set(ByVal Value As Boolean)
            mBcalcU = Value
        End Set
    End Property

    Private Sub CalcU()
        ' A zero area short-circuits to 0 instead of dividing by zero.
        If Area = 0 Then
            mU = 0
        Else
            ' Area-weighted sum of the parts plus psi times length for each joint; glazing 1.1 *
            ' 1.44 plus frame 1.5 * 0.36 plus joint 0.06 * 4.8 gives 2.412, divided by area 1.8
            ' gives 1.34.
            mU = (Trasp.U * Trasp.Area + Telaio.U * Telaio.Area + Pann.U * Pann.Area + GiuntoTrasp.Psi * GiuntoTrasp.LunghTot + GiuntoPann.Psi * GiuntoPann.LunghTot) / Area
        End If
    End Sub

    Public ReadOnly Property Ushut() As Double
        Get
            If U = 0 Then Return 0
            ' Adds the shutter's extra resistance in series; U = 1.34 with DeltaR = 0.2 gives 1 /
            ' (0.746 + 0.2) ≈ 1.057.
            Return 1 / (1 / U + Oscur.DeltaR)
        End Get
    End Property
    Public ReadOnly Property Ucorr() As Double
        Get
            If U = 0 Then Return 0
            ' Blend weighted by the time share with shutter; with Fshut 0.6 the example above
            ' gives 0.6 * 1.057 + 0.4 * 1.34 ≈ 1.17.
            Return Ushut * Oscur.Fshut + U * (1 - Oscur.Fshut)
        End Get
    End Property
#End Region
#Region "   -  m e t o d i"
    Private Sub AggiornaFw()
        ' Rows of the Fw table for the current pane count; column i + 3 of each row holds
        ' orientation i, and the "mese" column selects the month column of mFw.
        Dim Fwcmd As New OleDbCommand(String.Format("SELECT * FROM Fw WHERE vetri={0} ORDER BY ID", Trasp.NrVetri), conn)
        Dim DRfw As OleDbDataReader = Fwcmd.ExecuteReader
        Do While DRfw.Read
            For i As Integer = 0 To 8
                ' Months not present in the result keep their previous factors.
                mFw(i, CInt(DRfw("mese"))) = CDbl(DRfw(i + 3))
            Next i
        Loop
        DRfw.Close()
    End Sub
    '''<summary>Ricalcola il fattore solare areico in base alla diffe</summary>
    Public Function Fw(ByVal Idiff As Double, ByVal Idir As Double, ByVal angSole As Double) As Double
        ' Diffuse radiation always gets factor 0.8, while the direct factor depends on sun angle
        ' and Q.
        Dim ffDiff As Double = 0.8
        ' Exp(k * Log(p)) below equals p to the power k; it is only evaluated for p > 0 because
        ' Log(0) is not finite.
        Dim p As Double = angSole / 90
        Dim ff1 As Double = 1 - 0.25 / Q * p * p
        If p > 0 Then
            ff1 += -8 * Math.Exp((5.2 + 0.7 * Q) * Math.Log(p)) + (7 + 0.25 / Q) * Math.Exp((5.26 + 0.06 * Trasp.NrVetri + (0.73 + 0.04 * Trasp.NrVetri) * Q) * Math.Log(p))
        End If
        ' The polynomial can drop below zero at large angles, so the direct factor is clamped at
        ' 0.
        If ff1 < 0 Then ff1 = 0

        ' Example: angSole = 0 gives p = 0 and ff1 = 1, so Idiff = 100 with Idir = 300 gives (80 +
        ' 300) / 400 = 0.95.
        Return (ffDiff * Idiff + ff1 * Idir) / (Idiff + Idir)
    End Function

    Public Function AsolEst(ByVal indOrient As Integer) As Double
        ' Uses the factor of month column 7 for the orientation and scales by the glazed share of
        ' the area and the count of windows facing that way.
        Return Scherm.Fshut * Trasp.Ggln * mFw(indOrient, 7) * (1 - Ff) * Area * Nr(indOrient)
    End Function

    '''<summary>Calcola l'integrale dell'apporto solare mensile   Senza schermi</summary>
    Public Function Asol(ByVal indOrient As Integer, ByVal indMese As Integer) As Double
        ' CalcFshGl must run first so that FshGl holds the value for this orientation and month
        ' before it is read on the next line.
        Ombre.CalcFshGl(Scherm.Fshut, indOrient, indMese)
        Return Ombre.FshGl(indOrient, indMese) * Trasp.Ggln * mFw(indOrient, indMese) * (1 - Ff) * Area * Nr(indOrient)
    End Function
    '''<summary>Calcola l'integrale dell'apporto solare mensile e lo Scherm corrispondente</summary>
    Public Function AsolRif(ByVal indOrient As Integer, ByVal indMese As Integer) As Double
        ' Same chain as Asol, with the screen's reference Fshut and the reference shading value.
        Ombre.CalcFshGlRif(Scherm.FshutRif, indOrient, indMese)
        Return Ombre.FshGlRif(indOrient, indMese) * Trasp.Ggln * mFw(indOrient, indMese) * (1 - Ff) * Area * Nr(indOrient)
    End Function
    '''<summary>Calcola la trasmittanza corretta se la finestra è in classe di assolvimento A, B, C e in riferimento alla rispettiva opacizzazione rif</summary>
    ''' <remarks>Questo metodo dovrebbe essere unico per R e Pr ma effettivamente non ho capito poi tanto come fare con il risultato di ShutRif</remarks>
    Public Function UcorrRif(ByVal Ur As Double) As Double
        If Ur = 0 Then Return 0
        ' Local Ushut shadows the property; the given Ur gets the shutter resistance in series and
        ' is then blended by the screen's Fshut rather than the shutter's.
        Dim Ushut As Double = 1 / (1 / Ur + Oscur.DeltaR)
        Return Scherm.Fshut * Ushut + (1 - Scherm.Fshut) * Ur
    End Function
#End Region

#Region "Importa"
    Public Overrides Sub LoadGrdImp(ByRef cmd As IDbCommand, ByRef grdImp As DataGridView)
        ' Fills the import grid: the row header holds the record ID, column 2 the description, 3 U
        ' and 4 area, and column 1 is hidden.
        cmd.CommandText = "SELECT * FROM finestre ORDER BY ID"
        grdImp.Columns(1).Visible = False
        grdImp.Columns(3).Visible = True
        grdImp.Columns(4).Visible = True

        grdImp.Columns(3).HeaderCell.Value = "Uw [W/m²K]"
        grdImp.Columns(4).HeaderCell.Value = "Aw [m²]"

        grdImp.Columns(3).DefaultCellStyle.Format = "N3"
        grdImp.Columns(4).DefaultCellStyle.Format = "N2"
        Dim Dr As IDataReader
        Try
            ' A failure is retried once with the ID column renamed to IDfin; a second failure
            ' propagates to the caller.
            Dr = cmd.ExecuteReader
        Catch ex As Exception
            cmd.CommandText = cmd.CommandText.Replace("ID", "IDfin")
            Dr = cmd.ExecuteReader
        End Try
        With grdImp.Rows
            .Clear()
            Dim i As Integer = 0  'Indice della riga
            Do While Dr.Read
                .Add()
                With .Item(i)
                    'Colonna ID
                    Try
                        ' The header holds the ID as text, which Importa later turns back into an
                        ' integer.
                        .HeaderCell.Value = Dr("ID").ToString
                    Catch ex As Exception
                        .HeaderCell.Value = Dr("IDfin").ToString
                    End Try
                    'Colonna Descr
                    .Cells(2).Value = Dr("descr").ToString
                    'Colonna U
                    .Cells(3).Value = CDbl(Dr("U"))
                    'Colonna Area
                    .Cells(4).Value = CDbl(Dr("area"))
                End With
                i += 1
            Loop
            Dr.Close()
        End With
        ' Clearing the current cell leaves no row highlighted after the reload.
        grdImp.CurrentCell = Nothing
    End Sub

    Public Overrides Function Importa(ByRef cmd As IDbCommand, ByRef grdImp As DataGridView, _
                                      ByRef prgImporta As ProgressBar, _
                                      Optional ByVal cli As ClsClima = Nothing, _
                                      Optional ByVal bMisInt As Byte = 0) As System.Collections.Generic.IEnumerable(Of ClsInvolucro)
        'Importa solo a salvataggio avvenuto (ContextMenu sullo struttDB) 
        prgImporta.Maximum = grdImp.Rows.Count
        ' The progress bar advances once per grid row, selected or not, so it reaches Maximum at
        ' the end of the loop.
        prgImporta.Value = 0
        Dim lista As New ObjectModel.ObservableCollection(Of ClsInvolucro)
        For r As Integer = 0 To grdImp.Rows.Count - 1
            prgImporta.Value += 1
            'Importazione
            If CBool(grdImp.Rows(r).Cells(0).Value) Then
                Dim ID As Integer = CInt(grdImp.Rows(r).HeaderCell.Value)
                Dim fin As New ClsFinestra(cli)
                ' The concrete command type picks which Apri overload runs.
                If TypeOf cmd Is OleDbCommand Then
                    fin.Apri(CType(cmd.Connection, OleDbConnection), ID)
                Else
                    fin.Apri(CType(cmd.Connection, SQLiteConnection), ID)
                End If
                lista.Add(fin)
            End If
        Next
        Return lista
    End Function
#End Region
#Region "   -  I O"
    Public Overrides Sub Apri(ByVal cnn As OleDbConnection, ByVal ID As Integer)
        Dim cmd As New OleDbCommand
        Dim DR As OleDbDataReader
        Dim strsql As String = String.Format("SELECT * FROM finestre WHERE ID={0}", ID)
        cmd.Connection = cnn
        cmd.CommandText = strsql
        Try
            ' Same fallback as elsewhere: a rejected query is retried against the IDfin column.
            DR = cmd.ExecuteReader
        Catch ex As Exception
            cmd.CommandText = strsql.Replace("ID", "IDfin")
            DR = cmd.ExecuteReader
        End Try


        ' An unknown ID leaves the window untouched apart from closing the reader.
        If DR.HasRows Then
            DR.Read()
            ' The reader is fully parsed before it is closed, and only then are the component
            ' tables queried by the same ID.
            Apri(DR)
            DR.Close()
            Telaio.Apri(cnn, ID)
            ' The same BOpa rule as Clone and Salva decides which components are read.
            If BOpa < 2 Then
                Trasp.Apri(cnn, ID)
                GiuntoTrasp.Apri(cnn, ID, 1, "finGiunti")
            End If
            If BOpa > 0 Then
                Pann.Apri(cnn, "pannelli", "pannelliMat", ID, 0, "")
                GiuntoPann.Apri(cnn, ID, 2, "finGiunti")
            End If
            Oscur.Apri(cnn, ID)
            Scherm.Apri(cnn, ID)
        Else
            DR.Close()
        End If
    End Sub
    Public Overrides Sub Apri(ByVal cnn As SQLiteConnection, ByVal ID As Integer)
        Dim cmd As New SQLiteCommand
        Dim DR As SQLiteDataReader
        Dim strsql As String = String.Format("SELECT * FROM finestre WHERE ID={0}", ID)
        cmd.Connection = cnn
        cmd.CommandText = strsql
        Try
            DR = cmd.ExecuteReader
        Catch ex As Exception
            cmd.CommandText = strsql.Replace("ID", "IDfin")
            DR = cmd.ExecuteReader
        End Try


        If DR.HasRows Then
            DR.Read()
            ' Identical sequence to the OleDb overload, run over SQLite types.
            Apri(DR)
            DR.Close()
            Telaio.Apri(cnn, ID)
            If BOpa < 2 Then
                Trasp.Apri(cnn, ID)
                GiuntoTrasp.Apri(cnn, ID, 1, "finGiunti")
            End If
            If BOpa > 0 Then
                Pann.Apri(cnn, "pannelli", "pannelliMat", ID, 0, "")
                GiuntoPann.Apri(cnn, ID, 2, "finGiunti")
            End If
            Oscur.Apri(cnn, ID)
            Scherm.Apri(cnn, ID)
        Else
            DR.Close()
        End If
    End Sub
    Public Overrides Sub Apri(ByVal DR As IDataReader)
        ' Descr, area, the glazing indices, Ff, U and eps are required; missing columns among them
        ' throw to the caller.
        Descr = DR("descr").ToString
        ' Shape and BOpa columns share one Try, so the first missing column leaves it and every
        ' later field of the group at its previous value.
        Try
            mTipo = CByte(DR("tipo"))
            mLw = CDbl(DR("Lw"))
            mHw = CDbl(DR("Hw"))
            mLg = CDbl(DR("Lg"))
            mHg = CDbl(DR("Hg"))
            mHg2 = CDbl(DR("Hg2"))
            mBopa = CByte(DR("opa"))
        Catch ex As Exception
        End Try
        mArea = CDbl(DR("area"))
        Try
            mTipoDato = CByte(DR("tipoDato"))
        Catch ex As Exception 'no tipoDato per compatibilità DB
        End Try
        Trasp.IndSpess = CByte(DR("indSpess"))
        Trasp.IndEps = CByte(DR("indEps"))
        Trasp.IndGas = CByte(DR("indGas"))
        mFf = CDbl(DR("Ff"))
        mU = CDbl(DR("U"))
        ' Goes through the Eps property, so it lands in the current glazing object's outer
        ' emissivity.
        Eps = CDbl(DR("eps"))
        Try
            mIndQ = CByte(DR("indQ"))
            mQ = CDbl(DR("Q"))
        Catch ex As Exception 'compatibilità DB
        End Try
        ' Cleared last so that the stored U is used as read instead of being recomputed from
        ' components that the caller has not yet loaded.
        mBcalcU = False
    End Sub
    Public Overrides Sub ApriOrient(ByVal cnn As OleDbConnection, ByVal ID As Integer)
        'Apri le orientazioni della finestra
        Dim cmd As New OleDbCommand(String.Format("SELECT * FROM finOrient WHERE ID={0} ORDER BY orient", ID), cnn)
        Dim DRorient As OleDbDataReader
        ' If both the ID and the IDfin query fail, this overload returns quietly with the counts
        ' unchanged.
        Try
            DRorient = cmd.ExecuteReader
        Catch ex As Exception
            Try
                cmd.CommandText = String.Format("SELECT * FROM finOrient WHERE IDfin={0} ORDER BY orient", ID)
                DRorient = cmd.ExecuteReader
            Catch
                Exit Sub
            End Try
        End Try

        Do While DRorient.Read()
            ' Each row sets the count for its orientation and passes the same reader on to the
            ' shading object.
            Nr(CInt(DRorient("orient"))) = CInt(DRorient("nr"))
            Ombre.Apri(DRorient)
        Loop
        DRorient.Close()
    End Sub
    Public Overrides Sub ApriOrient(ByVal cnn As SQLiteConnection, ByVal ID As Integer)
        'Apri le orientazioni della finestra
        Dim cmd As New SQLiteCommand(String.Format("SELECT * FROM finOrient WHERE ID={0} ORDER BY orient", ID), cnn)
        Dim DRorient As SQLiteDataReader
        Try
            DRorient = cmd.ExecuteReader
        Catch ex As Exception
            ' Unlike the OleDb overload, a second failure here propagates to the caller.
            cmd.CommandText = cmd.CommandText.Replace("ID", "IDfin")
            DRorient = cmd.ExecuteReader
        End Try


        Do While DRorient.Read()
            Nr(CInt(DRorient("orient"))) = CInt(DRorient("nr"))
            Ombre.Apri(DRorient)
        Loop
        DRorient.Close()
    End Sub
    Public Overrides Sub ApriOrient(ByVal DR As IDataReader)
        Dim ind As Integer = CInt(DR("orient"))
        Nr(ind) = CInt(DR("nr"))
        With Ombre
            ' Each j is read in its own Try, so a missing L or H column only skips that pair; the
            ' three angles are mandatory.
            For j As Integer = 0 To 2
                Try
                    .L(j, ind) = CDbl(DR(String.Format("L{0}", j)))
                    .H(j, ind) = CDbl(DR(String.Format("H{0}", j)))
                Catch
                End Try
            Next
            .Ang(0, ind) = CDbl(DR("angOstrEst"))
            .Ang(1, ind) = CDbl(DR("angAggOrizz"))
            .Ang(2, ind) = CDbl(DR("angAggVert"))
        End With
    End Sub

    Public Overrides Sub Salva(ByVal cnn As SQLiteConnection, ByRef bSalva As ZenvozoIO.Salva)
        'Per prima cosa cerca se c'è un ID uguale e se c'è presumibilmente : 1) Sovrascrivere 0) Chiedi
        'altrimenti confermi
        Dim cmd As New SQLiteCommand("SELECT * FROM finestre WHERE descr=@descr", cnn)
        cmd.Parameters.AddWithValue("@descr", Descr)
        Dim DR As SQLiteDataReader
        Dim ID As Integer = 1
        Try
            DR = cmd.ExecuteReader
            If DR.HasRows Then
                ' Sì or No show the overwrite dialog and keep its answer for later calls; a
                ' negative answer cancels the save.
                If bSalva = ZenvozoIO.Salva.Sì Or bSalva = ZenvozoIO.Salva.No Then
                    Dim f As New FrmSalvaProgToArch
                    f.lblSalva.Text = String.Format("Elemento '{0}' già presente, sovrascrivere?", Descr)
                    f.ShowDialog()
                    bSalva = f.DR
                    f = Nothing
                    If CInt(bSalva) < 0 Then DR.Close() : Exit Sub
                ElseIf bSalva = ZenvozoIO.Salva.Nessuna Then
                    If MessageBox.Show(String.Format("Elemento '{0}' già presente, sovrascrivere?", Descr), "Salva", MessageBoxButtons.YesNo) = DialogResult.No Then
                        DR.Close()
                        Exit Sub
                    Else
                        bSalva = ZenvozoIO.Salva.Sì
                    End If
                ElseIf bSalva = ZenvozoIO.Salva.NoTutti Then
                    DR.Close()
                    Exit Sub
                End If
                DR.Read()
                Try
                    ID = CInt(DR("ID"))
                Catch
                    ID = CInt(DR("IDfin"))
                End Try
                DR.Close()
                ' An overwrite reuses the old ID and deletes the old record and its components
                ' first, so the insert below does not duplicate it.
                Elimina(cnn, ID)
            Else
                DR.Close()
                cmd.Parameters.Clear()
                cmd.CommandText = "SELECT MAX(ID) FROM finestre"
                Try
                    ' On an empty table MAX returns NULL and CInt throws, so after the IDfin retry
                    ' also fails ID stays at 1.
                    ID = CInt(cmd.ExecuteScalar) + 1
                Catch
                    cmd.CommandText = cmd.CommandText.Replace("ID", "IDfin")
                    Try
                        ID = CInt(cmd.ExecuteScalar) + 1
                    Catch ex As Exception
                    End Try
                End Try
                'Se penso di sovrascrivere senza sapere niente allora si trattava solo di imp e quindi devo chiedere
                If bSalva = ZenvozoIO.Salva.Nessuna Then bSalva = ZenvozoIO.Salva.Sì
            End If
        Catch ex As Exception
            ' A missing table is created here, and the save then continues with ID 1.
            If ex.Message Like "*no such table*" Then CreaTab(cnn)
            If bSalva = ZenvozoIO.Salva.Nessuna Then bSalva = ZenvozoIO.Salva.Sì
        End Try
        Salva(cnn, ID)
    End Sub

    Public Overrides Sub Salva(ByVal cnn As SQLiteConnection, ByVal ID As Integer)
        Dim cmd As New SQLiteCommand("", cnn)
        ' Only the base columns go in the insert; the rest are written by the updates below, so a
        ' table lacking a newer column still receives the basic record.
        cmd.CommandText = String.Format("INSERT INTO finestre (ID,descr,area,Ff,U,eps) VALUES ({0},@descr,{1},{2},{3},{4})", _
                                        ID, VirgPunto(Area.ToString), VirgPunto(Ff.ToString), VirgPunto(U.ToString), VirgPunto(Eps.ToString))
        cmd.Parameters.AddWithValue("@descr", Descr)
        With cmd
            Try
                .ExecuteNonQuery()
            Catch ex As Exception
                ' After creating the table or renaming IDfin to ID, the insert is run again; if
                ' that second try fails the exception propagates.
                If ex.Message Like "*no such table*" Then
                    CreaTab(cnn)
                Else
                    Try
                        Dim cmd2 As New SQLiteCommand("ALTER TABLE finestre RENAME COLUMN IDfin TO ID", cnn)
                        cmd2.ExecuteNonQuery()
                    Catch

                    End Try

                End If
                .ExecuteNonQuery()
            End Try
            .Parameters.Clear()
            Try
                ' The tipoDato update may fail on a table without that column, and it is then
                ' skipped.
                .CommandText = String.Format("UPDATE finestre SET tipoDato={0} WHERE ID={1}", TipoDato, ID)
                .ExecuteNonQuery()
            Catch
                'compatibilità database. UPGRADE
            End Try
            .CommandText = String.Format("UPDATE finestre SET indSpess={0}, indEps={1}, indGas={2} WHERE ID={3}", Trasp.IndSpess, Trasp.IndEps, Trasp.IndGas, ID)
            .ExecuteNonQuery()
            'aggiunto in seguito
            Try
                .CommandText = String.Format("UPDATE finestre SET indQ={0} WHERE ID={1}", IndQ, ID)
                .ExecuteNonQuery()
            Catch
                ' A table missing indQ gets the column added, every row set to 0, and then this
                ' row's value written.
                .CommandText = "ALTER TABLE finestre ADD indQ INTEGER DEFAULT 0"
                .ExecuteNonQuery()
                .CommandText = "UPDATE finestre SET indQ=0"
                .ExecuteNonQuery()
                .CommandText = String.Format("UPDATE finestre SET indQ={0} WHERE ID={1}", IndQ, ID)
                .ExecuteNonQuery()
            End Try
            ZenvozoIO.UpdateCampo(cnn, "finestre", "Q", "DOUBLE", 1, Q, ID)
            'aggiorna tipo, opac, dimensioni... tutto in un colpo
            .CommandText = String.Format("UPDATE finestre SET tipo={0},opa={1},Lw={2},Hw={3},Lg={4},Hg={5},Hg2={6} WHERE ID={7}", Tipo, BOpa, VirgPunto(Lw.ToString), VirgPunto(Hw.ToString), VirgPunto(Lg.ToString), VirgPunto(Hg.ToString), VirgPunto(Hg2.ToString), ID)
            .ExecuteNonQuery()
            ' Components are saved under the same ID following the same BOpa rule as loading, and
            ' the screen only when TipoCalc is above 0.
            Telaio.Salva(cnn, ID)
            If BOpa < 2 Then
                Trasp.Salva(cnn, ID)
                GiuntoTrasp.Salva(cnn, ID, 1, "finGiunti")
            End If
            If BOpa > 0 Then
                Pann.Salva(cnn, "pannelli", "pannelliMat", ID, 0)
                GiuntoPann.Salva(cnn, ID, 2, "finGiunti")
            End If
            Oscur.Salva(cnn, ID)
            If Scherm.TipoCalc > 0 Then Scherm.Salva(cnn, ID)
        End With
    End Sub
    Public Overrides Sub Salva(ByVal cnn As OleDbConnection, ByVal ID As Integer)
        ' Only the main insert runs in the transaction; a failure rolls it back and rethrows, and
        ' the component saves after Commit run outside it.
        Dim tr As OleDbTransaction = cnn.BeginTransaction
        Dim cmd As New OleDbCommand("", cnn, tr)
        cmd.CommandText = "INSERT INTO finestre (ID, Descr, Area, Ff, U, Eps, TipoDato, " &
            "IndSpess, IndEps, IndGas, IndQ, Q, Tipo, opa, Lw, Hw, Lg, Hg, Hg2) VALUES " &
            "(@ID, @descr, @area, @Ff, @U, @eps, @tipoDato, " &
            "@indSpess, @indEps, @indGas, @indQ, @Q, @tipo, @opa, @Lw, @Hw, @Lg, @Hg, @Hg2)"
        ' OleDb binds parameters by position rather than by name, so the order of these
        ' AddWithValue calls must match the order of the placeholders in the insert.
        With cmd.Parameters
            .AddWithValue("@ID", ID)
            ' A Nothing description is stored as an empty string.
            .AddWithValue("@descr", If(Descr, ""))
            .AddWithValue("@area", Area)
            .AddWithValue("@Ff", Ff)
            .AddWithValue("@U", U)
            .AddWithValue("@eps", Eps)
            .AddWithValue("@tipoDato", TipoDato)
            .AddWithValue("@indSpess", Trasp.IndSpess)
            .AddWithValue("@indEps", Trasp.IndEps)
            .AddWithValue("@indGas", Trasp.IndGas)
            .AddWithValue("@indQ", IndQ)
            .AddWithValue("@Q", Q)
            .AddWithValue("@tipo", Tipo)
            .AddWithValue("@opa", BOpa)
            .AddWithValue("@Lw", Lw)
            .AddWithValue("@Hw", Hw)
            .AddWithValue("@Lg", Lg)
            .AddWithValue("@Hg", Hg)
            .AddWithValue("@Hg2", Hg2)
            Try
                cmd.ExecuteNonQuery()
            Catch
                tr.Rollback()
                Throw
            End Try
            tr.Commit()
            Telaio.Salva(cnn, ID)
            If BOpa < 2 Then
                Trasp.Salva(cnn, ID)
                GiuntoTrasp.Salva(cnn, ID, 1, "finGiunti")
            End If
            If BOpa > 0 Then
                Pann.Salva(cnn, "pannelli", "pannelliMat", ID, 0)
                GiuntoPann.Salva(cnn, ID, 2, "finGiunti")
            End If
            Oscur.Salva(cnn, ID)
            If Scherm.TipoCalc > 0 Then Scherm.Salva(cnn, ID)
        End With
    End Sub
    Public Overrides Sub Salva(ByVal cnn As OleDbConnection, ByVal IDzona As Integer, ByVal IDstrutt As Integer, ByVal IDfin As Integer, ByVal IDprog As Integer)
        'Consulta secondaria per scrivere in  finOrient con parametri
        Dim cmd As New OleDbCommand("INSERT INTO finProg (IDzona, IDstrutt, IDfin, IDprog) VALUES (@IDzona, @IDstrutt, @IDfin, @IDprog)", cnn)
        With cmd.Parameters
            .AddWithValue("@IDzona", IDzona)
            .AddWithValue("@IDstrutt", IDstrutt)
            .AddWithValue("@IDfin", IDfin)
            .AddWithValue("@IDprog", IDprog)
        End With
        cmd.ExecuteNonQuery()

        ' All nine orientations get a row, including those with a count of 0, so SalvaOrient can
        ' later update any of them.
        For i As Integer = 0 To 8
            cmd.CommandText = "INSERT INTO finOrient (ID, orient, nr, angOstrEst, angAggOrizz, angAggVert) VALUES (@ID, @orient, @nr, @angOstrEst, @angAggOrizz, @angAggVert)"
            With cmd.Parameters
                .Clear()
                .AddWithValue("@ID", IDfin)
                .AddWithValue("@orient", i)
                .AddWithValue("@nr", Nr(i))
                .AddWithValue("@angOstrEst", Ombre.Ang(0, i))
                .AddWithValue("@angAggOrizz", Ombre.Ang(1, i))
                .AddWithValue("@angAggVert", Ombre.Ang(2, i))
            End With
            cmd.ExecuteNonQuery()
        Next i
    End Sub

    Public Overrides Sub SalvaOrient(ByVal cnn As OleDbConnection, ByVal ID As Integer)
        Dim cmd As New OleDbCommand("", cnn)
        For i As Integer = 0 To 8
            ' Only orientations with windows are updated, and the UPDATE changes nothing unless
            ' the finOrient row already exists.
            If mNr(i) > 0 Then
                Ombre.Salva(cnn, ID, i)
                cmd.CommandText = String.Format("UPDATE finOrient SET nr={0} WHERE ID={1} AND orient={2}", Me.Nr(i), ID, i)
                cmd.ExecuteNonQuery()
            End If
        Next i
    End Sub

    Public Overrides Sub Elimina(ByVal cnn As SQLiteConnection, ByVal ID As Integer)
        'Per eliminare tutto l'elemento
        Dim cmd As New SQLiteCommand(String.Format("DELETE FROM finestre WHERE ID={0}", ID), cnn)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            If ex.Message Like "*no such table*" Then
                CreaTab(cnn)
            Else
                Try
                    Dim cmd2 As New SQLiteCommand("ALTER TABLE finestre RENAME COLUMN IDfin TO ID", cnn)
                    cmd2.ExecuteNonQuery()
                    cmd.ExecuteNonQuery()
                Catch

                End Try

            End If
        End Try
        ' Component rows are deleted for every component whatever BOpa is, so stale glazing or
        ' panel data under this ID are removed as well.
        Telaio.Elimina(cnn, ID)
        Trasp.Elimina(cnn, ID)
        GiuntoTrasp.Elimina(cnn, ID, 1)
        Pann.Elimina(cnn, "pannelli", "ID", ID)
        GiuntoPann.Elimina(cnn, ID, 2)
        Oscur.Elimina(cnn, ID)
        Scherm.Elimina(cnn, ID)
    End Sub

    Public Overrides Sub CreaTab(ByVal cnn As SQLiteConnection)
        ' Column defaults match the class defaults that matter on load, notably Q = 1, which makes
        ' the Q getter use the IndQ table.
        Dim strsql As String = _
        "CREATE TABLE finestre (" & vbCrLf &
        "        ID INT DEFAULT 0," & vbCrLf &
        "        descr VARCHAR(255)," & vbCrLf &
        "        area DOUBLE DEFAULT 0," & vbCrLf &
        "        Ff DOUBLE DEFAULT 0," & vbCrLf &
        "        U DOUBLE DEFAULT 0," & vbCrLf &
        "        eps DOUBLE DEFAULT 0," & vbCrLf & vbCrLf &
        "        tipoDato TINYINT DEFAULT 0," & vbCrLf &
        "        indSpess TINYINT DEFAULT 0," & vbCrLf &
        "        indEps TINYINT DEFAULT 0," & vbCrLf &
        "        indGas TINYINT DEFAULT 0," & vbCrLf & vbCrLf &
        "        tipo TINYINT DEFAULT 0," & vbCrLf &
        "        opa TINYINT DEFAULT 0," & vbCrLf &
        "        Lw DOUBLE DEFAULT 0," & vbCrLf &
        "        Hw DOUBLE DEFAULT 0," & vbCrLf &
        "        Lg DOUBLE DEFAULT 0," & vbCrLf &
        "        Hg DOUBLE DEFAULT 0," & vbCrLf &
        "        Hg2 DOUBLE DEFAULT 0," & vbCrLf & vbCrLf &
        "        indQ TINYINT DEFAULT 0," & vbCrLf &
        "        Q DOUBLE DEFAULT 1)"
        Dim cmd As New SQLiteCommand(strsql, cnn)
        cmd.ExecuteNonQuery()
        ' The main table is created first and then each component table, in the same order as the
        ' saves.
        Telaio.CreaTab(cnn)
        Trasp.CreaTab(cnn)
        GiuntoTrasp.CreaTab(cnn, "finGiunti")
        Pann.CreaTab(cnn, "pannelli")
        Oscur.CreaTab(cnn)
        Scherm.CreaTab(cnn)
    End Sub
#End Region

End Class
