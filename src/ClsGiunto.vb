' Loads and saves one joint record, held as a psi value, a total length, nine length/percentage
' pairs, a category, a description and a display colour, using OleDb or SQLite tables.
' Apri(connection…) runs the query and hands the first row to Apri(DR), while ApriOrient fills the
' nine slots from one row per orientation. LoadGrdImp lists the ponti table in a grid, and Importa
' turns the ticked rows into new objects. Psi and LunghTot raise events so an owner can supply
' missing values on read and recalculate after a change. Salva writes the record back, creating
' the table or adding columns when a statement fails.
Imports System.Data.OleDb
Imports System.Data.SQLite
Public Class ClsGiunto
    Inherits ClsInvolucro
    ''' <summary>
    ''' Category text. It is written to the cat column only for tipo 0 rows and to grafPonti.
    ''' </summary>
    Private mCat As String
    ''' <summary>
    ''' Nine slots indexed by the orient value read in ApriOrient. LunghTot sums Lungh(i)*Perc(i)
    ''' over them.
    ''' </summary>
    Private mLungh(8) As Double
    ''' <summary>
    ''' Set to 1 in every slot by the constructor, so by default a slot counts with its full length.
    ''' </summary>
    Private mPerc(8) As Double
    Private mLunghTot As Double
    Private mPsi As Double
    ''' <summary>
    ''' Raised on every LunghTot read, before the sum is computed, so a handler can refresh the
    ''' values first.
    ''' </summary>
    Public Event GetLunghTot()
    ''' <summary>
    ''' Raised only when psi reads as 0, which the getter treats as "not yet known".
    ''' </summary>
    Public Event GetPsi()
    ''' <summary>
    ''' Raised by the Psi and LunghTot setters, and only when the stored value actually changes.
    ''' </summary>
    Public Event SetUcalc()
    Private mBMiglio As Byte
    ''' <summary>
    ''' Black doubles as "no colour chosen": the Colore getter shows such a joint in red once psi is
    ''' nonzero.
    ''' </summary>
    Private mColore As Color = Color.Black
    ''' <summary>
    ''' The row header holds the record ID, which Importa later reads back to query the chosen rows.
    ''' Column 1 is hidden, and columns 3 and 4 show the two psi values.
    ''' </summary>
    Public Overrides Sub LoadGrdImp(ByRef cmd As IDbCommand, ByRef grdImp As DataGridView)
        Dim DR As IDataReader
        Dim i As Integer

        cmd.CommandText = "SELECT * FROM ponti ORDER BY ID"

        grdImp.Columns(1).Visible = False
        grdImp.Columns(3).Visible = True
        grdImp.Columns(4).Visible = True
        grdImp.Columns(3).HeaderCell.Value = "Ψi [W/mK]"
        grdImp.Columns(4).HeaderCell.Value = "Ψe [W/mK]"
        ' If the query fails, the key column is assumed to be IDpon, so "ORDER BY ID" becomes
        ' "ORDER BY IDpon". A second failure reaches the caller.
        Try
            DR = cmd.ExecuteReader
        Catch
            cmd.CommandText = cmd.CommandText.Replace("ID", "IDpon")
            DR = cmd.ExecuteReader
        End Try

        With grdImp.Rows
            .Clear()
            i = 0
            Do While DR.Read
                .Add()
                With .Item(i)
                    ' The ID column is tried first and IDpon second, matching whichever name the
                    ' query fallback used.
                    Try
                        .HeaderCell.Value = DR.Item("ID").ToString
                    Catch
                        .HeaderCell.Value = DR.Item("IDpon").ToString
                    End Try
                    .Cells(2).Value = DR.Item("descr").ToString
                    ' Both psi values are shown with three decimals, for example 0.1234 shows as
                    ' "0.123".
                    .Cells(3).Value = CDbl(DR.Item("PsiInt")).ToString("0.000")
                    .Cells(4).Value = CDbl(DR.Item("PsiEst")).ToString("0.000")
                End With
                i += 1
            Loop
            DR.Close()
        End With
        ' Clearing the current cell leaves no row looking selected after the refill.
        grdImp.CurrentCell = Nothing
    End Sub
    ''' <summary>
    ''' Each row whose column 0 is ticked becomes a new ClsGiunto. bMisInt = 1 takes PsiInt and any
    ''' other value takes PsiEst.
    ''' </summary>
    Public Overrides Function Importa(ByRef cmd As IDbCommand, ByRef grdImp As DataGridView, ByRef prgImporta As ProgressBar, Optional cli As ClsClima = Nothing, Optional bMisInt As Byte = 0) As System.Collections.Generic.IEnumerable(Of ClsInvolucro)
        Dim DR As IDataReader
        Dim Giunto As ClsGiunto
        Dim lista As New ObjectModel.ObservableCollection(Of ClsInvolucro)
        Dim IDrow As Integer

        ' The bar advances once per grid row, whether the row is ticked or not.
        prgImporta.Maximum = grdImp.Rows.Count
        prgImporta.Value = 0

        For IDrow = 0 To grdImp.Rows.Count - 1
            prgImporta.Value += 1
            If grdImp.Rows(IDrow).Cells(0).Value Then
                cmd.CommandText = String.Format("SELECT * FROM ponti WHERE ID={0}", CInt(grdImp.Rows(IDrow).HeaderCell.Value))

                Try
                    DR = cmd.ExecuteReader
                Catch
                    ' The Replace turns "WHERE ID=5" into "WHERE IDpon=5", the same fallback
                    ' LoadGrdImp uses.
                    cmd.CommandText = cmd.CommandText.Replace("ID", "IDpon")
                    DR = cmd.ExecuteReader
                End Try

                Do While DR.Read
                    Giunto = New ClsGiunto With {
                        .Descr = DR.Item("descr").ToString,
                        .Psi = If(bMisInt = 1, CDbl(DR.Item("PsiInt")), CDbl(DR.Item("PsiEst")))
                    }
                    lista.Add(Giunto)
                Loop
                DR.Close()
            End If
        Next

        Return lista
    End Function
    ''' <summary>
    ''' Black plus nonzero psi reads as red, and any other stored colour is returned as is. Reading
    ''' Psi here may raise GetPsi.
    ''' </summary>
    Public Property Colore As Color
        Get
            If Psi <> 0 And mColore.R = 0 And mColore.G = 0 And mColore.B = 0 Then
                Return Color.Red
            Else
                Return mColore
            End If
        End Get
        Set(value As Color)
            mColore = value
        End Set
    End Property
    ''' <summary>
    ''' Default indexed property over the nine slots. Valid indexes are 0 to 8, and any other index
    ''' throws.
    ''' </summary>
    Default Public Property Lungh(ByVal Index As Integer) As Double
        Get
            Return mLungh(Index)
        End Get
        Set(ByVal value As Double)
            mLungh(Index) = value
        End Set
    End Property
    Public Property Perc(ByVal Index As Integer) As Double
        Get
            Return mPerc(Index)
        End Get
        Set(ByVal value As Double)
            mPerc(Index) = value
        End Set
    End Property
    Public Property Cat As String
        Get
            Return mCat
        End Get
        Set(value As String)
            mCat = value
        End Set
    End Property
    ''' <summary>
    ''' A zero psi raises GetPsi so a handler can assign a value. A handler that assigns through the
    ''' setter also triggers SetUcalc.
    ''' </summary>
    Public Property Psi As Double
        Get
            If mPsi = 0 Then RaiseEvent GetPsi()
            Return mPsi
        End Get
        Set(value As Double)
            If mPsi <> value Then
                mPsi = value
                RaiseEvent SetUcalc()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Convert.ToByte(Somma &gt; 0) is 1 or 0, so the result is Somma when any weighted length is
    ''' positive and mLunghTot otherwise. For example, Lungh(0)=2, Perc(0)=0.5 and Lungh(3)=4 give
    ''' Somma 5, which is returned even when mLunghTot is 10.
    ''' </summary>
    Public Property LunghTot As Double
        Get
            RaiseEvent GetLunghTot()
            Dim Somma = Enumerable.Range(0, 9).Sum(Function(i) Lungh(i) * Perc(i))
            Return mLunghTot - Convert.ToByte(Somma > 0) * (mLunghTot - Somma)
        End Get
        Set(value As Double)
            If mLunghTot <> value Then
                mLunghTot = value
                RaiseEvent SetUcalc()
            End If
        End Set
    End Property
    ''' <summary>
    ''' A change resets Psi to 0. This raises SetUcalc if psi was nonzero, and the next read raises
    ''' GetPsi.
    ''' </summary>
    Public Property BMiglio As Byte
        Get
            Return mBMiglio
        End Get
        Set(value As Byte)
            If mBMiglio <> value Then
                mBMiglio = value
                Psi = 0
            End If
        End Set
    End Property
    ''' <summary>
    ''' With ti &gt; 0 the query also filters on tipo. On failure every "ID" in the text becomes
    ''' IDpon (ti = 0) or IDfin, for example "WHERE ID=3 AND tipo=2" becomes "WHERE IDfin=3 AND
    ''' tipo=2". Only the first row is loaded, and when there are no rows the object is left
    ''' unchanged.
    ''' </summary>
    Overloads Sub Apri(ByVal cnn As OleDbConnection, ByVal ID As Integer, ByVal ti As Byte, ByVal sTab As String)
        Dim cmd As New OleDbCommand
        Dim DR As OleDbDataReader
        Dim CMDText As String = ""

        CMDText = String.Format("SELECT * FROM {0} WHERE ID={1}", sTab, ID)
        If ti > 0 Then
            CMDText += String.Format(" AND tipo={0}", ti)
        End If
        cmd.Connection = cnn
        cmd.CommandText = CMDText

        Try
            DR = cmd.ExecuteReader
        Catch
            If ti = 0 Then
                cmd.CommandText = CMDText.Replace("ID", "IDpon")
            Else
                cmd.CommandText = CMDText.Replace("ID", "IDfin")
            End If
            DR = cmd.ExecuteReader
        End Try

        If DR.HasRows Then
            DR.Read()
            Apri(DR)
            DR.Close()
        Else
            DR.Close()
        End If
    End Sub
    ''' <summary>
    ''' Same steps as the OleDb overload, run through SQLite classes.
    ''' </summary>
    Overloads Sub Apri(ByVal cnn As SQLiteConnection, ByVal ID As Integer, ByVal ti As Byte, ByVal sTab As String)
        Dim cmd As New SQLiteCommand
        Dim DR As SQLiteDataReader
        Dim CMDText As String = ""

        CMDText = String.Format("SELECT * FROM {0} WHERE ID={1}", sTab, ID)
        If ti > 0 Then
            CMDText += String.Format(" AND tipo={0}", ti)
        End If
        cmd.Connection = cnn
        cmd.CommandText = CMDText

        Try
            DR = cmd.ExecuteReader
        Catch
            If ti = 0 Then
                cmd.CommandText = CMDText.Replace("ID", "IDpon")
            Else
                cmd.CommandText = CMDText.Replace("ID", "IDfin")
            End If
            DR = cmd.ExecuteReader
        End Try

        If DR.HasRows Then
            DR.Read()
            Apri(DR)
            DR.Close()
        Else
            DR.Close()
        End If
    End Sub
    ''' <summary>
    ''' Optional columns sit in their own Try, so a table without them keeps the current values. The
    ''' psi column is required, and a missing one throws.
    ''' </summary>
    Public Overrides Sub Apri(ByVal DR As IDataReader)
        ' The value is written to the field directly, so the BMiglio setter's psi reset does not
        ' run while loading.
        Try : mBMiglio = DR.Item("bMiglio") : Catch : End Try
        Try : Descr = DR.Item("descr").ToString : Catch : End Try
        Try : mCat = DR.Item("cat").ToString : Catch : End Try
        ' Writing the field directly skips SetUcalc and keeps a stored 0, so the next Psi read
        ' still raises GetPsi.
        mPsi = DR.Item("psi")
        Try : mLunghTot = DR.Item("lungh") : Catch : End Try
        ' Only slot 0 is taken from the perc column. Without that column it is reset to 1.
        Try
            mPerc(0) = DR.Item("perc")
        Catch
            mPerc(0) = 1
        End Try
        Try
            mColore = Color.FromArgb(CByte(DR.Item("R")), CByte(DR.Item("G")), CByte(DR.Item("B")))
        Catch
            mColore = If(mPsi = 0, Color.Black, Color.Red)
        End Try
    End Sub
    ''' <summary>
    ''' Every row for the ID is read in orient order, and each row fills one slot through
    ''' ApriOrient(DR). The fallback renames the key to IDpon.
    ''' </summary>
    Public Overrides Sub ApriOrient(ByVal cnn As OleDbConnection, ByVal ID As Integer)
        Dim cmd As New OleDbCommand
        Dim DR As OleDbDataReader
        Dim CMDText As String

        CMDText = String.Format("SELECT * FROM ponOrient WHERE ID={0} ORDER BY orient", ID)

        cmd.Connection = cnn
        cmd.CommandText = CMDText

        Try
            DR = cmd.ExecuteReader
        Catch
            cmd.CommandText = CMDText.Replace("ID", "IDpon")
            DR = cmd.ExecuteReader
        End Try

        Do While DR.Read
            ApriOrient(DR)
        Loop
        DR.Close()
    End Sub
    ''' <summary>
    ''' An orient outside 0 to 8, or a missing or unconvertible column, ends the row without error.
    ''' lungh may already be stored by then even though perc was not.
    ''' </summary>
    Public Overrides Sub ApriOrient(ByVal DR As IDataReader)
        Try
            Dim orient As Integer = DR.Item("orient")
            mLungh(orient) = DR.Item("lungh")
            mPerc(orient) = DR.Item("perc")
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' The INSERT creates the row keyed by zone, structure, i, j and type, and its failure is
    ''' ignored (for example when the row already exists). The UPDATEs then write psi, perc and
    ''' colour on that key.
    ''' </summary>
    Public Overloads Sub Salva(ByVal cnn As OleDbConnection, ByVal IDzona As Integer, ByVal IDstrutt As Integer, ByVal i As Integer, ByVal j As Integer, ByVal ti As Byte)
        Dim perc As Double
        Dim cmd As New OleDbCommand("", cnn)

        cmd.CommandText = String.Format("INSERT INTO grafPonti (IDzona, IDstrutt, i, j, bTipo, cat, descr) VALUES ({0},{1},{2},{3},{4},'{5}','{6}')", IDzona, IDstrutt, i, j, ti, Replace(mCat, "'", "''"), Replace(Descr, "'", "''"))
        Try
            cmd.ExecuteNonQuery()
        Catch
        End Try

        ' The stored perc is the first slot value below 1, or 1 if there is none. For example, 1,
        ' 1, 0.6, 0.4 stores 0.6.
        perc = 1
        For pInd As Integer = 0 To 8
            If mPerc(pInd) < 1 Then
                perc = mPerc(pInd)
                Exit For
            End If
        Next
        cmd.CommandText = String.Format("UPDATE grafPonti SET psi={0}, perc={1} WHERE IDzona={2} AND IDstrutt={3} AND i={4} AND j={5} AND bTipo={6}", ZenvozoUtil.VirgPunto(Me.Psi.ToString), ZenvozoUtil.VirgPunto(perc.ToString), IDzona, IDstrutt, i, j, ti)
        cmd.ExecuteNonQuery()
        cmd.CommandText = String.Format("UPDATE grafPonti SET R={0}, G={1}, B={2} WHERE IDzona={3} AND IDstrutt={4} AND i={5} AND j={6} AND bTipo={7}", Colore.R, Colore.G, Colore.B, IDzona, IDstrutt, i, j, ti)
        cmd.ExecuteNonQuery()
    End Sub
    ''' <summary>
    ''' OleDb binds parameters by position, so the AddWithValue calls must stay in the same order as
    ''' the placeholders. Reading LunghTot raises GetLunghTot.
    ''' </summary>
    Public Overrides Sub Salva(cnn As OleDbConnection, IDzona As Integer, IDstrutt As Integer, IDpon As Integer, IDprog As Integer)
        Dim cmd As New OleDbCommand("INSERT INTO ponProg (IDzona, IDstrutt, IDpon, IDprog, lungh) VALUES (@IDzona, @IDstrutt, @IDpon, @IDprog, @lungh)", cnn)
        With cmd.Parameters
            .AddWithValue("@IDzona", IDzona)
            .AddWithValue("@IDstrutt", IDstrutt)
            .AddWithValue("@IDpon", IDpon)
            .AddWithValue("@IDprog", IDprog)
            .AddWithValue("@lungh", LunghTot)
        End With
        cmd.ExecuteNonQuery()
    End Sub
    ''' <summary>
    ''' The first INSERT failure of any kind is taken as a missing table: the table is created and
    ''' the INSERT retried. Description, category and colour are written only for tipo 0.
    ''' </summary>
    Overloads Sub Salva(ByVal cnn As OleDbConnection, ByVal ID As Integer, ByVal ti As Byte, ByVal sTab As String)
        Dim cmd As New OleDbCommand("", cnn)
        cmd.CommandText = String.Format("INSERT INTO {0} (ID, tipo, psi, lungh, bMiglio) VALUES ({1},{2},{3},{4},{5})", sTab, ID, ti, ZenvozoUtil.VirgPunto(Me.Psi.ToString), ZenvozoUtil.VirgPunto(Me.LunghTot.ToString), BMiglio)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            CreaTab(cnn, sTab)
            cmd.ExecuteNonQuery()
        End Try

        If ti = 0 Then
            ' This UPDATE has no fallback. CreaTab adds a descr column only to a table named
            ' ponti.
            cmd.CommandText = String.Format("UPDATE {0} SET descr='{1}' WHERE ID={2} AND tipo=0", sTab, ZenvozoUtil.Apo2(Me.Descr), ID)
            cmd.ExecuteNonQuery()
            ' A failed cat UPDATE adds the column and repeats the UPDATE.
            Try
                cmd.CommandText = String.Format("UPDATE {0} SET cat='{1}' WHERE ID={2} AND tipo=0", sTab, Replace(Me.mCat, "'", "''"), ID)
                cmd.ExecuteNonQuery()
            Catch
                cmd.CommandText = String.Format("ALTER TABLE {0} ADD cat TEXT", sTab)
                cmd.ExecuteNonQuery()
                cmd.CommandText = String.Format("UPDATE {0} SET cat='{1}' WHERE ID={2} AND tipo=0", sTab, Replace(Me.mCat, "'", "''"), ID)
                cmd.ExecuteNonQuery()
            End Try
            Try
                cmd.CommandText = String.Format("UPDATE {0} SET R={1}, G={2}, B={3} WHERE ID={4} AND tipo=0", sTab, Me.Colore.R, Me.Colore.G, Me.Colore.B, ID)
                cmd.ExecuteNonQuery()
            Catch
                cmd.CommandText = String.Format("ALTER TABLE {0} ADD R BYTE DEFAULT 0", sTab)
                cmd.ExecuteNonQuery()
                cmd.CommandText = String.Format("ALTER TABLE {0} ADD G BYTE DEFAULT 0", sTab)
                cmd.ExecuteNonQuery()
                cmd.CommandText = String.Format("ALTER TABLE {0} ADD B BYTE DEFAULT 0", sTab)
                cmd.ExecuteNonQuery()
                cmd.CommandText = String.Format("UPDATE {0} SET R={1}, G={2}, B={3} WHERE ID={4} AND tipo=0", sTab, Me.Colore.R, Me.Colore.G, Me.Colore.B, ID)
                cmd.ExecuteNonQuery()
            End Try
        End If
    End Sub
    Overloads Sub Salva(ByVal cnn As SQLiteConnection, ByVal ID As Integer, ByVal ti As Byte, ByVal sTab As String)
        Dim cmd As New SQLiteCommand("", cnn)

        cmd.CommandText = String.Format("INSERT INTO {0} (ID,tipo,psi,lungh,bMiglio) VALUES ({1},{2},{3},{4},{5})", sTab, ID, ti, ZenvozoUtil.VirgPunto(Me.Psi.ToString), ZenvozoUtil.VirgPunto(Me.LunghTot.ToString), BMiglio)
        Dim CMDText As String

        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            With ex
                ' A missing table is created and the INSERT is retried. Any other error is treated
                ' as an old key column name: the column is renamed to ID and the INSERT retried.
                ' A failed rename is passed over; a failed retry reaches the caller.
                If .Message Like "*no such table*" Then
                    CreaTab(cnn, sTab)
                    cmd.ExecuteNonQuery()
                Else
                    Try
                        If ti = 0 Then
                            CMDText = String.Format("ALTER TABLE {0} RENAME COLUMN IDpon TO ID", sTab)
                        Else
                            CMDText = String.Format("ALTER TABLE {0} RENAME COLUMN IDfin TO ID", sTab)
                        End If
                        Dim cmd2 As New SQLiteCommand(CMDText, cnn)
                        cmd2.ExecuteNonQuery()
                    Catch
                    End Try
                    cmd.ExecuteNonQuery()
                End If
            End With
        End Try

        ' Type-0 rows also get description and category, with cat added as a column if the first
        ' UPDATE fails. Colour channels are written one at a time through ZenvozoIO.UpdateCampo.
        If ti = 0 Then
            cmd.CommandText = String.Format("UPDATE {0} SET descr='{1}' WHERE ID={2} AND tipo=0", sTab, ZenvozoUtil.Apo2(Me.Descr), ID)
            cmd.ExecuteNonQuery()
            Try
                cmd.CommandText = String.Format("UPDATE {0} SET cat='{1}' WHERE ID={2} AND tipo=0", sTab, Replace(Me.mCat, "'", "''"), ID)
                cmd.ExecuteNonQuery()
            Catch ex As Exception
                cmd.CommandText = String.Format("ALTER TABLE {0} ADD cat TEXT", sTab)
                cmd.ExecuteNonQuery()
                cmd.CommandText = String.Format("UPDATE {0} SET cat='{1}' WHERE ID={2} AND tipo=0", sTab, Replace(Me.mCat, "'", "''"), ID)
                cmd.ExecuteNonQuery()
            End Try
            ZenvozoIO.UpdateCampo(cnn, sTab, "R", "BYTE", 0, Me.Colore.R, ID, "tipo", 0)
            ZenvozoIO.UpdateCampo(cnn, sTab, "G", "BYTE", 0, Me.Colore.G, ID, "tipo", 0)
            ZenvozoIO.UpdateCampo(cnn, sTab, "B", "BYTE", 0, Me.Colore.B, ID, "tipo", 0)
        End If
    End Sub
    ''' <summary>
    ''' For ti = 0, every ponti row with the ID is deleted. Otherwise only the finGiunti row with
    ''' that tipo is deleted. A missing table is created and nothing is deleted. Any other error
    ''' leads to a rename of the key column to ID and a repeated DELETE.
    ''' </summary>
    Sub Elimina(ByVal cnn As SQLiteConnection, ByVal ID As Integer, ByVal ti As Byte)
        Dim CMDText As String
        Const stabp = "ponti"
        Const stabg = "finGiunti"
        Dim stab As String
        If ti = 0 Then
            stab = stabp
            CMDText = String.Format("DELETE FROM {0} WHERE ID={1}", stab, ID)
        Else
            stab = stabg
            CMDText = String.Format("DELETE FROM {0} WHERE ID={1} AND tipo={2}", stab, ID, ti)
        End If
        Dim cmd As New SQLiteCommand(CMDText, cnn)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            With ex
                If .Message Like "*no such table*" Then
                    CreaTab(cnn, stab)
                Else
                    Try
                        If ti = 0 Then
                            CMDText = String.Format("ALTER TABLE {0} RENAME COLUMN IDpon TO ID", stab)
                        Else
                            CMDText = String.Format("ALTER TABLE {0} RENAME COLUMN IDfin TO ID", stab)
                        End If
                        Dim cmd2 As New SQLiteCommand(CMDText, cnn)
                        cmd2.ExecuteNonQuery()
                    Catch
                    End Try
                    cmd.ExecuteNonQuery()
                End If
            End With
        End Try
    End Sub
    ''' <summary>
    ''' Only a table named ponti gets a descr column. R, G and B default to 0, so rows saved without
    ''' a colour read back as black.
    ''' </summary>
    Sub CreaTab(ByVal cnn As SQLiteConnection, ByVal tabella As String)
        Dim CMDText As String = String.Format("CREATE TABLE {0} (ID INTEGER DEFAULT 0,", tabella)
        If tabella = "ponti" Then CMDText += "descr TEXT,"
        CMDText += "tipo BYTE DEFAULT 0,
        cat TEXT,
        psi DOUBLE DEFAULT 0,
        lungh DOUBLE DEFAULT 0,
        bMiglio BYTE DEFAULT 0,
        R byte DEFAULT 0,
        G byte DEFAULT 0,
        B byte DEFAULT 0)"

        Dim cmd As New SQLiteCommand(CMDText, cnn)
        cmd.ExecuteNonQuery()
    End Sub
    Sub CreaTab(ByVal cnn As OleDbConnection, ByVal tabella As String)
        Dim CMDText As String = String.Format("CREATE TABLE {0} (ID INTEGER DEFAULT 0,", tabella)

        If tabella = "ponti" Then CMDText += "descr TEXT,"
        CMDText += "tipo BYTE DEFAULT 0,
        cat TEXT,
        psi DOUBLE DEFAULT 0,
        lungh DOUBLE DEFAULT 0,
        bMiglio BYTE DEFAULT 0,
        R byte DEFAULT 0,
        G byte DEFAULT 0,
        B byte DEFAULT 0)"

        Dim cmd As New OleDbCommand(CMDText, cnn)
        cmd.ExecuteNonQuery()
    End Sub
    ''' <summary>
    ''' Setting every slot to 1 through the Perc property makes the weighted sum in LunghTot use
    ''' full lengths until ApriOrient loads real percentages.
    ''' </summary>
    Sub New()
        For i = 0 To 8
            Perc(i) = 1
        Next
    End Sub
    ''' <summary>
    ''' Fields are copied directly, so no GetPsi or SetUcalc fires. The arrays are copied element by
    ''' element, so the clone does not share them. Event handlers are not carried over.
    ''' </summary>
    Function Clone() As ClsGiunto
        Dim Giunto As New ClsGiunto

        With Giunto
            .mBMiglio = mBMiglio
            .Descr = Descr
            .Cat = mCat
            .mPsi = mPsi
            For i As Integer = 0 To 8
                .mLungh(i) = mLungh(i)
                .mPerc(i) = mPerc(i)
            Next
            .mLunghTot = mLunghTot
            .mColore = mColore
        End With

        Return Giunto
    End Function
End Class
