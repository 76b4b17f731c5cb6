' Shared WinForms helpers for a materials database screen and related grids, covering five jobs.
' They fill a category combo box and a paged materials grid, from either the Access database
' through ZenvozoIO.conn or the SQLite user database through ZenvozoIO.connUte; ADO.NET needs both
' connections open before these calls. CaricaMat chooses the source from provDato, builds the
' query and reads every matching row, but hands only one page of rows to ScriviRiga; it then sets
' the "more" button and the range label from the total count. The other helpers recolour controls
' recursively from a ClsSistCol theme, clean and clamp numeric cell text, add month rows, place a
' label above a grid column, and convert between spreadsheet column letters and numbers.
Imports System.Data.OleDb
Imports System.Data.SQLite
Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' Every member except PosLblGrd is Shared, so PosLblGrd alone needs an instance.
''' </summary>
Public NotInheritable Class ZenvozoForm
    ''' <summary>
    ''' Inizializza una ComboBox per categorie materiali in DB
    ''' </summary>
    ''' <param name="cbo">ComboBox</param>
    Public Shared Sub InitCboCat(ByRef cbo As ComboBox)
        With cbo
            ' The list always starts with "Tutti", so database categories begin at index 1, sorted
            ' by their cat code.
            .Items.Clear()
            .Items.Add("Tutti")
            Dim Cm As New OleDbCommand("SELECT * FROM catMat ORDER BY cat", ZenvozoIO.conn)
            Dim DR As OleDbDataReader = Cm.ExecuteReader
            While DR.Read
                ' Each item joins the code and the description with " - ", so the category code is
                ' the text before that separator.
                .Items.Add(DR("cat").ToString + " - " + DR("descr").ToString)
            End While
            DR.Close()
        End With
    End Sub

    ''' <summary>
    ''' Carica una Grd di materiali dal DB
    ''' </summary>
    ''' <param name="grd">  Grd</param>
    ''' <param name="lbl">Lbl di parzializzazione</param>
    ''' <param name="btn">Bottone Mostra Altri</param>
    ''' <param name="cat">Categoria</param>
    ''' <param name="provDato">Provenienza</param>
    ''' <param name="iIni">Indice di partenza</param>
    ''' <param name="nRec">Numero di records da caricare</param>
    Public Shared Sub CaricaMat(ByRef grd As DataGridView, ByRef lbl As Label, ByRef btn As Button, cat As String, azienda As String, provDato As String, iIni As Integer, nRec As Integer, Optional bDina As Byte = 0)

        ' With an empty source the sub returns before columns, button and label are touched, so
        ' these keep their previous state.
        If provDato = "" Then
            grd.Rows.Clear()
            Exit Sub
        End If

        Dim sSQL As String
        Dim n As Integer = 0
        Dim CmMat As SQLiteCommand
        Dim DRMat As SQLiteDataReader

        With grd
            Try
                ' colCat is shown only when no category filter is set; the empty Catch lets grids
                ' without that column pass.
                .Columns("colCat").Visible = cat = ""
            Catch
            End Try
            ' MUR and SOL rows show surface mass and thermal resistance in place of density and
            ' conductivity; colRigDin is shown only for RES.
            Dim bMur As Boolean = cat = "MUR" Or cat = "SOL"
            .Columns("colRho").Visible = Not bMur
            .Columns("colLambda").Visible = Not bMur
            .Columns("colMassaSup").Visible = bMur
            .Columns("colR").Visible = bMur
            .Columns("colRigDin").Visible = cat = "RES"
            .Rows.Clear()
        End With

        ' "ute" and "azienda" read SQLite; any other non-empty provDato goes to Access, where it
        ' is matched against the norma field.
        If provDato = "ute" Or provDato = "azienda" Then    'DB SQLite

            CmMat = New SQLiteCommand("", ZenvozoIO.connUte)

            ' With no category, an empty company gives only rows with nr=0, "UTE" adds rows whose
            ' azienda is null, and any other company restricts to that company with nr<=0. With a
            ' category, provDato "azienda" with an empty company lists all companies; "ute" or
            ' company "UTE" merges the given company with 'UTE' and null rows.
            If cat = "" Then
                If azienda = "" Then
                    sSQL = "SELECT * FROM materiali WHERE nr=0"
                Else
                    If azienda = "UTE" Then
                        sSQL = "SELECT * FROM materiali WHERE (azienda=@azienda OR azienda IS NULL) AND nr<=0"
                    Else
                        sSQL = "SELECT * FROM materiali WHERE azienda=@azienda AND nr<=0"
                    End If
                End If
            Else
                If provDato = "azienda" And azienda = "" Then
                    sSQL = "SELECT * FROM materiali WHERE cat=@cat AND nr<=0"
                Else
                    If provDato = "ute" Or azienda = "UTE" Then
                        sSQL =
                            "SELECT * FROM materiali WHERE cat=@cat AND nr<=0 AND (azienda=@azienda OR azienda='UTE' OR azienda IS NULL)"
                    Else
                        sSQL =
                            "SELECT * FROM materiali WHERE cat=@cat AND nr<=0 AND azienda=@azienda"
                    End If
                End If
            End If

            ' A positive bDina argument keeps only rows whose bDina column is above zero; the
            ' clause is appended before ORDER BY.
            If bDina > 0 Then
                Try
                    sSQL += " AND bDina>0"
                Catch ex As Exception
                End Try
            End If

            sSQL += " ORDER BY cat,ID"
            CmMat.CommandText = sSQL
            ' Both parameters are always supplied, and If turns Nothing into an empty string.
            CmMat.Parameters.AddWithValue("@cat", If(cat, ""))
            CmMat.Parameters.AddWithValue("@azienda", If(azienda, ""))

            Try
                DRMat = CmMat.ExecuteReader
            Catch ex As Exception
                ' The exception text chooses the repair. A missing table returns with the grid
                ' already cleared. A missing azienda column is added and every existing row is
                ' tagged 'UTE'. Missing nr and bDina columns are added and filled with 0. The
                ' query is then retried once, and that retry is not caught.
                If ex.Message Like "*no such table*" Then
                    Exit Sub
                End If
                If ex.Message Like "*azienda*" Then
                    CmMat.CommandText = "ALTER TABLE materiali ADD azienda VARCHAR(255)"
                    CmMat.ExecuteNonQuery()
                    CmMat.CommandText = "UPDATE materiali SET azienda='UTE'"
                    CmMat.ExecuteNonQuery()
                End If
                If ex.Message Like "*nr*" Then
                    CmMat.CommandText = "ALTER TABLE materiali ADD nr INT DEFAULT 0"
                    CmMat.ExecuteNonQuery()
                    CmMat.CommandText = "UPDATE materiali SET nr=0"
                    CmMat.ExecuteNonQuery()
                End If
                If ex.Message Like "*bDina*" Then
                    CmMat.CommandText = "ALTER TABLE materiali ADD bDina BYTE DEFAULT 0"
                    CmMat.ExecuteNonQuery()
                    CmMat.CommandText = "UPDATE materiali SET bDina=0"
                    CmMat.ExecuteNonQuery()
                End If
                CmMat.CommandText = sSQL
                DRMat = CmMat.ExecuteReader
            End Try

            ' n counts every row read, but only rows at 1-based positions iIni+1 to iIni+nRec are
            ' added. With iIni=50, nRec=50 and 120 rows, rows 51-100 are shown and n ends at 120.
            If Not DRMat.IsClosed Then
                With grd
                    .Rows.Clear()
                    n = 0
                    While DRMat.Read
                        n += 1
                        If n > iIni And n <= iIni + nRec Then
                            .Rows.Add()
                            ScriviRiga(.Rows(.RowCount - 1), DRMat, 1)
                        End If
                    End While
                    ' Clearing CurrentCell leaves no cell selected after loading.
                    .CurrentCell = Nothing
                End With
                DRMat.Close()
            End If


        Else    'DB Access
            ' OLE DB binds the ? placeholders by position, so cat must be added before norma. The
            ' parameter names are not used for matching. An empty category lists them all.
            Dim CmMat1 As New OleDbCommand("SELECT * FROM materiali WHERE cat=? AND norma=? ORDER BY ID", ZenvozoIO.conn)
            ' Dropping the cat clause also skips its parameter, so the norma value stays the only
            ' positional argument.
            If String.IsNullOrEmpty(cat) Then
                CmMat1.CommandText = CmMat1.CommandText.Replace("cat=? AND ", "")
            Else
                CmMat1.Parameters.AddWithValue("@cat", cat)
            End If
            CmMat1.Parameters.AddWithValue("@norma", If(provDato, ""))

            Dim DRMat1 As OleDbDataReader
            ' On an Access error the message is shown and the sub returns, leaving the button and
            ' label unchanged.
            Try
                DRMat1 = CmMat1.ExecuteReader
            Catch ex As Exception
                MessageBox.Show(ex.Message)
                Exit Sub
            End Try

            If Not DRMat1.IsClosed Then
                With grd
                    .Rows.Clear()
                    n = 0
                    While DRMat1.Read
                        n += 1
                        If n > iIni And n <= iIni + nRec Then
                            .Rows.Add()
                            ScriviRiga(.Rows(.RowCount - 1), DRMat1, 0)

                        End If
                    End While
                    .CurrentCell = Nothing
                End With
                DRMat1.Close()
            End If
        End If

        ' The button is enabled only when rows remain after this page. With iIni=50, nRec=50 and
        ' n=120 the label reads "Elementi 51-100 di 120"; with iIni=0 and no rows it reads
        ' "Elementi 1-0 di 0".
        btn.Enabled = n > iIni + nRec
        lbl.Text = String.Format("Elementi {0}-{1} di {2}", iIni + 1, Math.Min(n, iIni + nRec), n)
    End Sub

    ''' <summary>
    ''' Scrive una riga di materiali in una Grd.
    ''' </summary>
    ''' <param name="riga">Riga della Grd</param>
    ''' <param name="DR">DataReader</param>
    ''' <param name="bUte">=1 se ute altrimenti Access</param>
    Private Shared Sub ScriviRiga(ByRef riga As DataGridViewRow, DR As IDataReader, bUte As Byte)
        riga.HeaderCell.Value = DR("ID").ToString
        riga.Cells("colCat").Value = DR("cat").ToString
        riga.Cells("colDescr").Value = DR("descr").ToString
        ' CDbl requires every numeric field to hold a value; a DBNull throws and stops the loading
        ' loop in the caller.
        riga.Cells("colSpess").Value = CDbl(DR("spess"))
        riga.Cells("colRho").Value = CDbl(DR("rho"))
        riga.Cells("colLambda").Value = CDbl(DR("lambda"))
        riga.Cells("colCp").Value = CDbl(DR("C"))
        riga.Cells("colMu").Value = CDbl(DR("mu"))

        ' SQLite rows derive surface mass as spess*rho and resistance as spess/lambda. For
        ' example, spess 0.2 and rho 1800 give 360, and lambda 0.9 gives R 0.222. Access rows read
        ' the stored massaSup and res fields, and colRigDin is filled only for SQLite rows.
        If bUte = 1 Then
            riga.Cells("colMassaSup").Value = CDbl(DR("spess")) * CDbl(DR("rho"))
            riga.Cells("colR").Value = CDbl(DR("spess")) / CDbl(DR("lambda"))
            riga.Cells("colRigDin").Value = CDbl(DR("rigDin"))
        Else
            riga.Cells("colMassaSup").Value = CDbl(DR("massaSup"))
            riga.Cells("colR").Value = CDbl(DR("res"))
        End If
        ' SetDinaVal supplies text, colour and font as a tuple. The empty Catch leaves colDina
        ' unset when the reader has no bDina field or the grid has no colDina column.
        Try
            riga.Cells("colDina").Value = ZenvozoRif.SetDinaVal(CByte(DR("bDina"))).Item1
            riga.Cells("colDina").Style.ForeColor = ZenvozoRif.SetDinaVal(CByte(DR("bDina"))).Item2
            riga.Cells("colDina").Style.Font = ZenvozoRif.SetDinaVal(CByte(DR("bDina"))).Item3
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Modifica un Form Figlio declinata in vari punti del codice MDI.
    ''' </summary>
    ''' <param name="frm">Form</param>
    Public Shared Sub InitFormFiglio(ByRef frm As Form)
        With frm
            .AutoScroll = True
            ' Hiding the control box removes the title-bar buttons, and the child fills its parent
            ' maximized.
            .ControlBox = False
            .WindowState = FormWindowState.Maximized
            .StartPosition = FormStartPosition.CenterScreen
        End With
    End Sub

    ''' <summary>
    ''' Modifica ricorsivamente un Collection di controlli per coerenza col tema attuale.
    ''' </summary>
    ''' <param name="controlli">Controlli</param>
    ''' <param name="frmCol">Form Colori</param>
    Public Shared Sub ColControlli(ByRef controlli As Control.ControlCollection, frmCol As ClsSistCol)
        With frmCol
            ' Only the listed container types are descended into, so controls nested in any other
            ' control type are not recoloured.
            For Each ctl As Control In controlli
                If TypeOf ctl Is Button Then
                    Dim c As Button = CType(ctl, Button)
                    ' Buttons whose name starts with "btninfo", in any case, get a transparent
                    ' background; all other buttons take the detail colour.
                    If c.Name.ToLower Like "btninfo*" Then
                        c.BackColor = Color.Transparent
                    Else
                        c.BackColor = .ColDett
                    End If
                    c.ForeColor = .ColDettTesti
                ElseIf TypeOf ctl Is DataGridView Then
                    Dim c As DataGridView = CType(ctl, DataGridView)
                    c.EnableHeadersVisualStyles = False
                    c.BackgroundColor = .ColSfondo
                    c.ColumnHeadersDefaultCellStyle.BackColor = .ColDett
                    c.RowHeadersDefaultCellStyle.BackColor = .ColDett
                    c.ColumnHeadersDefaultCellStyle.ForeColor = .ColDettTesti
                    c.RowHeadersDefaultCellStyle.ForeColor = .ColDettTesti
                    c.DefaultCellStyle.BackColor = SystemColors.Window
                    c.DefaultCellStyle.ForeColor = SystemColors.ControlText
                    c.DefaultCellStyle.SelectionBackColor = .ColSel
                    c.DefaultCellStyle.SelectionForeColor = .ColSelTesti
                    c.RowHeadersDefaultCellStyle.SelectionBackColor = .ColSel
                    c.RowHeadersDefaultCellStyle.SelectionForeColor = .ColSelTesti
                    ' In an editable grid, each column that is not read-only gets a LightYellow
                    ' background that marks it as editable.
                    If Not c.ReadOnly Then
                        For Each col As DataGridViewColumn In c.Columns.OfType(Of DataGridViewColumn).Where(Function(x) Not x.ReadOnly)
                            col.DefaultCellStyle.BackColor = Color.LightYellow
                        Next
                    End If
                ElseIf TypeOf ctl Is Label Then
                    Dim c As Label = CType(ctl, Label)
                    ' Only labels with no border or with a Fixed3D border are recoloured;
                    ' FixedSingle labels keep their colours.
                    If c.BorderStyle = BorderStyle.None Then
                        c.BackColor = Color.Transparent
                        c.ForeColor = .ColTesti
                    ElseIf c.BorderStyle = BorderStyle.Fixed3D Then
                        c.BackColor = .ColDett
                        c.ForeColor = .ColDettTesti
                    End If
                ElseIf TypeOf ctl Is RadioButton OrElse TypeOf ctl Is CheckBox Then
                    ctl.BackColor = .ColSfondo
                    ctl.ForeColor = .ColTesti

                ElseIf TypeOf ctl Is GroupBox OrElse TypeOf ctl Is Panel OrElse TypeOf ctl Is TabControl OrElse
                    TypeOf ctl Is TabPage OrElse TypeOf ctl Is TableLayoutPanel OrElse TypeOf ctl Is SplitContainer OrElse
                    TypeOf ctl Is SplitterPanel Then
                    ctl.BackColor = .ColSfondo
                    ctl.ForeColor = .ColTesti
                    If ctl.Controls.OfType(Of Control).Any Then
                        ColControlli(ctl.Controls, frmCol)
                    End If

                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Controlla che in un certo oggetto sia contenuto un numero intero, senza virgola e senza segno.
    ''' In caso contrario riscrive una versione clean dell'oggetto.
    ''' </summary>
    ''' <param name="cella">oggetto da controllare</param>
    ''' <param name="bInt">1=controlla se intero</param>
    Public Shared Sub ValCella(ByRef cella As Object, Optional bInt As Byte = 0, Optional max As Double = -1.0, Optional min As Double = 0)
        Dim CH As Char
        If cella Is Nothing Then cella = "0"
        Dim sT As String = cella.ToString
        Dim sTNew As String = ""
        ' A filtered copy keeps digits only when bInt=1; otherwise it also keeps '.', ',', '-' and
        ' uppercase 'E'. For example, "12a.5" becomes "12.5", "1e3" becomes "13", and with bInt=1
        ' "-3" becomes "3".
        For i = 1 To sT.Length
            CH = sT(i - 1)
            If bInt = 1 Then
                If Char.IsDigit(CH) Then sTNew += CH
            Else
                If Char.IsDigit(CH) Or CH = "." Or CH = "," Or CH = "-" Or CH = "E" Then sTNew += CH
            End If
        Next
        If Not sTNew.Equals(sT) Then
            MessageBox.Show("Inserire un valore numerico")
            ' If nothing survives the filter, the cell becomes "0", so the range check below
            ' always has a number to read.
            If sTNew = "" Then sTNew = "0"
            cella = sTNew
        End If
        ' The range check runs only when min<max; the defaults, max -1 and min 0, skip it. A
        ' clamped cell receives the Double bound rather than text.
        If min < max Then
            If Val(ZenvozoUtil.VirgPunto(cella.ToString)) < min Then
                MessageBox.Show("Il numero deve essere ≥ " + min.ToString)
                cella = min
            End If
            If Val(ZenvozoUtil.VirgPunto(cella.ToString)) > max Then
                MessageBox.Show("Il numero deve essere ≤ " + max.ToString)
                cella = max
            End If
        End If
    End Sub

    ''' <summary>
    ''' Aggiunge righe a DataGridView per inserire mensilita.
    ''' </summary>
    ''' <param name="grd">DataGridView</param>
    ''' <param name="bTot">=1 Aggiunge riga totale</param>
    Public Shared Sub MesiGrd(ByRef grd As DataGridView, bTot As Byte)
        With grd
            ' The 12 month rows are appended, but rows 0-11 are labelled, so the grid is expected
            ' to start empty; the optional total row is index 12.
            .Rows.Add(12)
            For i = 1 To 12
                .Rows(i - 1).HeaderCell.Value = ZenvozoUtil.Mese(i)
            Next
            If bTot = 1 Then
                .Rows.Add()
                .Rows(12).HeaderCell.Value = "ANNUALE"
                .Rows(12).DefaultCellStyle.BackColor = Color.LightGray
            End If
            .CurrentCell = Nothing
        End With
    End Sub
    ''' <summary>
    ''' Modifica la posizione di una label sopra una colonna di una datagridview.
    ''' </summary>
    ''' <param name="lbl">Label</param>
    ''' <param name="grd">DataGridView</param>
    ''' <param name="n">Indice della colonna su cui indire</param>
    Sub PosLblGrd(lbl As Label, grd As DataGridView, n As Integer)
        With grd
            ' x starts at the grid's left edge plus the row-header width and adds only visible
            ' columns before n. With Left 10, headers 40, column 0 at 100 px and column 1 hidden,
            ' n=2 gives 150 before the scroll offset is subtracted.
            Dim x = .Left + .RowHeadersWidth

            For i = 0 To n - 1
                If .Columns(i).Visible Then x += .Columns(i).Width
            Next
            x -= grd.HorizontalScrollingOffset

            lbl.Left = x
        End With
        lbl.BackColor = grd.ColumnHeadersDefaultCellStyle.BackColor
    End Sub

    ''' <summary>
    ''' Dato un numero di colonna, restituisce la sua lettera Excel.
    ''' </summary>
    ''' <param name="col">Numero Colonna</param>
    ''' <returns></returns>
    Public Shared Function ColonnaLettera(ByVal col As Integer) As String
        Dim result = ""
        ' Subtracting 1 before Mod gives base 26 with no zero digit, so 26 gives "Z" and 27 gives
        ' "AA". Tracing 28: 27 Mod 26=1 gives "B", 27\26=1, then 0 gives "A", so the result is
        ' "AB". Zero or negative input returns "".
        While (col > 0)
            col -= 1
            result = Chr(Asc("A") + col Mod 26) & result
            col \= 26
        End While

        Return result
    End Function
    ''' <summary>
    ''' AZIONE OPPOSTA A ColonnaLettera: dato un nome di colonna, trova il suo numero. 
    ''' </summary>
    ''' <param name="colLettera">Lettera colonna</param>
    ''' <returns></returns>
    Public Shared Function LetteraColonna(ByVal colLettera As String) As Integer
        ' restituisce l'indice usando come base 1 la prima colonna
        If String.IsNullOrEmpty(colLettera) Then Return 0

        ' Each letter counts as a digit from 1 to 26, so "AB" gives 1*26+2=28. Empty input or any
        ' character outside A-Z after ToUpper returns 0.
        Dim result As Integer = 0
        colLettera = colLettera.ToUpper() ' per normalizzare l'input

        ' Ogni carattere rappresenta una 'cifra' in alfabeto A-Z
        For i As Integer = 0 To colLettera.Length - 1
            Dim c As Char = colLettera(i)

            ' controllo input valido
            If c < "A"c OrElse c > "Z"c Then Return 0

            ' Calcolo: assumiamo che A=1, B=2, eccetera
            result = result * 26 + (Asc(c) - Asc("A"c) + 1)
        Next

        Return result
    End Function

End Class
