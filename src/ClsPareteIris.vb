' Defines a wall type built on a thermal wall base that adds a length value. It can copy itself
' fully or as a thickness-only skeleton, and it can bulk-load checked walls from a database grid.
' It also writes its layer data into a MigraDoc report section. Clone recalculates surface mass
' and U on the source before copying the computed fields, so the copy gets current values.
' CalcLungh depends on SpessMat to keep the length at least three times the conductive thickness.
' ScriviPar builds three tables: a chart beside a layer legend, a per-layer property grid and a
' summary of steady-state parameters.
Imports MigraDoc.DocumentObjectModel
Imports MigraDoc.DocumentObjectModel.Tables
Imports System.Windows.Forms
Imports System.Math
Imports System.Collections.ObjectModel
Imports System.Data.SQLite
Public Class ClsPareteIris
    Inherits ClsPareteTermica
    ''' <summary>
    ''' Defaults to 1. CloneSpess sets it to 0, which makes CalcLungh leave it unchanged.
    ''' </summary>
    Protected mLungh As Double = 1
    Public Function Clone() As ClsPareteIris
        Dim pv As New ClsPareteIris With {
            .Descr = Descr,
            .Orient = mOrient
        }
        For Each m In materiali
            pv.materiali.Add(m.Clone)
        Next
        ' Recalculation runs only when there are layers, so a wall with no layers copies whatever
        ' mMassaSup and mU already hold.
        If materiali.Any Then
            CalcMassaSup()
            CalcU()
        End If

        pv.Spess = mSpess
        pv.MassaSup = mMassaSup
        pv.Rse = mRse
        pv.Rsi = mRsi
        pv.U = mU
        pv.Yie = mYie
        pv.ChiInt = mChiInt
        pv.SupEst = SupEst.Clone
        pv.Lungh = mLungh
        Clone = pv
    End Function
    ''' <summary>
    ''' Keeps only the orientation and each layer's thickness in fresh materials. Lungh is 0 here,
    ''' so CalcLungh will not touch the copy.
    ''' </summary>
    Public Function CloneSpess() As ClsPareteIris
        Dim pv As New ClsPareteIris With {
             .Lungh = 0,
             .Orient = mOrient
             }
        For Each m In materiali
            pv.materiali.Add(New ClsMateriale With {.Spess = m.Spess})
        Next

        CloneSpess = pv
    End Function
    Public Property Lungh As Double
        Get
            Return mLungh
        End Get
        Set(value As Double)
            mLungh = value
        End Set
    End Property
    ''' <summary>
    ''' Each grid row whose first cell is checked carries a record id in its row header, and Apri
    ''' loads that wall from "pareti" and "paretiMat". The connection type of cmd selects the OleDb
    ''' or the SQLite overload. The progress bar advances on every row, checked or not. The clima
    ''' and bMisInt parameters are not read here.
    ''' </summary>
    Public Overrides Function Importa(ByRef cmd As IDbCommand, ByRef grdImp As DataGridView, ByRef prgImporta As ProgressBar, Optional clima As ClsClima = Nothing, Optional bMisInt As Byte = 0) As IEnumerable(Of ClsInvolucro)
        prgImporta.Maximum = grdImp.Rows.Count
        prgImporta.Value = 0
        Dim Pareti As New ObservableCollection(Of ClsPareteIris)

        For irg As Integer = 0 To grdImp.Rows.Count - 1
            prgImporta.Value += 1
            If grdImp.Rows(irg).Cells(0).Value Then
                Dim idx As Integer = grdImp.Rows(irg).HeaderCell.Value
                Dim p As New ClsPareteIris

                If TypeOf cmd Is OleDb.OleDbCommand Then
                    p.Apri(DirectCast(cmd.Connection, OleDb.OleDbConnection), "pareti", "paretiMat", 0, idx, "")
                Else
                    p.Apri(DirectCast(cmd.Connection, SQLiteConnection), "pareti", "paretiMat", 0, idx, "")
                End If
                Pareti.Add(p)
            End If

        Next
        Importa = Pareti
    End Function
    ''' <summary>
    ''' Only a positive length is recomputed: it resets to 1, then rises to three times SpessMat if
    ''' that is larger. For example, layers summing 0.45 m give 1.35, while 0.30 m gives 0.90 and
    ''' the length stays 1.
    ''' </summary>
    Public Sub CalcLungh()
        If mLungh > 0 Then
            mLungh = 1
            If mLungh < SpessMat() * 3 Then
                mLungh = SpessMat() * 3
            End If
        End If
    End Sub
    ''' <summary>
    ''' Counts only layers with positive Lambda. Layers of category "TRN" are skipped unless bterr
    ''' is 1.
    ''' </summary>
    Public Function SpessMat(Optional bterr As Byte = 0) As Double
        Return materiali.Where(Function(mt) mt.Lambda > 0 AndAlso (bterr = 1 OrElse mt.cat <> "TRN")).Select(Function(mt) mt.Spess).Sum
    End Function
    Public Overloads Overrides Sub ScriviPar(ByRef sec As Section, nrCalc As Integer, Optional nrImg As Integer = 0)
        Dim dv As DataView = dsZenvozo.Tables("legenda").DefaultView
        ' Legend rows 13 to 21, in ID order, supply the nine column headers (symbol, subscript and
        ' unit) of the layer grid.
        dv.RowFilter = "ID>12 AND ID<22"
        dv.Sort = "ID asc"
        Dim tb As Table
        tb = sec.AddTable
        tb.Rows.VerticalAlignment = VerticalAlignment.Center
        tb.AddColumn("4.6cm")
        tb.AddColumn("1cm").Format.Alignment = ParagraphAlignment.Center
        tb.AddColumn("1.5cm")
        tb.AddColumn("9.9cm")

        Dim r As Row = tb.AddRow()
        Dim fl As String = System.IO.Path.Combine(My.Computer.FileSystem.SpecialDirectories.Temp, "graf" & nrCalc & ".png")
        ' The chart is saved as a PNG in the temp folder under a name built from nrCalc, then
        ' embedded in the first cell.
        Grafico(Nothing, 1, fl, 175, 175, 100)
        r(0).AddParagraph.Format.Alignment = ParagraphAlignment.Center
        r(0).Elements.OfType(Of Paragraph).First.AddImage(fl)
        Dim idxst As Integer
        idxst = 16
        ' Adds rows in steps of 16 until both the 175-high image and one row per layer plus a
        ' header are covered. With 3 layers, 10 rows are added, for 11 in total.
        Do While idxst < 175 Or idxst < (materiali.Count + 1) * 16
            tb.AddRow()
            idxst += 16
        Loop
        ' Centres the legend vertically. With 11 rows and 3 layers, floor((11-3-1)/2)=3 puts the
        ' header at row 3 and the layers at rows 4 to 6.
        idxst = Floor((tb.Rows.Count - materiali.Count - 1) / 2)
        r = tb.Rows(Max(idxst, 0))
        r.Shading.Color = Colors.LightGray
        r.Borders.Width = 1
        r(2).AddParagraph("Tipo")
        r(3).AddParagraph("Descrizione")
        For Each m In materiali
            r = tb.Rows(Max(idxst + 1, 1))
            r.Borders.Width = 1
            r(1).Shading.Color = Colors.LightGray
            r(1).AddParagraph(CStr(materiali.IndexOf(m) + 1))
            r(2).AddParagraph(m.cat)
            r(3).AddParagraph(m.Descr)
            idxst += 1
        Next
        ' Merges the first column down through every row, so the image spans the whole legend.
        tb(0, 0).MergeDown = tb.Rows.Count - 1
        tb(0, 0).Shading.Color = Colors.Transparent
        tb(0, 0).Borders.Width = 0
        sec.AddParagraph()
        tb = sec.AddTable
        tb.Borders.Width = 1
        tb.Rows.VerticalAlignment = VerticalAlignment.Center
        tb.Format.Alignment = ParagraphAlignment.Center
        tb.AddColumn("1.25cm").Shading.Color = Colors.LightGray
        For icl As Integer = 1 To 9
            tb.AddColumn("1.75cm")
        Next
        r = tb.AddRow
        r.Shading.Color = Colors.LightGray
        For icl As Integer = 1 To 9
            r(icl).AddParagraph.AddFormattedText(dv(icl - 1)("Simbolo").ToString,
                                                 New Font(dv(icl - 1)("Font").ToString)).AddFormattedText(dv(icl - 1)("Pedice").ToString,
                                                                                                            New Font("Arial") With {.Subscript = True})
            r(icl).AddParagraph("[" & dv(icl - 1)("Unità di misura").ToString & "]")
        Next
        r = tb.AddRow()
        ' A positive Bvent replaces the outer surface resistance with "-".
        r(7).AddParagraph(If(Bvent > 0, "-", Rse.ToString("0.00")))

        For idxst = 1 To materiali.Count
            Dim m = materiali(idxst - 1)
            r = tb.AddRow()
            r(0).AddParagraph(idxst.ToString)
            r(1).AddParagraph(m.Spess.ToString("0.000"))
            r(2).AddParagraph(m.Rho.ToString("0"))
            r(3).AddParagraph(m.Lambda.ToString("0.000"))
            r(4).AddParagraph(m.C.ToString("0"))
            ' A Mu of -1 is printed as "var".
            r(5).AddParagraph(If(m.Mu = -1.0, "var", m.Mu.ToString("0")))
            r(6).AddParagraph(m.MassaSup.ToString("0.0"))
            ' Layers whose position is below Bvent show "-" for resistance and leave the
            ' equivalent thickness empty.
            If Bvent > idxst Then
                r(7).AddParagraph("-")
            Else
                ' For "INA" layers, Vent 1 shows resDebVent and Vent 2 shows Rsi; every other case
                ' shows Res.
                r(7).AddParagraph(
                    If(m.cat = "INA", If(m.Vent = 1, m.resDebVent.ToString("0.000"), If(m.Vent = 2, Rsi.ToString("0.000"), m.Res.ToString("0.000"))), m.Res.ToString("0.000")))
                r(8).AddParagraph(m.SpEq.ToString("0.000"))
            End If
            ' Diff is multiplied by 1,000,000 before printing.
            r(9).AddParagraph((m.Diff * 1000000).ToString("0.000"))
        Next
        r = tb.AddRow()
        r(7).AddParagraph(Rsi.ToString("0.000"))

        sec.AddParagraph()
        sec.AddParagraph("Parametri stazionari").Format.Font.Italic = True
        tb = sec.AddTable
        tb.Borders.Width = 1
        tb.Rows.VerticalAlignment = VerticalAlignment.Center
        tb.AddColumn("7.5cm").Shading.Color = Colors.LightGray
        tb.AddColumn("9.5cm").Format.Alignment = ParagraphAlignment.Center
        r = tb.AddRow
        r(0).AddParagraph("Spessore totale [m]")
        r(1).AddParagraph(Spess.ToString("0.000"))
        r = tb.AddRow
        r(0).AddParagraph("Massa superficiale [kg/m²]")
        r(1).AddParagraph(MassaSup.ToString("0.0"))
        r = tb.AddRow
        r(0).AddParagraph("Massa superficiale esclusi intonaci [kg/m²]")
        r(1).AddParagraph(MassaSupInt.ToString("0.0"))
        r = tb.AddRow
        r(0).AddParagraph("Resistenza [m²K/W]")
        ' Total resistance is printed as the inverse of U, so a U of 0 would not give a finite
        ' value.
        r(1).AddParagraph((1 / U).ToString("0.00"))
        r = tb.AddRow
        r(0).AddParagraph("Trasmittanza [W/m²K]")
        r(1).AddParagraph(U.ToString("0.000"))
        r = tb.AddRow
        r(0).AddParagraph("Capacità termica totale [kJ/m²K]")
        r(1).AddParagraph(Chi.ToString("0.0"))
    End Sub
End Class
