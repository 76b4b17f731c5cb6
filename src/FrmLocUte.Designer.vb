<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmLocUte
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GrdLoc = New System.Windows.Forms.DataGridView()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colchk = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.btnElim = New System.Windows.Forms.Button()
        Me.ChkSel = New System.Windows.Forms.CheckBox()
        CType(Me.GrdLoc, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GrdLoc
        '
        Me.GrdLoc.AllowUserToAddRows = False
        Me.GrdLoc.AllowUserToDeleteRows = False
        Me.GrdLoc.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.GrdLoc.ColumnHeadersHeight = 25
        Me.GrdLoc.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.GrdLoc.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DataGridViewTextBoxColumn1, Me.colchk})
        Me.GrdLoc.Location = New System.Drawing.Point(12, 58)
        Me.GrdLoc.Name = "GrdLoc"
        Me.GrdLoc.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders
        Me.GrdLoc.Size = New System.Drawing.Size(492, 280)
        Me.GrdLoc.TabIndex = 48
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn1.HeaderText = "Località"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.ReadOnly = True
        '
        'colchk
        '
        Me.colchk.HeaderText = ""
        Me.colchk.Name = "colChk"
        Me.colchk.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.colchk.Width = 50
        '
        'btnElim
        '
        Me.btnElim.Location = New System.Drawing.Point(424, 12)
        Me.btnElim.Name = "btnElim"
        Me.btnElim.Size = New System.Drawing.Size(80, 40)
        Me.btnElim.TabIndex = 1
        Me.btnElim.Text = "Elimina"
        Me.btnElim.UseVisualStyleBackColor = True
        '
        'ChkSel
        '
        Me.ChkSel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ChkSel.AutoSize = True
        Me.ChkSel.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ChkSel.Location = New System.Drawing.Point(472, 64)
        Me.ChkSel.Name = "ChkSel"
        Me.ChkSel.Size = New System.Drawing.Size(15, 14)
        Me.ChkSel.TabIndex = 2
        Me.ChkSel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ChkSel.UseVisualStyleBackColor = True
        '
        'FrmLocUte
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(516, 350)
        Me.Controls.Add(Me.ChkSel)
        Me.Controls.Add(Me.btnElim)
        Me.Controls.Add(Me.GrdLoc)
        Me.Name = "FrmLocUte"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Archivio dati climatici utente"
        CType(Me.GrdLoc, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GrdLoc As DataGridView
    Friend WithEvents btnElim As Button
    Friend WithEvents DataGridViewTextBoxColumn1 As DataGridViewTextBoxColumn
    Friend WithEvents colchk As DataGridViewCheckBoxColumn
    Friend WithEvents ChkSel As CheckBox
End Class
