' Models a wall-like envelope element as an ordered list of material layers plus stored totals for
' area, thickness, surface mass and orientation, and moves it between objects, database tables and
' drawings. Loading runs Apri on the element row, then ApriParMat for the layer rows ordered by
' nr, then CalcMassaSup, after which positive stored totals override the recomputed sums. Saving
' mirrors this: it inserts the element row, updates each numeric column separately and writes each
' layer with nr equal to its list index plus one. Both the OleDb and SQLite paths adapt older
' schemas on failure by adding or renaming columns and tables and retrying. The drawing methods
' share one geometry: the frame inside the ZenvozoCostanti margins is split among layers in
' proportion to thickness, and EvidenziaStrato, PointToIndex, DisegnaStrato and ScriviGraf
' reproduce that split to highlight, hit-test, preview and number layers.
Imports System.Data.SQLite
Imports System.Data.OleDb

Public Class ClsPareteBase
    Inherits ClsInvolucro

    ''' <summary>
    ''' Stored total area of the element; it is never derived from the layers, only read from the
    ''' row, set through Area and copied by Clone.
    ''' </summary>
    Protected mArea As Double
    ''' <summary>
    ''' Total thickness. CalcMassaSup resets it to the sum of the layer thicknesses, and the drawing
    ''' code divides by it through Spess, so it has to be nonzero whenever layers are drawn.
    ''' </summary>
    Protected mSpess As Double
    ''' <summary>
    ''' Surface mass total, with the same lifecycle as mSpess: CalcMassaSup sums it from the layers,
    ''' but after loading a positive value read from the row wins.
    ''' </summary>
    Protected mMassaSup As Double
    ''' <summary>
    ''' Orientation code compared against OrientazInvolucro members; 1 is also the value Apri falls
    ''' back to when the row has no usable orient column.
    ''' </summary>
    Protected mOrient As Integer = 1
    ''' <summary>
    ''' Layers in drawing and saving order: index 0 is drawn first and saved with nr 1, and loading
    ''' refills the list ordered by nr, so the order survives a round trip.
    ''' </summary>
    Public Property materiali As New List(Of ClsMateriale)

    ''' <summary>
    ''' Builds an independent copy in which the layers are cloned one by one, so edits to the copy's
    ''' layers do not reach this object. CalcMassaSup runs only to fill the totals from the new
    ''' layers, and the copied fields then overwrite them, so the copy keeps this object's stored
    ''' totals even when they differ from the layer sums.
    ''' </summary>
    Public Overridable Function Clone() As ClsPareteBase

        Dim nuova As New ClsPareteBase With {
            .Descr = Me.Descr,
            .mOrient = Me.mOrient}

        For Each lay In materiali
            nuova.materiali.Add(lay.Clone)
        Next
        ' Skipped for an empty list, where the totals would only be zeroed before being
        ' overwritten below.
        If materiali.Any Then
            nuova.CalcMassaSup()
        End If
        nuova.mSpess = mSpess
        nuova.mMassaSup = mMassaSup
        nuova.mArea = mArea
        Return nuova

    End Function


    ''' <summary>
    ''' Reverses the layer order in place, e.g. layers A, B, C become C, B, A. The totals are
    ''' unaffected because sums do not depend on order.
    ''' </summary>
    Public Sub InvertiEstInt()
        ' The snapshot is needed because the loop writes into materiali while reading from the far
        ' end. Reading from the live list would pick up layers already overwritten: with three
        ' layers, the first pass puts C at position 0, which would lose A before it could be moved
        ' to position 2.
        Dim temp As ClsPareteBase = Me.Clone

        For intUlt = materiali.Count - 1 To 0 Step -1

            ' The target index mirrors intUlt: with Count 3, intUlt values 2, 1, 0 write positions
            ' 0, 1, 2. Each layer is cloned again, so the list holds fresh instances rather than
            ' the snapshot's.
            materiali(materiali.Count - 1 - intUlt) = temp.materiali(intUlt).Clone

        Next

    End Sub

    ''' <summary>
    ''' Recomputes mSpess and mMassaSup as plain sums over the layers' Spess and MassaSup; an empty
    ''' list leaves both at 0. It overwrites any stored totals, which is why Apri saves them first
    ''' and restores the positive ones afterwards.
    ''' </summary>
    Public Overridable Sub CalcMassaSup()

        mSpess = 0
        mMassaSup = 0
        Dim Mtr As ClsMateriale
        For i = 0 To materiali.Count - 1

            Mtr = materiali(i)
            mSpess += Mtr.Spess
            mMassaSup += Mtr.MassaSup

        Next
    End Sub

    ''' <summary>
    ''' The four properties are plain accessors over the protected fields. Setting Spess or MassaSup
    ''' does not touch the layers, and the next CalcMassaSup call replaces the value.
    ''' </summary>
    Public Overridable Property Area As Double
        Get
            Return mArea
        End Get
        Set(value As Double)
            mArea = value
        End Set
    End Property
    Public Overridable Property Spess As Double
        Get
            Return mSpess
        End Get
        Set(value As Double)
            mSpess = value
        End Set
    End Property

    Public Overridable Property MassaSup As Double
        Get
            Return mMassaSup
        End Get
        Set(value As Double)
            mMassaSup = value
        End Set
    End Property

    Public Overridable Property Orient As Integer
        Get
            Return mOrient
        End Get
        Set(value As Integer)
            mOrient = value
        End Set
    End Property


    ''' <summary>
    ''' Has no body at this level, so calling it on a plain ClsPareteBase adds nothing to the
    ''' section.
    ''' </summary>
    Public Overridable Sub ScriviPar(ByRef sec As MigraDoc.DocumentObjectModel.Section _
                                     , nrCalc As Integer, Optional nrImg As Integer = 0)

    End Sub


    ''' <summary>
    ''' Loads one element row through OleDb and, when tabellaMat ends with Mat, its layers. The
    ''' filter uses whichever of ID and IDpar is positive: ID 0 and IDpar 7 give WHERE IDpar=7,
    ''' while ID 5 and IDpar 7 give WHERE ID=5 AND IDpar=7. The optional category goes in as a
    ''' positional ? parameter.
    ''' </summary>
    Overridable Overloads Sub Apri(cnn As OleDbConnection _
                                   , tabella As String _
                                   , tabellaMat$ _
                                   , ID As Integer _
                                   , IDpar As Integer _
                                   , Optional ct As String = "")

        Dim cm As New OleDbCommand()
        Dim DR As OleDbDataReader
        Dim Cmd = String.Format("SELECT * FROM {0} WHERE", tabella)

        If ID > 0 Then
            Cmd += String.Format(" ID={0}", ID)
            ' Here ID is already positive, so the product is positive only when IDpar is too, and
            ' AND is added only when the IDpar clause will follow.
            If ID * IDpar > 0 Then Cmd += " AND"
        End If
        If IDpar > 0 Then
            Cmd += String.Format(" IDpar={0}", IDpar)
        End If
        If Not String.IsNullOrEmpty(ct) Then
            ' The category is appended with AND, which relies on at least one key clause having
            ' been written before it.
            Cmd += " AND cat=?"
            cm.Parameters.AddWithValue("cat", ct)
        End If

        cm.Connection = cnn
        cm.CommandText = Cmd


        DR = cm.ExecuteReader
        ' Only the first matching row is read; any further rows are ignored.
        If DR.HasRows Then
            DR.Read()
            ' Calls the IDataReader overload, which fills Descr and the stored totals from the
            ' current row.
            Apri(DR)
            ' The reader is closed before ApriParMat opens another one on the same connection.
            DR.Close()
            ' The stored totals are kept aside because CalcMassaSup below replaces them with the
            ' layer sums. Afterwards a positive stored value wins and a zero one leaves the sum:
            ' stored spess 0.30 with layers summing to 0.28 ends as 0.30, and stored 0 ends as
            ' 0.28.
            Dim tempSpess = mSpess
            Dim tempMassa = mMassaSup

            If tabellaMat.EndsWith("Mat") Then
                ApriParMat(cnn, tabellaMat, ID, IDpar)
                CalcMassaSup()
            End If

            'rev.387
            If tempSpess > 0 Then mSpess = tempSpess
            If tempMassa > 0 Then mMassaSup = tempMassa
            'End rev.387
        Else
            ' No row found: the object keeps whatever values it had before the call.
            DR.Close()
        End If

    End Sub

    Overridable Overloads Sub Apri(cnn As SQLiteConnection _
                                   , tabella As String _
                                   , tabellaMat$ _
                                   , ID As Integer _
                                   , IDpar As Integer _
                                   , Optional ct As String = "")

        Dim cm As New SQLiteCommand()
        Dim DR As SQLiteDataReader
        Dim Cmd = String.Format("SELECT * FROM {0} WHERE", tabella)

        If ID > 0 Then
            Cmd += String.Format(" ID={0}", ID)
            If ID * IDpar > 0 Then Cmd += " AND"
        End If
        If IDpar > 0 Then
            Cmd += String.Format(" IDpar={0}", IDpar)
        End If
        If Not String.IsNullOrEmpty(ct) Then
            Cmd += " AND cat=@cat"
            cm.Parameters.AddWithValue("@cat", ct)
        End If

        cm.Connection = cnn
        cm.CommandText = Cmd

        'Rev.381 si potrebbe adattare anche qui, ma si veda senza preoccuparsi
#Disable Warning BC42104 ' Variabile 'ex' assegnata a un altro valore prima che venga utilizzato il suo valore precedente. Indicare se un valore viene utilizzato prima che ne venga assegnato un altro.
#Disable Warning BC42105 ' La funzione non restituisce un valore su tutti i percorsi di codice. Si sta forse perdendo un'istruzione Return?
        Try
            DR = cm.ExecuteReader
        Catch ex As Exception
            ' The retry rewrites the ID filter to IDfin, for tables whose key column has that
            ' name. IDpar= does not contain ID=, so that clause is untouched. A second failure
            ' propagates to the caller.
            cm.CommandText = Cmd.Replace("ID=", "IDfin=")
            DR = cm.ExecuteReader
        End Try
#Enable Warning BC42104 ' Variabile 'ex' assegnata a un altro valore prima che venga utilizzato il suo valore precedente. Indicare se un valore viene utilizzato prima che ne venga assegnato un altro.
#Enable Warning BC42105 ' La funzione non restituisce un valore su tutti i percorsi di codice. Si sta forse perdendo un'istruzione Return?

        If DR.HasRows Then
            DR.Read()
            Apri(DR)
            DR.Close()
            ' Same restore of positive stored totals as in the OleDb path.
            Dim tempSpess = mSpess
            Dim tempMassa = mMassaSup

            If tabellaMat.EndsWith("Mat") Then
                ApriParMat(cnn, tabellaMat, ID, IDpar)
                CalcMassaSup()
            End If

            'rev.387
            If tempSpess > 0 Then mSpess = tempSpess
            If tempMassa > 0 Then mMassaSup = tempMassa
            'End rev.387
        Else
            DR.Close()
        End If

    End Sub

    ''' <summary>
    ''' Reads the element's own columns from the current row. descr is required. Each numeric column
    ''' sits in its own Try, so a missing column or a value that cannot convert leaves that field
    ''' unchanged, except orient, which falls back to 1.
    ''' </summary>
    Overrides Sub Apri(DR As IDataReader)

        Descr = DR("descr").ToString
        Try
            mArea = DR("area")
        Catch
        End Try
        Try
            mSpess = DR("spess")
        Catch
        End Try

        Try
            mMassaSup = DR("massaSup")
        Catch
        End Try
        Try
            mOrient = DR("orient")
        Catch
            mOrient = 1
        End Try

    End Sub

    ''' <summary>
    ''' Replaces materiali with the layer rows matching ID and IDpar, so list position follows the
    ''' saved layer number. Unlike Apri, no category filter is applied.
    ''' </summary>
    Overridable Overloads Sub ApriParMat(cnn As OleDbConnection _
                                         , tabella$ _
                                         , ID As Integer _
                                         , IDpar As Integer)

        Dim cm As New OleDbCommand()
        Dim DR As OleDbDataReader
        Dim Cmd$ = String.Format("SELECT * FROM {0} WHERE", tabella)

        If ID > 0 Then
            Cmd += String.Format(" ID={0}", ID)
            If ID * IDpar > 0 Then Cmd += " AND "
        End If
        If IDpar > 0 Then
            Cmd += String.Format(" IDpar={0}", IDpar)
        End If
        ' Ordering by nr is what makes index i correspond to the layer saved with nr i+1.
        Cmd += " ORDER BY nr"

        cm.Connection = cnn
        cm.CommandText = Cmd

        ' Makes up to three attempts. The first uses the given name. The second uses the same
        ' query with pannelliMat and paretiMat replaced by pannMat and parMat. The third puts
        ' IDfin in place of ID= and changes only pannelliMat. If the last attempt fails, the
        ' exception reaches the caller.
        Try
            DR = cm.ExecuteReader
        Catch ex As Exception
            Try
                cm.CommandText = Cmd.Replace("pannelliMat", "pannMat").Replace("paretiMat", "parMat")
                DR = cm.ExecuteReader
            Catch
                cm.CommandText = Cmd.Replace("ID=", "IDfin=").Replace("pannelliMat", "pannMat")
                DR = cm.ExecuteReader
            End Try
        End Try

        ' Cleared only after a reader has been obtained, so if every attempt fails the previous
        ' layers stay in place.
        materiali.Clear()
        Dim Mtr As ClsMateriale
        While DR.Read
            Mtr = New ClsMateriale
            Mtr.Apri(DR)
            ' Extra per-layer data lives in other tables keyed by ID, IDpar and the layer's nr. It
            ' is read only when the layer's own fields say it exists, and it is read while this
            ' reader is still open on the same connection.
            If Mtr.CarDina.Bdina > 0 Then
                '1- lettura dati Dinamici
                Mtr.CarDina.Apri(cnn, ID, IDpar, DR("nr"))
            End If
            If Mtr.DatiSost.TipoUnitDich > 0 Then
                Mtr.DatiSost.Apri(cnn, ID, IDpar, DR("nr"))
            End If

            materiali.Add(Mtr)
        End While
        DR.Close()

    End Sub

    ''' <summary>
    ''' SQLite counterpart; unlike the OleDb one it is Protected, and it makes a single retry that
    ''' switches to IDfin and to pannMat.
    ''' </summary>
    Protected Overridable Overloads Sub ApriParMat(cnn As SQLiteConnection _
                                         , tabella As String _
                                         , ID As Integer _
                                         , IDpar As Integer)

        Dim cm As New SQLiteCommand()
        Dim DR As SQLiteDataReader
        Dim Cmd = String.Format("SELECT * FROM {0} WHERE", tabella)

        If ID > 0 Then
            Cmd += String.Format(" ID={0}", ID)
            If ID * IDpar > 0 Then Cmd += " AND "
        End If
        If IDpar > 0 Then
            Cmd += String.Format(" IDpar={0}", IDpar)
        End If
        Cmd += " ORDER BY nr"

        cm.Connection = cnn
        cm.CommandText = Cmd
        Try
            DR = cm.ExecuteReader
        Catch ex As Exception
            cm.CommandText = Cmd.Replace("ID=", "IDfin=").Replace("pannelliMat", "pannMat")
            DR = cm.ExecuteReader
        End Try

        materiali.Clear()
        Dim Mtr As ClsMateriale
        While DR.Read
            Mtr = New ClsMateriale
            Mtr.Apri(DR)
            If Mtr.CarDina.Bdina > 0 Then
                '1- lettura dati Dinamici
                Mtr.CarDina.Apri(cnn, ID, IDpar, DR("nr"))
            End If
            If Mtr.DatiSost.TipoUnitDich > 0 Then
                Mtr.DatiSost.Apri(cnn, ID, IDpar, DR("nr"))
            End If

            materiali.Add(Mtr)
        End While
        DR.Close()

    End Sub

    ''' <summary>
    ''' Writes the element row and then its layers through OleDb. The row is first inserted with
    ''' only ID, IDpar and descr. Each numeric column is then set by its own UPDATE keyed on ID and
    ''' IDpar, so an older table lacking one column can be extended and retried without affecting
    ''' the others. Existing rows are not removed here.
    ''' </summary>
    Overridable Overloads Sub Salva(cnn As OleDbConnection, tabella As String, tabellaMat As String, ID As Integer, IDpar As Integer)

        Dim Cm As New OleDbCommand("", cnn)

        ' descr passes through Apo2 before being quoted into the SQL text; the keys are integers.
        Cm.CommandText = String.Format("INSERT INTO {0} (ID, IDpar, descr) VALUES ({1}, {2},'{3}')",
                                       tabella,
                                       ID,
                                       IDpar,
                                       Apo2(Descr))
        Try
            '2-tento Insert
            Cm.ExecuteNonQuery()

        Catch ex As Exception

            ' Matching the provider's message text decides between creating both tables and
            ' patching an existing one; a message with any other wording takes the patch branch.
            If ex.Message Like "*Impossibile trovare la tabella*" Then
                CreaTab(cnn, tabella)
            Else
                ' Each ALTER has its own Try, so a column that already exists only makes that step
                ' fail. The UPDATE that follows sets the new key column to 0 on every existing
                ' row.
                Dim cmdTemp As New OleDbCommand("", cnn)
                Try
                    cmdTemp.CommandText = String.Format("ALTER TABLE {0} ADD IDpar INTEGER DEFAULT 0", tabella)
                    cmdTemp.ExecuteNonQuery()
                    cmdTemp.CommandText = String.Format("UPDATE {0} SET IDpar=0", tabella)
                    cmdTemp.ExecuteNonQuery()
                Catch

                End Try
                Try
                    cmdTemp.CommandText = String.Format("ALTER TABLE {0} ADD ID INTEGER DEFAULT 0", tabella)
                    cmdTemp.ExecuteNonQuery()
                    cmdTemp.CommandText = String.Format("UPDATE {0} SET ID=0", tabella)
                    cmdTemp.ExecuteNonQuery()
                Catch

                End Try
            End If
            ' The insert is repeated once; if it fails again, the exception leaves the method.
            Cm.ExecuteNonQuery()

        End Try

        Try
            ' Numbers are converted with ToString and passed through VirgPunto before going into
            ' the SQL text.
            Cm.CommandText = String.Format("UPDATE {0} SET massaSup={1} WHERE ID={2} AND IDpar={3}",
                                       tabella,
                                           VirgPunto(mMassaSup.ToString),
                                           ID,
                                           IDpar)
            Cm.ExecuteNonQuery()

        Catch
            ' The fallback adds the column, zeroes it for all rows, then repeats the UPDATE for
            ' this row; a failure here is not caught.
            Cm.CommandText = String.Format("ALTER TABLE {0} ADD massaSup DOUBLE DEFAULT 0", tabella)
            Cm.ExecuteNonQuery()
            Cm.CommandText = String.Format("UPDATE {0} SET massaSup=0", tabella)
            Cm.ExecuteNonQuery()
            Cm.CommandText = String.Format("UPDATE {0} SET massaSup={1} WHERE ID={2} AND IDpar={3}",
                                       tabella,
                                            VirgPunto(mMassaSup.ToString),
                                           ID,
                                           IDpar)
            Cm.ExecuteNonQuery()

        End Try

        Try
            Cm.CommandText = String.Format("UPDATE {0} SET spess={1} WHERE ID={2} AND IDpar={3}",
                                       tabella,
                                           VirgPunto(mSpess.ToString),
                                           ID,
                                           IDpar)
            Cm.ExecuteNonQuery()

        Catch
            Cm.CommandText = String.Format("ALTER TABLE {0} ADD spess DOUBLE DEFAULT 0", tabella)
            Cm.ExecuteNonQuery()
            Cm.CommandText = String.Format("UPDATE {0} SET spess=0", tabella)
            Cm.ExecuteNonQuery()
            Cm.CommandText = String.Format("UPDATE {0} SET spess={1} WHERE ID={2} AND IDpar={3}",
                                       tabella,
                                           VirgPunto(mSpess.ToString),
                                           ID,
                                           IDpar)
            Cm.ExecuteNonQuery()

        End Try

        Try
            Cm.CommandText = String.Format("UPDATE {0} SET area={1} WHERE ID={2} AND IDpar={3}",
                                       tabella,
                                           VirgPunto(mArea.ToString),
                                           ID,
                                           IDpar)
            Cm.ExecuteNonQuery()

        Catch
            ' Unlike the other columns, every step of the area fallback is wrapped, so failing to
            ' add area never stops the save.
            Try
                Cm.CommandText = String.Format("ALTER TABLE {0} ADD area DOUBLE DEFAULT 0", tabella)
                Cm.ExecuteNonQuery()
                Cm.CommandText = String.Format("UPDATE {0} SET area=0", tabella)
                Cm.ExecuteNonQuery()
                Cm.CommandText = String.Format("UPDATE {0} SET area={1} WHERE ID={2} AND IDpar={3}",
                                       tabella,
                                               VirgPunto(mArea.ToString),
                                               ID,
                                               IDpar)
                Cm.ExecuteNonQuery()
            Catch

            End Try
        End Try
        Try
            ' orient is an integer and is written without conversion; its fallback column defaults
            ' to 1, matching the field's default.
            Cm.CommandText = String.Format("UPDATE {0} SET orient={1} WHERE ID={2} AND IDpar={3}",
                                       tabella,
                                           mOrient,
                                           ID,
                                           IDpar)
            Cm.ExecuteNonQuery()

        Catch
            Cm.CommandText = String.Format("ALTER TABLE {0} ADD orient INTEGER DEFAULT 1", tabella)
            Cm.ExecuteNonQuery()
            Cm.CommandText = String.Format("UPDATE {0} SET orient=1", tabella)
            Cm.ExecuteNonQuery()
            Cm.CommandText = String.Format("UPDATE {0} SET orient={1} WHERE ID={2} AND IDpar={3}",
                                       tabella,
                                           mOrient,
                                           ID,
                                           IDpar)
            Cm.ExecuteNonQuery()

        End Try

        ' Layers are written only when tabellaMat ends with Mat, each with nr equal to its index
        ' plus one, so three layers get nr 1, 2, 3. ApriParMat's ORDER BY nr reads that numbering
        ' back.
        If tabellaMat.EndsWith("Mat") Then

            '2- salvataggio Materiali
            Dim nMat = materiali.Count - 1
            For iMat = 0 To nMat
                materiali(iMat).Salva(cnn, tabellaMat, ID, IDpar, iMat + 1)
            Next
        End If

    End Sub

    ''' <summary>
    ''' SQLite version of the same save. The schema repairs differ: the key column may be renamed
    ''' from IDfin instead of added, and area may be renamed from areaTot.
    ''' </summary>
    Overridable Overloads Sub Salva(cnn As SQLiteConnection, tabella As String, tabellaMat As String, ID As Integer, IDpar As Integer)

        Dim Cm As New SQLiteCommand(cnn)

        Cm.CommandText = String.Format("INSERT INTO {0} (ID, IDpar, descr) VALUES ({1}, {2}, '{3}')",
                                       tabella,
                                       ID,
                                       IDpar,
                                       Apo2(Descr))
        Try
            '2-tento Insert
            Cm.ExecuteNonQuery()

        Catch ex As Exception

            ' Matches SQLite's missing-table message; any other insert failure is treated as an
            ' older schema.
            If ex.Message Like "*no such table*" Then
                CreaTab(cnn, tabella)
            Else
                Dim cmdTemp As New SQLiteCommand("", cnn)
                Try
                    cmdTemp.CommandText = String.Format("ALTER TABLE {0} ADD IDpar INTEGER DEFAULT 0", tabella)
                    cmdTemp.ExecuteNonQuery()
                Catch

                End Try
                Try
                    ' Renaming IDfin keeps the existing key values, and adding ID is tried only
                    ' when there is no IDfin to rename. No UPDATE follows, so existing rows take
                    ' the DEFAULT of any added column.
                    cmdTemp.CommandText = String.Format("ALTER TABLE {0} RENAME IDfin TO ID", tabella)
                    cmdTemp.ExecuteNonQuery()
                Catch
                    Try
                        cmdTemp.CommandText = String.Format("ALTER TABLE {0} ADD ID INTEGER DEFAULT 0", tabella)
                        cmdTemp.ExecuteNonQuery()
                    Catch

                    End Try
                End Try
            End If
            Cm.ExecuteNonQuery()

        End Try

        Try
            Cm.CommandText = String.Format("UPDATE {0} SET massaSup={1} WHERE ID={2} AND IDpar={3}",
                                           tabella,
                                               VirgPunto(mMassaSup.ToString),
                                               ID,
                                               IDpar)
            Cm.ExecuteNonQuery()

        Catch
            Cm.CommandText = String.Format("ALTER TABLE {0} ADD massaSup DOUBLE DEFAULT 0", tabella)
            Cm.ExecuteNonQuery()
            Cm.CommandText = String.Format("UPDATE {0} SET massaSup=0", tabella)
            Cm.ExecuteNonQuery()
            Cm.CommandText = String.Format("UPDATE {0} SET massaSup={1} WHERE ID={2} AND IDpar={3}",
                                           tabella,
                                                VirgPunto(mMassaSup.ToString),
                                               ID,
                                               IDpar)
            Cm.ExecuteNonQuery()

        End Try

        Try
            Cm.CommandText = String.Format("UPDATE {0} SET spess={1} WHERE ID={2} AND IDpar={3}",
                                           tabella,
                                               VirgPunto(mSpess.ToString),
                                               ID,
                                               IDpar)
            Cm.ExecuteNonQuery()

        Catch
            Cm.CommandText = String.Format("ALTER TABLE {0} ADD spess DOUBLE DEFAULT 0", tabella)
            Cm.ExecuteNonQuery()
            Cm.CommandText = String.Format("UPDATE {0} SET spess=0", tabella)
            Cm.ExecuteNonQuery()
            Cm.CommandText = String.Format("UPDATE {0} SET spess={1} WHERE ID={2} AND IDpar={3}",
                                           tabella,
                                               VirgPunto(mSpess.ToString),
                                               ID,
                                               IDpar)
            Cm.ExecuteNonQuery()

        End Try

        Try
            Cm.CommandText = String.Format("UPDATE {0} SET area={1} WHERE ID={2} AND IDpar={3}",
                                           tabella,
                                               VirgPunto(mArea.ToString),
                                               ID,
                                               IDpar)
            Cm.ExecuteNonQuery()

        Catch
            Try
                ' When areaTot is present it is renamed, so values saved under that name become
                ' area; otherwise a new area column is added. In both cases the UPDATE is then
                ' repeated for this row.
                Cm.CommandText = String.Format("ALTER TABLE {0} RENAME areaTot TO area", tabella)
                Cm.ExecuteNonQuery()
            Catch
                Cm.CommandText = String.Format("ALTER TABLE {0} ADD area DOUBLE DEFAULT 0", tabella)
                Cm.ExecuteNonQuery()

            End Try

            'rev.427 25 02 11
            Cm.CommandText = String.Format("UPDATE {0} SET area={1} WHERE ID={2} AND IDpar={3}",
                                           tabella,
                                               VirgPunto(mArea.ToString),
                                               ID,
                                               IDpar)
            Cm.ExecuteNonQuery()
            'fine rev.427 25 02 11


        End Try

        Try
            Cm.CommandText = String.Format("UPDATE {0} SET orient={1} WHERE ID={2} AND IDpar={3}",
                                           tabella,
                                               mOrient,
                                               ID,
                                               IDpar)
            Cm.ExecuteNonQuery()

        Catch
            Cm.CommandText = String.Format("ALTER TABLE {0} ADD orient INTEGER DEFAULT 1", tabella)
            Cm.ExecuteNonQuery()
            Cm.CommandText = String.Format("UPDATE {0} SET orient=1", tabella)
            Cm.ExecuteNonQuery()
            Cm.CommandText = String.Format("UPDATE {0} SET orient={1} WHERE ID={2} AND IDpar={3}",
                                           tabella,
                                               mOrient,
                                               ID,
                                               IDpar)
            Cm.ExecuteNonQuery()

        End Try

        If tabellaMat.EndsWith("Mat") Then


            '2- salvataggio Materiali
            Dim nMat = materiali.Count - 1
            For iMat = 0 To nMat
                materiali(iMat).Salva(cnn, tabellaMat, ID, IDpar, iMat + 1)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Saves this element into the pareti archive, keyed by its description. An existing entry with
    ''' the same descr is replaced only with the user's consent: its rows are deleted and its IDpar
    ''' is reused. A new entry gets MAX(IDpar)+1. bSalva is ByRef, so the choice made here goes back
    ''' to the caller.
    ''' </summary>
    Overrides Sub Salva(cnn As System.Data.SQLite.SQLiteConnection, ByRef bSalva As ZenvozoIO.Salva)

        Dim Cmd As New SQLiteCommand(String.Format("SELECT * FROM pareti WHERE descr='{0}'",
                                                            Apo2(Me.Descr)), cnn)
        Dim DR As SQLiteDataReader
        ' The starting value 1 stays when MAX cannot be read as a number, e.g. on an empty table
        ' whose MAX is NULL, or when the table did not exist.
        Dim IDpar As Integer = 1

        'Verifica di presenza
        Try
            DR = Cmd.ExecuteReader
            If DR.HasRows Then

                '2-se presente
                If bSalva = ZenvozoIO.Salva.Sì Or bSalva = ZenvozoIO.Salva.No Then
                    Dim FS As New FrmSalvaProgToArch
                    FS.lblSalva.Text = String.Format("Elemento '{0}' già presente, sovrascrivere?", Descr)
                    FS.ShowDialog()
                    bSalva = FS.DR
                    FS = Nothing
                    If bSalva < 0 Then DR.Close() : Exit Sub
                ElseIf bSalva = ZenvozoIO.Salva.Nessuna Then
                    If MessageBox.Show(String.Format("Elemento '{0}' già presente, sovrascrivere?", Descr), "Salva", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.No Then
                        DR.Close()
                        Exit Sub
                    Else
                        bSalva = ZenvozoIO.Salva.Sì
                    End If
                ElseIf bSalva = ZenvozoIO.Salva.NoTutti Then
                    DR.Close()
                    Exit Sub
                End If
                'Ricavo IDpar
                DR.Read()
                IDpar = DR("IDpar")
                ' Only the first matching row's IDpar is used. After the reader closes, the old
                ' element row and its paretiMat layer rows are deleted by that IDpar, so the new
                ' save does not sit beside them.
                DR.Close()

                '2.1- Eliminazione >pareti
                Elimina(cnn, "pareti", "IDpar", IDpar)

            Else
                DR.Close()
                'IDpar=nuovo
                'Ricavo IDpar max
                Cmd.CommandText = "SELECT MAX(IDpar) FROM pareti"
                Try
                    ' Next free number: a MAX of 4 gives IDpar 5.
                    IDpar = CInt(Cmd.ExecuteScalar) + 1

                Catch

                End Try
                ' A fresh entry needs no question, so an unset choice becomes Sì.
                If bSalva = ZenvozoIO.Salva.Nessuna Then bSalva = ZenvozoIO.Salva.Sì

            End If
        Catch ex As Exception

            ' A missing pareti table is created together with paretiMat, and IDpar keeps 1. In
            ' every path that reaches the end, the element is then written with ID 0 and this
            ' IDpar into pareti and paretiMat.
            If ex.Message Like "*no such table*" Then
                CreaTab(cnn, "pareti")
            End If
            If bSalva = ZenvozoIO.Salva.Nessuna Then bSalva = ZenvozoIO.Salva.Sì
        End Try

        '4_Salvataggio dati parete
        Salva(cnn, "pareti", "paretiMat", 0, IDpar)

    End Sub

    ''' <summary>
    ''' Deletes the rows where the given key column equals ID, first from tabella and then from
    ''' tabella followed by Mat. A failed delete gets one repair attempt and one retry. Any failure
    ''' inside that attempt is swallowed, so the deletes never throw out of this method.
    ''' </summary>
    Overridable Sub Elimina(cnn As SQLiteConnection, tabella As String, sPrimaryKey As String, ID As Integer)
        Dim cmd As New SQLiteCommand(String.Format("DELETE FROM {0} WHERE {1}={2}", tabella, sPrimaryKey, ID), cnn)

        Try
            cmd.ExecuteNonQuery()
        Catch
            'Rev.381
            Try
                ' The repair renames IDfin to ID on pannelli specifically, whatever tabella is,
                ' then reruns the same delete.
                Dim cmdRinomina As New SQLiteCommand("ALTER TABLE pannelli RENAME IDfin TO ID", cnn)
                cmdRinomina.ExecuteNonQuery()
                cmd.ExecuteNonQuery()

            Catch

            End Try
            'fine Rev.381
        End Try

        ' Reuses the command for the layer table: Elimina(cnn, "pareti", "IDpar", 5) deletes from
        ' pareti and then from paretiMat where IDpar=5.
        cmd.CommandText = String.Format("DELETE FROM {0}Mat WHERE {1}={2}", tabella, sPrimaryKey, ID)
        Try
            cmd.ExecuteNonQuery()
        Catch
            'Rev.381
            Try
                ' Renames pannMat to pannelliMat and its IDfin column to ID before retrying; if a
                ' rename fails, the remaining steps are skipped.
                Dim cmdRinomina As New SQLiteCommand("ALTER TABLE pannMat RENAME TO pannelliMat", cnn)
                cmdRinomina.ExecuteNonQuery()
                cmdRinomina.CommandText = "ALTER TABLE pannelliMat RENAME IDfin TO ID"
                cmdRinomina.ExecuteNonQuery()
                cmd.ExecuteNonQuery()

            Catch

            End Try
            'fine Rev.381
        End Try

    End Sub

    ''' <summary>
    ''' Creates the element table and its layer table, named by appending Mat, with the columns that
    ''' Salva writes and ApriParMat reads. Nothing is caught, so if the element table already exists
    ''' the call throws before the layer table is created.
    ''' </summary>
    Overridable Sub CreaTab(cnn As OleDbConnection, tabella As String)

        Dim sCmd As String = String.Format("CREATE TABLE {0} (
        ID INTEGER DEFAULT 0,
        IDpar INTEGER DEFAULT 0,
        descr TEXT,
        orient INT DEFAULT 0,
        spess DOUBLE DEFAULT 0,
        massaSup DOUBLE DEFAULT 0,
        area DOUBLE DEFAULT 0)", tabella)

        Dim cmd As New OleDbCommand(sCmd, cnn)
        cmd.ExecuteNonQuery()

        '2-tabella Materiali
        cmd.CommandText = String.Format("CREATE TABLE {0}Mat (
        ID INTEGER DEFAULT 0,
        IDpar INTEGER DEFAULT 0,
        nr INTEGER DEFAULT 0,
        cat VARCHAR(3),
        descr TEXT,
        spess DOUBLE DEFAULT 0,
        lambda DOUBLE DEFAULT 0,
        rho DOUBLE DEFAULT 0,
        c DOUBLE DEFAULT 0,
        mu DOUBLE DEFAULT 0)", tabella)
        cmd.ExecuteNonQuery()

    End Sub

    ''' <summary>
    ''' Creates the same two tables for SQLite, with SQL text identical to the OleDb version.
    ''' </summary>
    Overridable Sub CreaTab(cnn As SQLiteConnection, tabella As String)

        Dim sCmd As String = String.Format("CREATE TABLE {0} (
        ID INTEGER DEFAULT 0,
        IDpar INTEGER DEFAULT 0,
        descr TEXT,
        orient INT DEFAULT 0,
        spess DOUBLE DEFAULT 0,
        massaSup DOUBLE DEFAULT 0,
        area DOUBLE DEFAULT 0)", tabella)

        Dim cmd As New SQLiteCommand(sCmd, cnn)
        cmd.ExecuteNonQuery()

        '2-tabella Materiali
        cmd.CommandText = String.Format("CREATE TABLE {0}Mat (
        ID INTEGER DEFAULT 0,
        IDpar INTEGER DEFAULT 0,
        nr INTEGER DEFAULT 0,
        cat VARCHAR(3),
        descr TEXT,
        spess DOUBLE DEFAULT 0,
        lambda DOUBLE DEFAULT 0,
        rho DOUBLE DEFAULT 0,
        c DOUBLE DEFAULT 0,
        mu DOUBLE DEFAULT 0)", tabella)
        cmd.ExecuteNonQuery()

    End Sub


    ''' <summary>
    ''' Renders the layers into a new bitmap, then shows it in pic, saves it as PNG to sFile, or
    ''' both. L and H of 0 take the picture box size, and an orient of 100 means using the element's
    ''' own mOrient. With no layers nothing is drawn, though pic's image has already been cleared.
    ''' </summary>
    Overridable Sub Grafico(ByRef pic As PictureBox _
                            , bNumeri As Byte _
                            , Optional ByVal sFile As String = "" _
                            , Optional L As Integer = 0 _
                            , Optional H As Integer = 0 _
                            , Optional orient As Integer = 100)

        If L = 0 Then L = pic.Width
        If H = 0 Then H = pic.Height
        If pic IsNot Nothing Then pic.Image = Nothing

        If materiali.Any Then
            Dim bmp As New Bitmap(L, H)
            Dim G As Graphics = Graphics.FromImage(bmp)

            Dim temp_orient As Integer = If(orient = 100, mOrient, orient)

            G.FillRectangle(Brushes.White, 0, 0, L, H)
            ' The outer frame is inset by the four margins, and the layers fill exactly this
            ' frame.
            G.DrawRectangle(Pens.Black, ZenvozoCostanti.MARGIN_LEFT, ZenvozoCostanti.MARGIN_TOP, L - ZenvozoCostanti.MARGIN_LEFT - ZenvozoCostanti.MARGIN_RIGHT, H - ZenvozoCostanti.MARGIN_TOP - ZenvozoCostanti.MARGIN_BOTTOM)
            Dim xi As Single = ZenvozoCostanti.MARGIN_LEFT
            Dim yi As Single = ZenvozoCostanti.MARGIN_TOP
            Dim l_disp As Single = L - ZenvozoCostanti.MARGIN_LEFT - ZenvozoCostanti.MARGIN_RIGHT
            Dim h_disp As Single = H - ZenvozoCostanti.MARGIN_TOP - ZenvozoCostanti.MARGIN_BOTTOM

            ' Recomputing the thickness first makes the layer sizes below add up to the frame,
            ' since each size is Mtr.Spess / Spess of the available length.
            CalcMassaSup()
            For Each Mtr In materiali
                Dim l_lay As Single
                Dim h_lay As Single

                ' A positive orientation splits the width and gives each layer full height;
                ' otherwise the height is split. With a 300-pixel-wide frame and layers 0.1 and
                ' 0.2, Spess is 0.3 and the widths are 100 and 200.
                If temp_orient > 0 Then
                    l_lay = Mtr.Spess * l_disp / Spess
                    h_lay = h_disp
                Else
                    l_lay = l_disp
                    h_lay = Mtr.Spess * h_disp / Spess
                End If

                ' Verticale and VerticaleFlip stack downward from the top margin. VerticaleInt
                ' places each layer at H minus the margin, minus the running offset, minus its own
                ' height, so the first layer sits lowest and later ones move upward. Codes above
                ' Verticale advance left to right.
                Select Case temp_orient
                    Case Is = OrientazInvolucro.Verticale, OrientazInvolucro.VerticaleFlip
                        'partendo dal basso
                        DisegnaMateriale(G, xi, yi, l_lay, h_lay, Mtr)
                        yi += h_lay
                    Case Is = OrientazInvolucro.VerticaleInt
                        'partendo dall'alto
                        DisegnaMateriale(G, xi, H - ZenvozoCostanti.MARGIN_TOP - yi - h_lay, l_lay, h_lay, Mtr)
                        yi += h_lay

                    Case Is > OrientazInvolucro.Verticale
                        'da destra a sinistra
                        DisegnaMateriale(G, xi, yi, l_lay, h_lay, Mtr)
                        xi += l_lay
                End Select
            Next

            ' Layer numbers are drawn only when bNumeri is exactly 1.
            If bNumeri = 1 Then
                ScriviGraf(G, L, H)
            End If

            G.Flush()

            ' The picture box gets a clone because the original bitmap is disposed a few lines
            ' below.
            If pic IsNot Nothing Then pic.Image = bmp.Clone
            If Not String.IsNullOrEmpty(sFile) Then bmp.Save(sFile, Imaging.ImageFormat.Png)

            G.Dispose()
            bmp.Dispose()


        End If

    End Sub

    ''' <summary>
    ''' Fills one layer rectangle with the colour ZenvozoGraf.Colore returns for its cat, then
    ''' outlines it in black. A layer with bUte equal to 1 gets a black backward-diagonal hatch over
    ''' that colour instead of a plain fill. Both brushes are created and disposed on every call.
    ''' </summary>
    Sub DisegnaMateriale(g As Graphics _
                         , x As Single, y As Single, larg As Single, alt As Single _
                         , mtr As ClsMateriale)
        Dim col As Drawing.Color

        col = ZenvozoGraf.Colore(mtr.cat)

        Using bs As New System.Drawing.SolidBrush(col)
            Using hb As New Drawing2D.HatchBrush(Drawing2D.HatchStyle.BackwardDiagonal, Color.Black, col)
                If mtr.bUte = 1 Then
                    g.FillRectangle(hb, x, y, larg, alt)
                Else
                    g.FillRectangle(bs, x, y, larg, alt)
                End If

                g.DrawRectangle(Pens.Black, x, y, larg, alt)
            End Using

        End Using

    End Sub
    ''' <summary>
    ''' Overlays a translucent blue box on layer indice, using the same proportional geometry as
    ''' Grafico but with the total recomputed from the layers rather than taken from Spess. An
    ''' out-of-range indice or a zero total draws nothing. For a vertical stack with frame height
    ''' 200, layers 0.1, 0.2, 0.1 and indice 1, the box starts 50 pixels below the top margin and is
    ''' 100 high.
    ''' </summary>
    Sub EvidenziaStrato(g As Graphics, indice As Integer, larghezza As Integer, altezza As Integer)
        Dim yiniz As Single
        Dim percStrato As Single

        If indice >= 0 AndAlso indice < materiali.Count Then
            Dim rectEvid As RectangleF
            yiniz = 0
            Dim spesTot As Single = materiali.Sum(Function(m) m.Spess)
            If spesTot <> 0 Then
                ' yiniz accumulates the thickness of the layers before indice; it is later scaled
                ' to pixels by h_disp / spesTot or l_disp / spesTot.
                For i = 0 To indice - 1
                    yiniz += materiali(i).Spess
                Next
                percStrato = materiali(indice).Spess / spesTot
                Select Case Orient
                    Case OrientazInvolucro.Verticale, OrientazInvolucro.VerticaleFlip
                        Dim h_disp = altezza - ZenvozoCostanti.MARGIN_TOP - ZenvozoCostanti.MARGIN_BOTTOM
                        Dim h_lay = percStrato * h_disp
                        rectEvid = New RectangleF(ZenvozoCostanti.MARGIN_LEFT _
                                                  , ZenvozoCostanti.MARGIN_TOP + yiniz * h_disp / spesTot _
                                                  , larghezza - ZenvozoCostanti.MARGIN_LEFT - ZenvozoCostanti.MARGIN_RIGHT _
                                                  , h_lay
                                                  )
                    Case OrientazInvolucro.VerticaleInt
                        'inserito 1-8-23
                        Dim h_disp = altezza - ZenvozoCostanti.MARGIN_TOP - ZenvozoCostanti.MARGIN_BOTTOM
                        Dim h_lay = percStrato * h_disp
                        ' Mirrored from the bottom margin: the box ends yiniz scaled pixels above
                        ' it.
                        rectEvid = New RectangleF(ZenvozoCostanti.MARGIN_LEFT _
                                                  , altezza - ZenvozoCostanti.MARGIN_BOTTOM - yiniz * h_disp / spesTot - h_lay _
                                                  , larghezza - ZenvozoCostanti.MARGIN_LEFT - ZenvozoCostanti.MARGIN_RIGHT _
                                                  , h_lay
                                                  )

                    ' Any other positive code is treated as side by side, so the box is offset
                    ' horizontally instead.
                    Case Is > 0
                        'inserito 30-7-23, se manca diseganava con orient verticale
                        Dim l_disp = larghezza - ZenvozoCostanti.MARGIN_LEFT - ZenvozoCostanti.MARGIN_RIGHT
                        Dim l_lay = percStrato * l_disp

                        rectEvid = New RectangleF(ZenvozoCostanti.MARGIN_LEFT + yiniz * l_disp / spesTot _
                                                  , ZenvozoCostanti.MARGIN_TOP _
                                                  , l_lay _
                                                  , altezza - ZenvozoCostanti.MARGIN_TOP - ZenvozoCostanti.MARGIN_BOTTOM
                                                  )
                End Select

                ' Alpha 50 keeps the layer beneath visible through the fill.
                Using br As New SolidBrush(Color.FromArgb(50, Color.LightSkyBlue)), pn As New Pen(Color.Blue, 2.5)
                    g.FillRectangle(br, rectEvid)
                    g.DrawRectangle(pn, rectEvid.X, rectEvid.Y, rectEvid.Width, rectEvid.Height)
                End Using

            End If
        End If
    End Sub
    ''' <summary>
    ''' Maps a point in a picture of size L by H to the layer under it, using the same proportional
    ''' split as EvidenziaStrato. It returns the layer index, or the value of
    ''' OrientazInvolucro.VerticaleInt when the point lies in the margin before the first layer. It
    ''' returns materiali.Count when no layer contains the point, and 0 when all thicknesses are
    ''' zero.
    ''' </summary>
    Function PointToIndex(pt As Point, L As Integer, H As Integer) As Integer
        Dim result As Integer

        Dim larg As Single = L - ZenvozoCostanti.MARGIN_LEFT - ZenvozoCostanti.MARGIN_RIGHT
        Dim alt As Single = H - ZenvozoCostanti.MARGIN_TOP - ZenvozoCostanti.MARGIN_BOTTOM
        Dim yiniz As Single = 0

        Dim spesTot As Double = materiali.Sum(Function(m) m.Spess)

        If spesTot = 0 Then
            result = 0
        Else

            Select Case Orient
                Case OrientazInvolucro.Verticale, OrientazInvolucro.VerticaleFlip
                    If pt.Y < ZenvozoCostanti.MARGIN_TOP Then
                        result = OrientazInvolucro.VerticaleInt
                        GoTo chiudi
                    End If
                    ' Bounds are inclusive, so a point on the line between two layers belongs to
                    ' the earlier one. For frame height 200 and layers 0.1 and 0.3, there are 500
                    ' pixels per unit: pt.Y at margin+50 returns 0 and margin+51 returns 1.
                    Dim scala_spess As Single = alt / spesTot
                    For i = 0 To materiali.Count - 1
                        Dim spess_Mtr = materiali(i).Spess * scala_spess
                        Dim y1 = ZenvozoCostanti.MARGIN_TOP + yiniz
                        Dim y2 = y1 + spess_Mtr
                        If pt.Y >= y1 AndAlso pt.Y <= y2 Then
                            result = i
                            GoTo chiudi
                        End If
                        yiniz += spess_Mtr
                    Next

                Case OrientazInvolucro.VerticaleInt
                    ' For VerticaleInt the layers are walked upward from the bottom margin, so the
                    ' leading margin test is on the bottom side.
                    If pt.Y > H - ZenvozoCostanti.MARGIN_BOTTOM Then
                        result = OrientazInvolucro.VerticaleInt
                        GoTo chiudi
                    End If
                    Dim scala_spess As Single = alt / spesTot
                    For i = 0 To materiali.Count - 1
                        Dim spess_Mtr = materiali(i).Spess * scala_spess
                        Dim y1 = H - ZenvozoCostanti.MARGIN_BOTTOM - yiniz
                        Dim y2 = y1 - spess_Mtr
                        If pt.Y >= y2 AndAlso pt.Y <= y1 Then
                            result = i
                            GoTo chiudi
                        End If
                        yiniz += spess_Mtr
                    Next

                ' Side-by-side layers are tested on X, with their widths accumulated in yiniz.
                Case Is > OrientazInvolucro.Verticale
                    If pt.X < ZenvozoCostanti.MARGIN_LEFT Then
                        result = OrientazInvolucro.VerticaleInt
                        GoTo chiudi
                    End If
                    Dim scala_spess As Single = larg / spesTot
                    For i = 0 To materiali.Count - 1
                        Dim larg_Mtr = materiali(i).Spess * scala_spess
                        Dim x1 = ZenvozoCostanti.MARGIN_LEFT + yiniz
                        Dim x2 = x1 + larg_Mtr
                        If pt.X >= x1 AndAlso pt.X <= x2 Then
                            result = i
                            GoTo chiudi
                        End If
                        yiniz += larg_Mtr
                    Next
            End Select
            ' Reached only when no case jumped to chiudi, which includes an Orient that matches no
            ' case.
            result = materiali.Count
        End If

chiudi:
        PointToIndex = result
    End Function

    ''' <summary>
    ''' Draws a single layer as a floating preview centred on (ex, ey), sized as it would be in the
    ''' full picture and outlined in blue. Stacked orientations centre it vertically on ey at a
    ''' fixed x of 10; side-by-side ones centre it horizontally on ex at a fixed y of 10. Nothing is
    ''' drawn for an out-of-range index or a zero total thickness.
    ''' </summary>
    Sub DisegnaStrato(ByRef g As Graphics, ex As Integer, ey As Integer _
                      , larghezza As Integer, altezza As Integer _
                      , indice As Integer)
        If indice >= 0 AndAlso indice < materiali.Count Then
            Dim mtr = materiali(indice)
            Dim spessStrato = mtr.Spess

            Dim largDisp = larghezza - ZenvozoCostanti.MARGIN_LEFT - ZenvozoCostanti.MARGIN_RIGHT
            Dim altDisp = altezza - ZenvozoCostanti.MARGIN_TOP - ZenvozoCostanti.MARGIN_BOTTOM
            Dim spessTot As Double = materiali.Sum(Function(m) m.Spess)

            If spessTot <> 0 Then
                ' For example, a 0.1 layer of a 0.4 total in a 200-pixel-high frame gives alt 50,
                ' drawn from ey-25 to ey+25.
                Dim percStrato = spessStrato / spessTot
                Dim larg As Single = 0
                Dim alt As Single = 0

                Dim x As Single = 0
                Dim y As Single = 0
                Select Case Orient
                    Case OrientazInvolucro.Verticale, OrientazInvolucro.VerticaleFlip
                        larg = largDisp
                        alt = percStrato * altDisp
                        x = 10
                        y = ey - alt / 2
                    Case OrientazInvolucro.VerticaleInt
                        larg = largDisp
                        alt = percStrato * altDisp
                        x = 10
                        y = ey - alt / 2
                    Case Is > OrientazInvolucro.Verticale
                        larg = percStrato * largDisp
                        alt = altDisp
                        x = ex - larg / 2
                        y = 10
                End Select

                DisegnaMateriale(g, x, y, larg, alt, mtr)

                g.DrawRectangle(New Pen(Color.Blue, 2), x, y, larg, alt)

            End If

        End If


    End Sub

    ''' <summary>
    ''' Draws the layers straight onto a supplied Graphics, optionally leaving out layer indSkip,
    ''' and the remaining layers share the whole frame. The default of -1 matches no index, so all
    ''' layers are drawn. Layers 0.1, 0.2, 0.1 with indSkip 1 give spessTot 0.2, so each remaining
    ''' layer takes half the frame.
    ''' </summary>
    Sub GraficoDiretto(ByRef g As Graphics, L As Integer, H As Integer, Optional indSkip As Integer = -1)
        'usato solo per stampa calcolo
        If materiali.Any Then
            g.FillRectangle(Brushes.White, 0, 0, L, H)
            g.DrawRectangle(Pens.Black, ZenvozoCostanti.MARGIN_LEFT, ZenvozoCostanti.MARGIN_TOP, L - ZenvozoCostanti.MARGIN_LEFT - ZenvozoCostanti.MARGIN_RIGHT, H - ZenvozoCostanti.MARGIN_TOP - ZenvozoCostanti.MARGIN_BOTTOM)
            Dim l_disp As Single = L - ZenvozoCostanti.MARGIN_LEFT - ZenvozoCostanti.MARGIN_RIGHT
            Dim h_disp As Single = H - ZenvozoCostanti.MARGIN_TOP - ZenvozoCostanti.MARGIN_BOTTOM
            ' Where with the index overload keeps the skipped layer out of the total, so the frame
            ' stays full; unlike Grafico, this neither uses nor changes Spess.
            Dim spessTot As Single = materiali.Where(Function(m, i) i <> indSkip).Sum(Function(m) CSng(m.Spess))

            If spessTot <> 0 Then

                Dim xi As Single = ZenvozoCostanti.MARGIN_LEFT
                Dim yi As Single = ZenvozoCostanti.MARGIN_TOP

                Dim h_lay As Single, l_lay As Single

                For i = 0 To materiali.Count - 1
                    If i <> indSkip Then
                        Dim Mtr = materiali(i)
                        Dim percStrato As Single = Mtr.Spess / spessTot
                        If Orient > 0 Then
                            l_lay = percStrato * l_disp
                            h_lay = h_disp
                        Else
                            l_lay = l_disp
                            h_lay = percStrato * h_disp
                        End If

                        Select Case Orient
                            Case Is = OrientazInvolucro.Verticale, OrientazInvolucro.VerticaleFlip
                                'partendo dal basso
                                DisegnaMateriale(g, xi, yi, l_lay, h_lay, Mtr)
                                yi += h_lay
                            Case Is = OrientazInvolucro.VerticaleInt
                                'partendo dall alto
                                DisegnaMateriale(g, xi, H - ZenvozoCostanti.MARGIN_TOP - yi - h_lay, l_lay, h_lay, Mtr)
                                yi += h_lay
                            Case Is > OrientazInvolucro.Verticale
                                'da destra a sinistra
                                DisegnaMateriale(g, xi, yi, l_lay, h_lay, Mtr)
                                xi += l_lay
                        End Select

                    End If
                Next

            End If

        End If

    End Sub
    ''' <summary>
    ''' Writes 1-based layer numbers at the centre of each layer's band: on the right of the frame
    ''' for stacked orientations and along the bottom for side-by-side ones. It divides by Spess, so
    ''' it relies on Grafico having just called CalcMassaSup.
    ''' </summary>
    Private Sub ScriviGraf(ByRef g As Graphics, L As Single, H As Single)
        Dim larg_lay As Single
        Dim alt_lay As Single
        Dim posx As Single, posy As Single

        Dim fnt As New Font("MS Sans Serif", 10)
        Dim Mtr As ClsMateriale

        ' A nonzero Count converts to True, so an empty list draws nothing.
        If materiali.Count Then

            If Orient > OrientazInvolucro.Verticale Then
                posx = ZenvozoCostanti.MARGIN_LEFT
                posy = ZenvozoCostanti.MARGIN_TOP
                alt_lay = H - ZenvozoCostanti.MARGIN_TOP - ZenvozoCostanti.MARGIN_BOTTOM
            Else
                posx = ZenvozoCostanti.MARGIN_LEFT
                larg_lay = L - ZenvozoCostanti.MARGIN_LEFT - ZenvozoCostanti.MARGIN_RIGHT
                posy = ZenvozoCostanti.MARGIN_TOP
            End If

            For i = 1 To materiali.Count
                Mtr = materiali(i - 1)

                If Orient > OrientazInvolucro.Verticale Then
                    ' Only the dimension that varies per layer is recomputed here; the other was
                    ' fixed before the loop.
                    larg_lay = Mtr.Spess * (L - ZenvozoCostanti.MARGIN_LEFT - ZenvozoCostanti.MARGIN_RIGHT) / Spess
                Else
                    alt_lay = Mtr.Spess * (H - ZenvozoCostanti.MARGIN_TOP - ZenvozoCostanti.MARGIN_BOTTOM) / Spess
                End If

                Select Case Orient
                    Case Is = OrientazInvolucro.Verticale, OrientazInvolucro.VerticaleFlip
                        g.DrawString(i.ToString, fnt, Brushes.Black, L - ZenvozoCostanti.MARGIN_RIGHT, posy + alt_lay / 2 - fnt.Size)
                        posy += alt_lay
                    Case Is = OrientazInvolucro.VerticaleInt
                        ' The label is mirrored the same way Grafico mirrors VerticaleInt layers,
                        ' so each number stays beside its own layer.
                        g.DrawString(i.ToString, fnt, Brushes.Black, L - ZenvozoCostanti.MARGIN_RIGHT, H - ZenvozoCostanti.MARGIN_TOP - posy - alt_lay / 2 - fnt.Size / 2)
                        posy += alt_lay
                    Case Is > OrientazInvolucro.Verticale
                        g.DrawString(i.ToString, fnt, Brushes.Black, posx + larg_lay / 2 - fnt.Size / 2, H - ZenvozoCostanti.MARGIN_TOP - fnt.Size)
                        posx += larg_lay
                End Select
            Next

            g.Flush()


        End If


    End Sub

End Class
