<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmImportaExcel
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
		Me.GrdFoglio = New System.Windows.Forms.DataGridView()
		Me.GrdDati = New System.Windows.Forms.DataGridView()
		Me.colDato = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.colSel = New System.Windows.Forms.DataGridViewCheckBoxColumn()
		Me.colCol = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.lblGennaio = New System.Windows.Forms.Label()
		Me.NumGennaio = New System.Windows.Forms.NumericUpDown()
		Me.btnImporta = New System.Windows.Forms.Button()
		Me.btnChiudi = New System.Windows.Forms.Button()
		Me.PrgImporta = New System.Windows.Forms.ProgressBar()
		Me.LblImporta = New System.Windows.Forms.Label()
		CType(Me.GrdFoglio, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.GrdDati, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.NumGennaio, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'GrdFoglio
		'
		Me.GrdFoglio.AllowUserToAddRows = False
		Me.GrdFoglio.AllowUserToDeleteRows = False
		Me.GrdFoglio.Location = New System.Drawing.Point(12, 12)
		Me.GrdFoglio.Name = "GrdFoglio"
		Me.GrdFoglio.ReadOnly = True
		Me.GrdFoglio.Size = New System.Drawing.Size(460, 400)
		Me.GrdFoglio.TabIndex = 0
		'
		'GrdDati
		'
		Me.GrdDati.AllowUserToAddRows = False
		Me.GrdDati.AllowUserToDeleteRows = False
		Me.GrdDati.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colDato, Me.colSel, Me.colCol})
		Me.GrdDati.Location = New System.Drawing.Point(484, 40)
		Me.GrdDati.Name = "GrdDati"
		Me.GrdDati.RowHeadersVisible = False
		Me.GrdDati.Size = New System.Drawing.Size(300, 372)
		Me.GrdDati.TabIndex = 3
		'
		'colDato
		'
		Me.colDato.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
		Me.colDato.HeaderText = "Dato"
		Me.colDato.Name = "colDato"
		Me.colDato.ReadOnly = True
		'
		'colSel
		'
		Me.colSel.HeaderText = ""
		Me.colSel.Name = "colSel"
		Me.colSel.Width = 40
		'
		'colCol
		'
		Me.colCol.HeaderText = "Colonna"
		Me.colCol.Name = "colCol"
		Me.colCol.Width = 60
		'
		'lblGennaio
		'
		Me.lblGennaio.AutoSize = True
		Me.lblGennaio.Location = New System.Drawing.Point(484, 14)
		Me.lblGennaio.Name = "lblGennaio"
		Me.lblGennaio.Size = New System.Drawing.Size(90, 13)
		Me.lblGennaio.TabIndex = 1
		Me.lblGennaio.Text = "Riga di gennaio"
		'
		'NumGennaio
		'
		Me.NumGennaio.Location = New System.Drawing.Point(600, 12)
		Me.NumGennaio.Maximum = New Decimal(New Integer() {65536, 0, 0, 0})
		Me.NumGennaio.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
		Me.NumGennaio.Name = "NumGennaio"
		Me.NumGennaio.Size = New System.Drawing.Size(70, 20)
		Me.NumGennaio.TabIndex = 2
		Me.NumGennaio.Value = New Decimal(New Integer() {1, 0, 0, 0})
		'
		'btnImporta
		'
		Me.btnImporta.Location = New System.Drawing.Point(620, 424)
		Me.btnImporta.Name = "btnImporta"
		Me.btnImporta.Size = New System.Drawing.Size(80, 30)
		Me.btnImporta.TabIndex = 4
		Me.btnImporta.Text = "Importa"
		Me.btnImporta.UseVisualStyleBackColor = True
		'
		'btnChiudi
		'
		Me.btnChiudi.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.btnChiudi.Location = New System.Drawing.Point(704, 424)
		Me.btnChiudi.Name = "btnChiudi"
		Me.btnChiudi.Size = New System.Drawing.Size(80, 30)
		Me.btnChiudi.TabIndex = 5
		Me.btnChiudi.Text = "Chiudi"
		Me.btnChiudi.UseVisualStyleBackColor = True
		'
		'PrgImporta
		'
		Me.PrgImporta.Location = New System.Drawing.Point(12, 424)
		Me.PrgImporta.Name = "PrgImporta"
		Me.PrgImporta.Size = New System.Drawing.Size(300, 20)
		Me.PrgImporta.TabIndex = 6
		'
		'LblImporta
		'
		Me.LblImporta.AutoSize = True
		Me.LblImporta.Location = New System.Drawing.Point(320, 428)
		Me.LblImporta.Name = "LblImporta"
		Me.LblImporta.Size = New System.Drawing.Size(0, 13)
		Me.LblImporta.TabIndex = 7
		'
		'FrmImportaExcel
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
		Me.CancelButton = Me.btnChiudi
		Me.ClientSize = New System.Drawing.Size(796, 466)
		Me.Controls.Add(Me.LblImporta)
		Me.Controls.Add(Me.PrgImporta)
		Me.Controls.Add(Me.btnChiudi)
		Me.Controls.Add(Me.btnImporta)
		Me.Controls.Add(Me.NumGennaio)
		Me.Controls.Add(Me.lblGennaio)
		Me.Controls.Add(Me.GrdDati)
		Me.Controls.Add(Me.GrdFoglio)
		Me.Name = "FrmImportaExcel"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Importazione dati climatici da Excel"
		CType(Me.GrdFoglio, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.GrdDati, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.NumGennaio, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents GrdFoglio As DataGridView
	Friend WithEvents GrdDati As DataGridView
	Friend WithEvents colDato As DataGridViewTextBoxColumn
	Friend WithEvents colSel As DataGridViewCheckBoxColumn
	Friend WithEvents colCol As DataGridViewTextBoxColumn
	Friend WithEvents lblGennaio As Label
	Friend WithEvents NumGennaio As NumericUpDown
	Friend WithEvents btnImporta As Button
	Friend WithEvents btnChiudi As Button
	Friend WithEvents PrgImporta As ProgressBar
	Friend WithEvents LblImporta As Label
End Class
