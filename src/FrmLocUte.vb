' Lists the localities in a grid and deletes the ticked ones together with their hourly and
' monthly data. Carica fills the grid and resets the select-all box and delete button, the check
' handlers keep the button in step with the ticks, and BtnElim_Click reloads through Carica after
' deleting.
Imports System.Data.OleDb

Public Class FrmLocUte
    Sub New()

        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        Prog.ColForm(Me)
    End Sub
    Private Sub FrmLocUte_Load(sender As Object, e As EventArgs) Handles Me.Load
        Carica()
    End Sub
    Private Sub Carica()
        ' Unchecking ChkSel here raises its CheckedChanged handler, which clears every tick before
        ' the grid is rebuilt.
        btnElim.Enabled = False
        ChkSel.Checked = False

        Dim cmd As OleDbCommand = New OleDbCommand("SELECT IDloc,nome FROM localita ORDER BY nome", Prog.Clima.ConnCliUte)
        Dim r As OleDbDataReader
        r = cmd.ExecuteReader
        If Not r.IsClosed() Then
            GrdLoc.Rows.Clear()
            Do While r.Read
                GrdLoc.Rows.Add()
                ' The locality ID is kept in the row header cell, and BtnElim_Click reads it back
                ' with CInt.
                GrdLoc.Rows(GrdLoc.Rows.Count - 1).HeaderCell.Value = r("IDloc").ToString
                GrdLoc.Rows(GrdLoc.Rows.Count - 1).Cells(0).Value = r("nome").ToString
            Loop
        End If

        r.Close()
        ' Clearing the current cell leaves no row selected after loading.
        GrdLoc.CurrentCell = Nothing
    End Sub

    Private Sub BtnElim_Click(sender As Object, e As EventArgs) Handles btnElim.Click
        If MsgBox("Eliminare le località selezionate?", MsgBoxStyle.YesNo, "Elimina") = MsgBoxResult.No Then Exit Sub

        Dim row As DataGridViewRow
        ' Rows never ticked hold Nothing in colChk, and CBool(Nothing) is False, so they are
        ' skipped.
        For Each row In GrdLoc.Rows.OfType(Of DataGridViewRow)().Where(Function(x) CBool(x.Cells("colChk").Value))
            Dim IDloc As Integer = CInt(row.HeaderCell.Value)
            ' One command is reused for all three deletes by changing only its text.
            Dim cmd As OleDbCommand = New OleDbCommand(String.Format("DELETE FROM localita WHERE IDloc={0}", IDloc), Prog.Clima.ConnCliUte)
            cmd.ExecuteNonQuery()
            cmd.CommandText = String.Format("DELETE FROM datiOrari WHERE IDloc={0}", IDloc)
            cmd.ExecuteNonQuery()
            cmd.CommandText = String.Format("DELETE FROM datiMensili WHERE IDloc={0}", IDloc)
            cmd.ExecuteNonQuery()
        Next
        Carica()
    End Sub

    Private Sub ChkSel_CheckedChanged(sender As Object, e As EventArgs) Handles ChkSel.CheckedChanged
        Dim row As DataGridViewRow
        For Each row In GrdLoc.Rows
            row.Cells("colChk").Value = ChkSel.Checked
        Next
        ' With an empty grid the button stays disabled even when ChkSel is checked.
        btnElim.Enabled = ChkSel.Checked AndAlso GrdLoc.Rows.OfType(Of DataGridViewRow)().Any()
    End Sub

    Private Sub Grdloc_CellFormatting(sender As Object, e As EventArgs) Handles GrdLoc.CellFormatting
        Dim grd As DataGridView = CType(sender, DataGridView)
        ZenvozoGraf.DisegnaChkSelInGrd(ChkSel, grd, 0)
    End Sub

    Private Sub Grdloc_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles GrdLoc.CurrentCellDirtyStateChanged
        ' This skips edits in the header row and in columns left of colChk.
        If GrdLoc.CurrentCell.RowIndex < 0 OrElse GrdLoc.CurrentCell.ColumnIndex < GrdLoc.Columns.IndexOf(GrdLoc.Columns("colChk")) Then Exit Sub

        If GrdLoc.IsCurrentCellDirty Then
            If GrdLoc.CurrentCell.ColumnIndex = GrdLoc.Columns.IndexOf(GrdLoc.Columns("colChk")) Then
                ' Committing at once makes the cell's Value hold the new tick, so the Any check
                ' below sees it without leaving the cell.
                GrdLoc.CommitEdit(DataGridViewDataErrorContexts.Commit)
                btnElim.Enabled = GrdLoc.Rows.Cast(Of DataGridViewRow)().Any(Function(x) Convert.ToBoolean(x.Cells("colChk").Value))
            End If
        End If
    End Sub
End Class
