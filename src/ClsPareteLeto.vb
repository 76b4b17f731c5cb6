' Extends ClsPareteTermica with nine per-orientation areas, shading held in a ClsOmbre, an
' outer-surface colour and a group of extra Byte, Double and String fields, and reads and writes
' them through OleDb or SQLite. Each instance is built with a ClsClima that is passed on to its
' ClsOmbre. Importa creates one instance per checked grid row and fills it through the base Apri,
' which reaches the Apri override here. The ApriOrient overloads fill mAreeOrient and the shading.
' The AreeOrient setter keeps mArea equal to the sum of the nine slots, and Salva writes each
' extra field with an UPDATE, adding the column and retrying when that fails. Option Strict Off
' lets reader values and grid cell values convert implicitly to Byte, Double and Boolean
' throughout.
Option Strict Off
Option Explicit On

Imports System.Collections.ObjectModel

Public Class ClsPareteLeto
    Inherits ClsPareteTermica

    Public tipoDato As Byte
    Dim _bChius As Byte
    Property bChius As Byte
        Get
            Return _bChius
        End Get
        Set(value As Byte)
            _bChius = value
        End Set
    End Property
  
    ''' <summary>
    ''' tipoInv, posIso, spessIso, UanteOp, isolante and indDB are read in one Try block in Apri, so
    ''' a missing column for any of them stops the rest of that block from loading and leaves the
    ''' earlier values.
    ''' </summary>
    Public tipoInv As Byte
    Public posIso As Byte
    Public spessIso As Double
    Public UanteOp As Double
    Public isolante As String = ""

    Public indDB As Integer
    ''' <summary>
    ''' Nine slots, indices 0 to 8. The AreeOrient setter and the ApriOrient overloads keep mArea
    ''' equal to their sum, except where mArea is assigned directly.
    ''' </summary>
    Protected mAreeOrient(8) As Double
    ''' <summary>
    ''' Kept so the ClsOmbre built in each constructor, and the new instance made by Clone, get the
    ''' same climate object; it is Nothing when Importa is called without cli.
    ''' </summary>
    Protected Clima As ClsClima

    Dim _Ombre As ClsOmbre

    Property Ombre As ClsOmbre
        Get
            Return _Ombre
        End Get
        Set(value As ClsOmbre)
            _Ombre = value

        End Set
    End Property

    Public phiSol(12) As Double
    Public phiEx(12) As Double
    Public phiSolRif(12) As Double

    Property Colore As System.Drawing.Color
        Get
            ' Pure white (R, G and B all 255, alpha not checked) counts as no colour chosen. The
            ' getter replaces it with a default from ZenvozoGraf.Colore and stores that in SupEst,
            ' so this read has a side effect and later reads and Salva see the default. An mOrient
            ' of 0 or below picks the "CLS" entry, and any positive value picks "MUR".
            If SupEst.Colore.R = 255 And SupEst.Colore.G = 255 And SupEst.Colore.B = 255 Then
                If mOrient <= 0 Then SupEst.Colore = ZenvozoGraf.Colore("CLS") Else SupEst.Colore = ZenvozoGraf.Colore("MUR")
            End If
            Colore = SupEst.Colore
        End Get
        Set(value As System.Drawing.Color)
            SupEst.Colore = value
        End Set
    End Property

    Public Overrides Function Importa(ByRef cmd As IDbCommand, ByRef grdImp As System.Windows.Forms.DataGridView, ByRef prgImporta As ProgressBar, Optional cli As ClsClima = Nothing, Optional bMisInt As Byte = 0) As IEnumerable(Of ClsInvolucro)
        ' The bar advances once per row whether or not the row is checked, so it ends exactly at
        ' Maximum. With no rows the result is an empty collection.
        prgImporta.Maximum = grdImp.Rows.Count
        prgImporta.Value = 0
        Dim pareti = New ObservableCollection(Of ClsPareteLeto)
        For i As Integer = 0 To grdImp.Rows.Count - 1
            prgImporta.Value += 1
            ' Cell 0 holds the check state and is converted to Boolean implicitly, so a Nothing
            ' cell counts as unchecked.
            If grdImp.Rows(i).Cells(0).Value Then
                ' The row header carries the record ID passed to Apri.
                Dim idPar = CInt(grdImp.Rows(i).HeaderCell.Value)
                Dim par As New ClsPareteLeto(cli)
                ' The provider is chosen from the command's runtime type. Any command that is not
                ' OleDb has its connection cast to SQLite, which throws InvalidCastException for
                ' other providers.
                If TypeOf cmd Is OleDb.OleDbCommand Then
                    par.Apri(CType(cmd.Connection, OleDb.OleDbConnection), "pareti", "paretiMat", 0, idPar, "")
                Else
                    par.Apri(CType(cmd.Connection, SQLite.SQLiteConnection), "pareti", "paretiMat", 0, idPar, "")
                End If
                pareti.Add(par)
            End If
        Next
        Return pareti

    End Function

    ''' <summary>
    ''' Each constructor builds a new ClsOmbre from the climate with 0 as its second argument, so
    ''' Ombre is set once construction ends.
    ''' </summary>
    Public Sub New(ByRef cli As ClsClima)
        MyBase.New()
        Clima = cli
        Ombre = New ClsOmbre(Clima, 0)
    End Sub

    Public Sub New(ByRef cli As ClsClima, ByRef parTerm As ClsPareteTermica)
        MyBase.New()
        Clima = cli
        Ombre = New ClsOmbre(Clima, 0)
        With parTerm
            Me.Descr = .Descr
            Me.mOrient = .Orient

            ' Each material is added as the result of its Clone, not as the original reference
            ' held by parTerm.
            For Each mat As ClsMateriale In .materiali
                Me.materiali.Add(mat.Clone())
            Next
            ' CalcMassaSup and CalcU run only when there are layers. Their results for mMassaSup
            ' and mU are then overwritten by the values copied from parTerm just after, so the
            ' source's mass and U are the ones kept.
            If materiali.Any Then
                Me.CalcMassaSup()
            End If

            Me.mSpess = .Spess
            Me.mMassaSup = .MassaSup

            If materiali.Any Then
                Me.CalcU()

            End If
            ' Rse, Rsi, U, Yie and ChiInt are taken from parTerm as they stand, after any
            ' recalculation.
            Me.mRse = .Rse
            Me.mRsi = .Rsi
            Me.mU = .U
            Me.mYie = .Yie
            Me.mChiInt = .ChiInt
        End With
    End Sub
    ''' <summary>
    ''' Takes only description, thickness, total area, U and ChiInt. No materials or orientation
    ''' slots are set, so mArea is non-zero while all nine slots stay 0. The first AreeOrient
    ''' assignment then resets mArea to the slot sum: mArea 20 followed by AreeOrient(1) = 5 leaves
    ''' mArea at 5.
    ''' </summary>
    Public Sub New(ByRef cli As ClsClima, ByRef et As ClsElemTerra)
        MyBase.New()
        Clima = cli
        Ombre = New ClsOmbre(Clima, 0)
        With et
            Me.Descr = .Descr
            Me.mSpess = .Spess
            Me.mArea = .Area
            Me.mU = .U
            Me.mChiInt = .ChiInt
        End With
    End Sub

    Public Function Clone() As ClsPareteLeto
        Dim nParLeto As New ClsPareteLeto(Clima)
        With nParLeto
            .Descr = Me.Descr
            .Orient = Me.mOrient

            For Each mat In Me.materiali
                .materiali.Add(mat.Clone())
            Next

            If materiali.Any Then
                Orient = Me.mOrient
            End If
            ' mSpess, mMassaSup, mArea and mChiEst are set on the copy's fields directly, while
            ' Rse, Rsi, Bint, U, Yie and ChiInt go through its properties.
            .mSpess = Me.mSpess
            .mMassaSup = Me.mMassaSup

            ' This value does not last: each AreeOrient assignment in the slot loop below
            ' recomputes mArea from the slots, so the copy ends with mArea equal to their sum.
            .mArea = Me.mArea

            If materiali.Any Then
                CalcU()
            End If

            .Rse = Me.mRse
            .Rsi = Me.mRsi
            .Bint = Me.mBint

            .U = Me.mU
            .Yie = Me.mYie

            .ChiInt = Me.mChiInt
            ' SupEst and Ombre receive the results of their own Clone methods rather than the same
            ' references.
            .SupEst = Me.SupEst.Clone()
            .mChiEst = Me.mChiEst

            .tipoDato = Me.tipoDato
            .bChius = Me.bChius

            .tipoInv = Me.tipoInv
            .posIso = Me.posIso
            .spessIso = Me.spessIso
            .UanteOp = Me.UanteOp
            .isolante = Me.isolante

            .indDB = Me.indDB

            ' Copying through the default property makes mArea a running sum. With slots 2 = 8 and
            ' 5 = 4, the copy's mArea is 8 after index 2 and 12 after index 5.
            For i = 0 To 8
                .AreeOrient(i) = Me.mAreeOrient(i)
            Next
            .Ombre = Me.Ombre.Clone()
        End With
        Return nParLeto
    End Function
    ''' <summary>
    ''' This is the default property, so x(i) reads or writes slot i, and Index must be 0 to 8 or
    ''' the array access throws. Every set recomputes mArea from all nine slots. For example, slots
    ''' 1 = 12.5 and 3 = 7.5 with the rest 0 give mArea 20.
    ''' </summary>
    Default Public Property AreeOrient(ByVal Index As Integer) As Double
        Get
            Return mAreeOrient(Index)
        End Get
        Set(ByVal Value As Double)
            Dim i As Integer
            mAreeOrient(Index) = Value
            mArea = mAreeOrient(0)
            For i = 1 To 8
                mArea += mAreeOrient(i)
            Next
        End Set
    End Property

    ''' <summary>
    ''' Shadows hides any base Asol. The result is SupEst.Alpha × slot area × mU × mRse. For
    ''' example, 0.6 × 10 × 0.4 × 0.04 = 0.096, and a zero-area slot gives 0.
    ''' </summary>
    Public Shadows Function Asol(ByVal Index As Integer) As Double
        Asol = SupEst.Alpha * mAreeOrient(Index) * mU * mRse
    End Function
    ''' <summary>
    ''' Uses the same product as Asol, but U comes from ZenvozoRif.Urif instead of mU. zc is passed
    ''' through unchanged.
    ''' </summary>
    Public Shadows Function AsolRif(ByVal Index As Integer, bAnno As Byte, zc As String) As Double
        Dim U As Double
        ' A Byte cannot be negative, so after this bAnno is 0 or 1. For example, 3 becomes 1.
        bAnno = Math.Min(bAnno, 1)
        ' mOrient -1 selects first argument 2, 0 selects 0, and every other value, including other
        ' negatives, selects 1.
        Select Case mOrient
            Case -1
                U = ZenvozoRif.Urif(2, zc, bAnno)
            Case 0
                U = ZenvozoRif.Urif(0, zc, bAnno)
            Case Else
                U = ZenvozoRif.Urif(1, zc, bAnno)
        End Select

        Return SupEst.Alpha * mAreeOrient(Index) * U * mRse
    End Function
    Public Overrides Sub Apri(ByVal DR As IDataReader)
        MyBase.Apri(DR)
        ' The three Try blocks are independent, so a column missing in one group does not stop the
        ' others. Inside a block, the first failing read, whether from a missing column or a
        ' DBNull that cannot convert, skips the rest of that block.
        Try
            tipoDato = DR.Item("tipoDato")
            bChius = DR.Item("bChius")
        Catch
        End Try
        Try
            tipoInv = DR.Item("tipoInv")
            posIso = DR.Item("posIso")
            spessIso = DR.Item("spessIso")
            UanteOp = DR.Item("UanteOp")
            isolante = DR.Item("isolante").ToString()
            indDB = DR.Item("indDb")
        Catch

        End Try
        Try
            ' ChiInt and ChiEst are taken from the record only when no materials are present after
            ' MyBase.Apri has run.
            If Not materiali.Any Then
                mChiInt = DR.Item("chiInt")
                mChiEst = DR.Item("chiEst")
            End If
        Catch

        End Try
        ' SupEst.Apri sits outside any Try, so its exceptions reach the caller.
        SupEst.Apri(DR)
    End Sub

    Public Overrides Sub ApriOrient(cnn As OleDb.OleDbConnection, ID As Integer)
        Dim dr As OleDb.OleDbDataReader
        Dim cmd As New OleDb.OleDbCommand(String.Format("SELECT * FROM parOrient WHERE IDpar={0} ORDER BY orient", ID), cnn)
        Try
            dr = cmd.ExecuteReader()
            ' With no rows, mArea keeps its earlier value. Otherwise it is reset to 0 and each row
            ' adds its own slot through ApriOrient(dr), which also reads that row's shading
            ' columns. Any exception is swallowed and leaves whatever was loaded up to that point.
            If dr.HasRows = False Then dr.Close() : Exit Sub
            mArea = 0
            While dr.Read()
                ApriOrient(dr)
            End While
            dr.Close()
        Catch

        End Try
    End Sub
    Public Overrides Sub ApriOrient(ByVal cnn As SQLite.SQLiteConnection, ID As Integer)
        Dim dr As SQLite.SQLiteDataReader
        ' Shading is loaded through Ombre.Apri before the areas, and this overload reads only the
        ' area column, not the per-row shading columns that ApriOrient(dr) reads.
        Ombre.Apri(cnn, ID)
        Dim j As Integer
        With New SQLite.SQLiteCommand(String.Format("SELECT * FROM parOrient WHERE IDpar={0} ORDER BY orient", ID), cnn)
            Try
                dr = .ExecuteReader
                If Not dr Is Nothing Then
                    ' Slot j is the row's position in the orient-sorted result, not its orient
                    ' value, so slots line up with orientations only when there is one row per
                    ' orientation from 0 upward. j still advances when a row's area cannot be
                    ' read. A tenth row throws on mAreeOrient(9), which the inner Try absorbs, so
                    ' extra rows are ignored.
                    j = 0
                    mArea = 0
                    While dr.Read
                        Try
                            mAreeOrient(j) = dr("area")
                            mArea += mAreeOrient(j)
                        Catch
                        End Try
                        j += 1
                    End While
                    dr.Close()
                End If
            Catch

            End Try
        End With
    End Sub


    ''' <summary>
    ''' Handles one parOrient row: the orient column selects the slot, whose area is stored and
    ''' added to mArea, so the caller must reset mArea first. An orient outside 0 to 8 throws, and
    ''' the outer Catch skips the whole row.
    ''' </summary>
    Public Overrides Sub ApriOrient(dr As IDataReader)
        Try
            Dim i As Integer = dr("orient")
            mAreeOrient(i) = dr("area")
            mArea += mAreeOrient(i)
            With Ombre
                ' Each L/H pair for j = 0, 1 and 2 has its own Try, so missing columns for one
                ' index leave that index unchanged and do not stop the angle reads.
                For j = 0 To 2
                    Try
                        .L(j, i) = dr("L" & j)
                        .H(j, i) = dr("H" & j)
                    Catch

                    End Try
                Next
                ' The angle reads are only under the outer Try. If one is missing, the angles
                ' after it are skipped, but the area already added stays.
                .Ang(0, i) = dr("angOstrEst")
                .Ang(1, i) = dr("angAggOrizz")
                .Ang(2, i) = dr("angAggVert")
            End With
        Catch

        End Try
    End Sub

    Public Overrides Sub Salva(cnn As OleDb.OleDbConnection, tabella As String, tabellaMat As String, ID As Integer, IDpar As Integer)
        ' The base class saves its own fields first. Each block below then updates one field of
        ' the row matched by both ID and IDpar.
        MyBase.Salva(cnn, tabella, tabellaMat, ID, IDpar)

        With New OleDb.OleDbCommand("", cnn)
            Try
                ' Double values go through VirgPunto before being concatenated into the SQL text,
                ' while Byte and Integer fields are concatenated as they are.
                .CommandText = String.Format("UPDATE {0} SET ChiInt=", tabella) & VirgPunto(mChiInt.ToString) & " WHERE ID=" & ID & " AND IDpar=" & IDpar
                .ExecuteNonQuery()
            Catch ex As Exception
                Try
                    .CommandText = String.Format("ALTER TABLE {0} ADD ChiInt DOUBLE DEFAULT 0", tabella)
                    .ExecuteNonQuery()
                    .CommandText = String.Format("UPDATE {0} SET ChiInt=0", tabella)
                    .ExecuteNonQuery()
                    .CommandText = String.Format("UPDATE {0} SET ChiInt=", tabella) & VirgPunto(mChiInt.ToString) & " WHERE ID=" & ID & " AND IDpar=" & IDpar
                    .ExecuteNonQuery()
                Catch

                End Try
            End Try
            Try
                .CommandText = String.Format("UPDATE {0} SET ChiEst=", tabella) & VirgPunto(mChiEst.ToString) & " WHERE ID=" & ID & " AND IDpar=" & IDpar
                .ExecuteNonQuery()
            Catch
                Try
                    .CommandText = String.Format("ALTER TABLE {0} ADD ChiEst DOUBLE DEFAULT 0", tabella)
                    .ExecuteNonQuery()
                    .CommandText = String.Format("UPDATE {0} SET ChiEst=0", tabella)
                    .ExecuteNonQuery()
                    .CommandText = String.Format("UPDATE {0} SET ChiEst=", tabella) & VirgPunto(mChiEst.ToString) & " WHERE ID=" & ID & " AND IDpar=" & IDpar
                    .ExecuteNonQuery()
                Catch

                End Try
            End Try
            Try
                .CommandText = String.Format("UPDATE {0} SET tipoDato=", tabella) & tipoDato & " WHERE ID=" & ID & " AND IDpar=" & IDpar
                .ExecuteNonQuery()
            Catch ex As Exception
                ' On this path tipoDato is added as BYTE, while the SQLite overload uses TINYINT.
                .CommandText = String.Format("ALTER TABLE {0} ADD tipoDato BYTE DEFAULT 0", tabella)
                .ExecuteNonQuery()
                .CommandText = String.Format("UPDATE {0} SET tipoDato=0", tabella)
                .ExecuteNonQuery()
                .CommandText = String.Format("UPDATE {0} SET tipoDato=", tabella) & tipoDato & " WHERE ID=" & ID & " AND IDpar=" & IDpar
                .ExecuteNonQuery()
            End Try
            Try
                .CommandText = String.Format("UPDATE {0} SET bChius=", tabella) & bChius & " WHERE ID=" & ID & " AND IDpar=" & IDpar
                .ExecuteNonQuery()
            Catch ex As Exception
                .CommandText = String.Format("ALTER TABLE {0} ADD bChius TINYINT DEFAULT 0", tabella)
                .ExecuteNonQuery()
                .CommandText = String.Format("UPDATE {0} SET bChius=0", tabella)
                .ExecuteNonQuery()
                .CommandText = String.Format("UPDATE {0} SET bChius=", tabella) & bChius & " WHERE ID=" & ID & " AND IDpar=" & IDpar
                .ExecuteNonQuery()
            End Try

            Try
                .CommandText = String.Format("UPDATE {0} SET tipoInv=", tabella) & tipoInv & " WHERE ID=" & ID & " AND IDpar=" & IDpar
                .ExecuteNonQuery()
            Catch ex As Exception
                .CommandText = String.Format("ALTER TABLE {0} ADD tipoInv TINYINT DEFAULT 0", tabella)
                .ExecuteNonQuery()
                .CommandText = String.Format("UPDATE {0} SET tipoInv=0", tabella)
                .ExecuteNonQuery()
                .CommandText = String.Format("UPDATE {0} SET tipoInv=", tabella) & tipoInv & " WHERE ID=" & ID & " AND IDpar=" & IDpar
                .ExecuteNonQuery()
            End Try
            Try
                .CommandText = String.Format("UPDATE {0} SET posIso=", tabella) & posIso & " WHERE ID=" & ID & " AND IDpar=" & IDpar
                .ExecuteNonQuery()
            Catch ex As Exception
                .CommandText = String.Format("ALTER TABLE {0} ADD posIso TINYINT DEFAULT 0", tabella)
                .ExecuteNonQuery()
                .CommandText = String.Format("UPDATE {0} SET posIso=0", tabella)
                .ExecuteNonQuery()
                .CommandText = String.Format("UPDATE {0} SET posIso=", tabella) & posIso & " WHERE ID=" & ID & " AND IDpar=" & IDpar
                .ExecuteNonQuery()
            End Try

            Try
                .CommandText = String.Format("UPDATE {0} SET spessIso=", tabella) & VirgPunto(spessIso.ToString) & " WHERE ID=" & ID & " AND IDpar=" & IDpar
                .ExecuteNonQuery()
            Catch ex As Exception
                .CommandText = String.Format("ALTER TABLE {0} ADD spessIso DOUBLE DEFAULT 0", tabella)
                .ExecuteNonQuery()
                .CommandText = String.Format("UPDATE {0} SET spessIso=0", tabella)
                .ExecuteNonQuery()
                .CommandText = String.Format("UPDATE {0} SET spessIso=", tabella) & VirgPunto(spessIso.ToString) & " WHERE ID=" & ID & " AND IDpar=" & IDpar
                .ExecuteNonQuery()
            End Try

            Try
                .CommandText = String.Format("UPDATE {0} SET UanteOp=", tabella) & VirgPunto(UanteOp.ToString) & " WHERE ID=" & ID & " AND IDpar=" & IDpar
                .ExecuteNonQuery()
            Catch ex As Exception
                .CommandText = String.Format("ALTER TABLE {0} ADD UanteOp DOUBLE DEFAULT 0", tabella)
                .ExecuteNonQuery()
                .CommandText = String.Format("UPDATE {0} SET UanteOp=0", tabella)
                .ExecuteNonQuery()
                .CommandText = String.Format("UPDATE {0} SET UanteOp=", tabella) & VirgPunto(UanteOp.ToString) & " WHERE ID=" & ID & " AND IDpar=" & IDpar
                .ExecuteNonQuery()
            End Try
            Try
                ' isolante is bound as a parameter instead of being concatenated, and Nothing is
                ' saved as an empty string. OleDb matches ? placeholders by position, so the
                ' parameter name plays no part.
                .Parameters.AddWithValue("@isolante", If(isolante, ""))
                .CommandText = String.Format("UPDATE {0} SET isolante=?", tabella) & " WHERE ID=" & ID & " AND IDpar=" & IDpar
                .ExecuteNonQuery()
            Catch ex As Exception
                ' Parameters are cleared so the ALTER TABLE runs without a leftover parameter,
                ' then added again for the retried UPDATE.
                .Parameters.Clear()
                .CommandText = String.Format("ALTER TABLE {0} ADD isolante TEXT", tabella)
                .ExecuteNonQuery()
                .Parameters.AddWithValue("@isolante", If(isolante, ""))
                .CommandText = String.Format("UPDATE {0} SET isolante=?", tabella) & " WHERE ID=" & ID & " AND IDpar=" & IDpar
                .ExecuteNonQuery()
            End Try
            ' Cleared so the indDB UPDATE and any ALTER after it carry no parameters.
            .Parameters.Clear()
            Try
                .CommandText = String.Format("UPDATE {0} SET indDB=", tabella) & indDB & " WHERE ID=" & ID & " AND IDpar=" & IDpar
                .ExecuteNonQuery()
            Catch ex As Exception
                .CommandText = String.Format("ALTER TABLE {0} ADD indDB INT DEFAULT 0", tabella)
                .ExecuteNonQuery()
                .CommandText = String.Format("UPDATE {0} SET indDB=0", tabella)
                .ExecuteNonQuery()
                .CommandText = String.Format("UPDATE {0} SET indDB=", tabella) & indDB & " WHERE ID=" & ID & " AND IDpar=" & IDpar
                .ExecuteNonQuery()
            End Try
        End With
        ' The outer surface, read back by Apri through SupEst; white means no colour chosen.
        ZenvozoIO.UpdateCampo(cnn, tabella, "alpha", "DOUBLE", "0.6", SupEst.Alpha, ID, "IDpar", IDpar)
        ZenvozoIO.UpdateCampo(cnn, tabella, "colR", "BYTE", 255, SupEst.Colore.R, ID, "IDpar", IDpar)
        ZenvozoIO.UpdateCampo(cnn, tabella, "colG", "BYTE", 255, SupEst.Colore.G, ID, "IDpar", IDpar)
        ZenvozoIO.UpdateCampo(cnn, tabella, "colB", "BYTE", 255, SupEst.Colore.B, ID, "IDpar", IDpar)
    End Sub
    Public Overrides Sub Salva(cnn As SQLite.SQLiteConnection, tabella As String, tabellaMat As String, ID As Integer, IDpar As Integer)
        MyBase.Salva(cnn, tabella, tabellaMat, ID, IDpar)

        With New SQLite.SQLiteCommand(cnn)
            Try
                .CommandText = String.Format("UPDATE {0} SET ChiInt=", tabella) & VirgPunto(mChiInt.ToString) & " WHERE ID=" & ID & " AND IDpar=" & IDpar
                .ExecuteNonQuery()
            Catch ex As Exception
                Try
                    .CommandText = String.Format("ALTER TABLE {0} ADD ChiInt DOUBLE DEFAULT 0", tabella)
                    .ExecuteNonQuery()
                    .CommandText = String.Format("UPDATE {0} SET ChiInt=0", tabella)
                    .ExecuteNonQuery()
                    .CommandText = String.Format("UPDATE {0} SET ChiInt=", tabella) & VirgPunto(mChiInt.ToString) & " WHERE ID=" & ID & " AND IDpar=" & IDpar
                    .ExecuteNonQuery()
                Catch

                End Try
            End Try
            Try
                .CommandText = String.Format("UPDATE {0} SET ChiEst=", tabella) & VirgPunto(mChiEst.ToString) & " WHERE ID=" & ID & " AND IDpar=" & IDpar
                .ExecuteNonQuery()
            Catch
                Try
                    .CommandText = String.Format("ALTER TABLE {0} ADD ChiEst DOUBLE DEFAULT 0", tabella)
                    .ExecuteNonQuery()
                    .CommandText = String.Format("UPDATE {0} SET ChiEst=0", tabella)
                    .ExecuteNonQuery()
                    .CommandText = String.Format("UPDATE {0} SET ChiEst=", tabella) & VirgPunto(mChiEst.ToString) & " WHERE ID=" & ID & " AND IDpar=" & IDpar
                    .ExecuteNonQuery()
                Catch

                End Try
            End Try
            Try
                .CommandText = String.Format("UPDATE {0} SET tipoDato=", tabella) & tipoDato & " WHERE ID=" & ID & " AND IDpar=" & IDpar
                .ExecuteNonQuery()
            Catch ex As Exception
                .CommandText = String.Format("ALTER TABLE {0} ADD tipoDato TINYINT DEFAULT 0", tabella)
                .ExecuteNonQuery()
                .CommandText = String.Format("UPDATE {0} SET tipoDato=0", tabella)
                .ExecuteNonQuery()
                .CommandText = String.Format("UPDATE {0} SET tipoDato=", tabella) & tipoDato & " WHERE ID=" & ID & " AND IDpar=" & IDpar
                .ExecuteNonQuery()
            End Try
            Try
                .CommandText = String.Format("UPDATE {0} SET bChius=", tabella) & bChius & " WHERE ID=" & ID & " AND IDpar=" & IDpar
                .ExecuteNonQuery()
            Catch ex As Exception
                .CommandText = String.Format("ALTER TABLE {0} ADD bChius TINYINT DEFAULT 0", tabella)
                .ExecuteNonQuery()
                .CommandText = String.Format("UPDATE {0} SET bChius=0", tabella)
                .ExecuteNonQuery()
                .CommandText = String.Format("UPDATE {0} SET bChius=", tabella) & bChius & " WHERE ID=" & ID & " AND IDpar=" & IDpar
                .ExecuteNonQuery()
            End Try

            Try
                .CommandText = String.Format("UPDATE {0} SET tipoInv=", tabella) & tipoInv & " WHERE ID=" & ID & " AND IDpar=" & IDpar
                .ExecuteNonQuery()
            Catch ex As Exception
                .CommandText = String.Format("ALTER TABLE {0} ADD tipoInv TINYINT DEFAULT 0", tabella)
                .ExecuteNonQuery()
                .CommandText = String.Format("UPDATE {0} SET tipoInv=0", tabella)
                .ExecuteNonQuery()
                .CommandText = String.Format("UPDATE {0} SET tipoInv=", tabella) & tipoInv & " WHERE ID=" & ID & " AND IDpar=" & IDpar
                .ExecuteNonQuery()
            End Try
            Try
                .CommandText = String.Format("UPDATE {0} SET posIso=", tabella) & posIso & " WHERE ID=" & ID & " AND IDpar=" & IDpar
                .ExecuteNonQuery()
            Catch ex As Exception
                .CommandText = String.Format("ALTER TABLE {0} ADD posIso TINYINT DEFAULT 0", tabella)
                .ExecuteNonQuery()
                .CommandText = String.Format("UPDATE {0} SET posIso=0", tabella)
                .ExecuteNonQuery()
                .CommandText = String.Format("UPDATE {0} SET posIso=", tabella) & posIso & " WHERE ID=" & ID & " AND IDpar=" & IDpar
                .ExecuteNonQuery()
            End Try

            Try
                .CommandText = String.Format("UPDATE {0} SET spessIso=", tabella) & VirgPunto(spessIso.ToString) & " WHERE ID=" & ID & " AND IDpar=" & IDpar
                .ExecuteNonQuery()
            Catch ex As Exception
                .CommandText = String.Format("ALTER TABLE {0} ADD spessIso DOUBLE DEFAULT 0", tabella)
                .ExecuteNonQuery()
                .CommandText = String.Format("UPDATE {0} SET spessIso=0", tabella)
                .ExecuteNonQuery()
                .CommandText = String.Format("UPDATE {0} SET spessIso=", tabella) & VirgPunto(spessIso.ToString) & " WHERE ID=" & ID & " AND IDpar=" & IDpar
                .ExecuteNonQuery()
            End Try

            Try
                .CommandText = String.Format("UPDATE {0} SET UanteOp=", tabella) & VirgPunto(UanteOp.ToString) & " WHERE ID=" & ID & " AND IDpar=" & IDpar
                .ExecuteNonQuery()
            Catch ex As Exception
                .CommandText = String.Format("ALTER TABLE {0} ADD UanteOp DOUBLE DEFAULT 0", tabella)
                .ExecuteNonQuery()
                .CommandText = String.Format("UPDATE {0} SET UanteOp=0", tabella)
                .ExecuteNonQuery()
                .CommandText = String.Format("UPDATE {0} SET UanteOp=", tabella) & VirgPunto(UanteOp.ToString) & " WHERE ID=" & ID & " AND IDpar=" & IDpar
                .ExecuteNonQuery()
            End Try
            Try
                .Parameters.AddWithValue("@isolante", If(isolante, ""))
                .CommandText = String.Format("UPDATE {0} SET isolante=@isolante", tabella) & " WHERE ID=" & ID & " AND IDpar=" & IDpar
                .ExecuteNonQuery()
            Catch ex As Exception
                .Parameters.Clear()
                .CommandText = String.Format("ALTER TABLE {0} ADD isolante TEXT", tabella)
                .ExecuteNonQuery()
                .Parameters.AddWithValue("@isolante", If(isolante, ""))
                .CommandText = String.Format("UPDATE {0} SET isolante=@isolante", tabella) & " WHERE ID=" & ID & " AND IDpar=" & IDpar
                .ExecuteNonQuery()
            End Try
            ' Cleared so the @isolante parameter does not ride along on the indDB statements.
            .Parameters.Clear()
            Try
                .CommandText = String.Format("UPDATE {0} SET indDB=", tabella) & indDB & " WHERE ID=" & ID & " AND IDpar=" & IDpar
                .ExecuteNonQuery()
            Catch ex As Exception
                .CommandText = String.Format("ALTER TABLE {0} ADD indDB INT DEFAULT 0", tabella)
                .ExecuteNonQuery()
                .CommandText = String.Format("UPDATE {0} SET indDB=0", tabella)
                .ExecuteNonQuery()
                .CommandText = String.Format("UPDATE {0} SET indDB=", tabella) & indDB & " WHERE ID=" & ID & " AND IDpar=" & IDpar
                .ExecuteNonQuery()
            End Try
        End With
        ' The outer surface, read back by Apri through SupEst; white means no colour chosen.
        ZenvozoIO.UpdateCampo(cnn, tabella, "alpha", "DOUBLE", "0.6", SupEst.Alpha, ID, "IDpar", IDpar)
        ZenvozoIO.UpdateCampo(cnn, tabella, "colR", "BYTE", 255, SupEst.Colore.R, ID, "IDpar", IDpar)
        ZenvozoIO.UpdateCampo(cnn, tabella, "colG", "BYTE", 255, SupEst.Colore.G, ID, "IDpar", IDpar)
        ZenvozoIO.UpdateCampo(cnn, tabella, "colB", "BYTE", 255, SupEst.Colore.B, ID, "IDpar", IDpar)
    End Sub

    ''' <summary>
    ''' Only slots with area above 0 are written, and each one also saves its shading through
    ''' Ombre.Salva with the slot index. A slot now at 0 leaves its stored row as it was. Rows are
    ''' only updated, never inserted, so the parOrient row for the ID and orientation must already
    ''' exist; exceptions are not caught.
    ''' </summary>
    Public Overrides Sub SalvaOrient(cnn As OleDb.OleDbConnection, ID As Integer)
        With New OleDb.OleDbCommand("", cnn)
            For i = 0 To 8
                If mAreeOrient(i) > 0 Then
                    Ombre.Salva(cnn, ID, i)
                    .CommandText = "UPDATE parOrient SET area=" & VirgPunto(mAreeOrient(i).ToString) & " WHERE IDpar=" & ID & " AND orient=" & i
                    .ExecuteNonQuery()
                End If
            Next
        End With
    End Sub
    Public Overrides Sub SalvaOrient(cnn As SQLite.SQLiteConnection, ID As Integer)
        ' Shading is saved in one Ombre.Salva call. All nine slots are then written, zeros
        ' included, so an orientation cleared in memory is stored as 0 here, unlike the OleDb
        ' overload. Only existing parOrient rows are updated.
        Ombre.Salva(cnn, ID)
        With New SQLite.SQLiteCommand(cnn)
            For i = 0 To 8
                .CommandText = "UPDATE parOrient SET area=" & VirgPunto(mAreeOrient(i).ToString) & " WHERE IDpar=" & ID & " AND orient=" & i
                .ExecuteNonQuery()
            Next
        End With
    End Sub


End Class
