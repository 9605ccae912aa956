<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormMostraRisultatiAnalisi
    Inherits System.Windows.Forms.UserControl

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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
    'Non modificarla con l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.TreeViewRisultati = New System.Windows.Forms.TreeView()
        Me.RichTextBoxGuida = New System.Windows.Forms.RichTextBox()
        Me.ButtonOpenReport = New System.Windows.Forms.Button()
        Me.TextBoxNomeTracciato = New System.Windows.Forms.TextBox()
        Me.lblTracciato = New System.Windows.Forms.Label()
        Me.ButtonRefreshReport = New System.Windows.Forms.Button()
        Me.ComboTratte = New System.Windows.Forms.ComboBox()
        Me.lblTratte = New System.Windows.Forms.Label()
        Me.ButtonInsertTable = New System.Windows.Forms.Button()
        Me.lblTipoEnt = New System.Windows.Forms.Label()
        Me.GroupBoxDatiGeometrici = New System.Windows.Forms.GroupBox()
        Me.dgProgressive = New System.Windows.Forms.DataGridView()
        Me.Dato = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Valore = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GroupBoxDatiEditabili = New System.Windows.Forms.GroupBox()
        Me.dgEdit = New System.Windows.Forms.DataGridView()
        Me.Dato1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Valore1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.salva = New System.Windows.Forms.DataGridViewButtonColumn()
        Me.GroupBoxVerifiche = New System.Windows.Forms.GroupBox()
        Me.dgVerifiche = New System.Windows.Forms.DataGridView()
        Me.Verifica = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Valore2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Min = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Max = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lblRanghi = New System.Windows.Forms.Label()
        Me.ComboRanghi = New System.Windows.Forms.ComboBox()
        Me.GroupBoxDatiGeometrici.SuspendLayout()
        CType(Me.dgProgressive, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxDatiEditabili.SuspendLayout()
        CType(Me.dgEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxVerifiche.SuspendLayout()
        CType(Me.dgVerifiche, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TreeViewRisultati
        '
        Me.TreeViewRisultati.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TreeViewRisultati.Location = New System.Drawing.Point(8, 133)
        Me.TreeViewRisultati.Name = "TreeViewRisultati"
        Me.TreeViewRisultati.Size = New System.Drawing.Size(355, 689)
        Me.TreeViewRisultati.TabIndex = 1
        '
        'RichTextBoxGuida
        '
        Me.RichTextBoxGuida.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.RichTextBoxGuida.BackColor = System.Drawing.SystemColors.Window
        Me.RichTextBoxGuida.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RichTextBoxGuida.Location = New System.Drawing.Point(32, 609)
        Me.RichTextBoxGuida.Margin = New System.Windows.Forms.Padding(1, 2, 1, 2)
        Me.RichTextBoxGuida.Name = "RichTextBoxGuida"
        Me.RichTextBoxGuida.ReadOnly = True
        Me.RichTextBoxGuida.Size = New System.Drawing.Size(309, 86)
        Me.RichTextBoxGuida.TabIndex = 3
        Me.RichTextBoxGuida.Text = ""
        Me.RichTextBoxGuida.Visible = False
        '
        'ButtonOpenReport
        '
        Me.ButtonOpenReport.Location = New System.Drawing.Point(539, 9)
        Me.ButtonOpenReport.Name = "ButtonOpenReport"
        Me.ButtonOpenReport.Size = New System.Drawing.Size(125, 30)
        Me.ButtonOpenReport.TabIndex = 4
        Me.ButtonOpenReport.Text = "Apre Report"
        Me.ButtonOpenReport.UseVisualStyleBackColor = True
        '
        'TextBoxNomeTracciato
        '
        Me.TextBoxNomeTracciato.BackColor = System.Drawing.SystemColors.Window
        Me.TextBoxNomeTracciato.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBoxNomeTracciato.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxNomeTracciato.Location = New System.Drawing.Point(8, 32)
        Me.TextBoxNomeTracciato.Name = "TextBoxNomeTracciato"
        Me.TextBoxNomeTracciato.ReadOnly = True
        Me.TextBoxNomeTracciato.Size = New System.Drawing.Size(353, 19)
        Me.TextBoxNomeTracciato.TabIndex = 5
        '
        'lblTracciato
        '
        Me.lblTracciato.AutoSize = True
        Me.lblTracciato.Location = New System.Drawing.Point(4, 9)
        Me.lblTracciato.Name = "lblTracciato"
        Me.lblTracciato.Size = New System.Drawing.Size(69, 20)
        Me.lblTracciato.TabIndex = 6
        Me.lblTracciato.Text = "Tracciato"
        '
        'ButtonRefreshReport
        '
        Me.ButtonRefreshReport.Location = New System.Drawing.Point(389, 9)
        Me.ButtonRefreshReport.Name = "ButtonRefreshReport"
        Me.ButtonRefreshReport.Size = New System.Drawing.Size(144, 30)
        Me.ButtonRefreshReport.TabIndex = 7
        Me.ButtonRefreshReport.Text = "Aggiorna Report"
        Me.ButtonRefreshReport.UseVisualStyleBackColor = True
        '
        'ComboTratte
        '
        Me.ComboTratte.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboTratte.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboTratte.FormattingEnabled = True
        Me.ComboTratte.Location = New System.Drawing.Point(8, 89)
        Me.ComboTratte.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ComboTratte.Name = "ComboTratte"
        Me.ComboTratte.Size = New System.Drawing.Size(260, 24)
        Me.ComboTratte.TabIndex = 8
        '
        'lblTratte
        '
        Me.lblTratte.AutoSize = True
        Me.lblTratte.Location = New System.Drawing.Point(4, 64)
        Me.lblTratte.Name = "lblTratte"
        Me.lblTratte.Size = New System.Drawing.Size(47, 20)
        Me.lblTratte.TabIndex = 9
        Me.lblTratte.Text = "Tratta"
        '
        'ButtonInsertTable
        '
        Me.ButtonInsertTable.Location = New System.Drawing.Point(670, 9)
        Me.ButtonInsertTable.Name = "ButtonInsertTable"
        Me.ButtonInsertTable.Size = New System.Drawing.Size(125, 30)
        Me.ButtonInsertTable.TabIndex = 10
        Me.ButtonInsertTable.Text = "Inserisce Tabella"
        Me.ButtonInsertTable.UseVisualStyleBackColor = True
        '
        'lblTipoEnt
        '
        Me.lblTipoEnt.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTipoEnt.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTipoEnt.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblTipoEnt.Location = New System.Drawing.Point(582, 41)
        Me.lblTipoEnt.Name = "lblTipoEnt"
        Me.lblTipoEnt.Size = New System.Drawing.Size(410, 28)
        Me.lblTipoEnt.TabIndex = 11
        Me.lblTipoEnt.Text = "Tipo entità"
        Me.lblTipoEnt.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GroupBoxDatiGeometrici
        '
        Me.GroupBoxDatiGeometrici.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxDatiGeometrici.Controls.Add(Me.dgProgressive)
        Me.GroupBoxDatiGeometrici.Location = New System.Drawing.Point(389, 72)
        Me.GroupBoxDatiGeometrici.Name = "GroupBoxDatiGeometrici"
        Me.GroupBoxDatiGeometrici.Size = New System.Drawing.Size(603, 297)
        Me.GroupBoxDatiGeometrici.TabIndex = 12
        Me.GroupBoxDatiGeometrici.TabStop = False
        Me.GroupBoxDatiGeometrici.Text = "Dati geometrici"
        '
        'dgProgressive
        '
        Me.dgProgressive.AllowUserToAddRows = False
        Me.dgProgressive.AllowUserToDeleteRows = False
        Me.dgProgressive.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgProgressive.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgProgressive.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Dato, Me.Valore})
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.InactiveCaption
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgProgressive.DefaultCellStyle = DataGridViewCellStyle1
        Me.dgProgressive.Location = New System.Drawing.Point(6, 26)
        Me.dgProgressive.Name = "dgProgressive"
        Me.dgProgressive.ReadOnly = True
        Me.dgProgressive.RowHeadersVisible = False
        Me.dgProgressive.RowHeadersWidth = 51
        Me.dgProgressive.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dgProgressive.Size = New System.Drawing.Size(591, 265)
        Me.dgProgressive.TabIndex = 1
        '
        'Dato
        '
        Me.Dato.HeaderText = "Dato"
        Me.Dato.MinimumWidth = 6
        Me.Dato.Name = "Dato"
        Me.Dato.ReadOnly = True
        Me.Dato.Width = 200
        '
        'Valore
        '
        Me.Valore.HeaderText = "Valore"
        Me.Valore.MinimumWidth = 6
        Me.Valore.Name = "Valore"
        Me.Valore.ReadOnly = True
        Me.Valore.Width = 250
        '
        'GroupBoxDatiEditabili
        '
        Me.GroupBoxDatiEditabili.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxDatiEditabili.Controls.Add(Me.dgEdit)
        Me.GroupBoxDatiEditabili.Location = New System.Drawing.Point(389, 375)
        Me.GroupBoxDatiEditabili.Name = "GroupBoxDatiEditabili"
        Me.GroupBoxDatiEditabili.Size = New System.Drawing.Size(603, 95)
        Me.GroupBoxDatiEditabili.TabIndex = 13
        Me.GroupBoxDatiEditabili.TabStop = False
        Me.GroupBoxDatiEditabili.Text = "Dati editabili"
        '
        'dgEdit
        '
        Me.dgEdit.AllowUserToAddRows = False
        Me.dgEdit.AllowUserToDeleteRows = False
        Me.dgEdit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgEdit.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgEdit.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Dato1, Me.Valore1, Me.salva})
        Me.dgEdit.Location = New System.Drawing.Point(6, 26)
        Me.dgEdit.Name = "dgEdit"
        Me.dgEdit.RowHeadersVisible = False
        Me.dgEdit.RowHeadersWidth = 51
        Me.dgEdit.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dgEdit.Size = New System.Drawing.Size(591, 63)
        Me.dgEdit.TabIndex = 0
        '
        'Dato1
        '
        Me.Dato1.HeaderText = "Dato"
        Me.Dato1.MinimumWidth = 6
        Me.Dato1.Name = "Dato1"
        Me.Dato1.Width = 200
        '
        'Valore1
        '
        Me.Valore1.HeaderText = "Valore"
        Me.Valore1.MinimumWidth = 6
        Me.Valore1.Name = "Valore1"
        Me.Valore1.Width = 250
        '
        'salva
        '
        Me.salva.HeaderText = ""
        Me.salva.MinimumWidth = 6
        Me.salva.Name = "salva"
        Me.salva.Width = 125
        '
        'GroupBoxVerifiche
        '
        Me.GroupBoxVerifiche.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxVerifiche.Controls.Add(Me.dgVerifiche)
        Me.GroupBoxVerifiche.Location = New System.Drawing.Point(389, 476)
        Me.GroupBoxVerifiche.Name = "GroupBoxVerifiche"
        Me.GroupBoxVerifiche.Size = New System.Drawing.Size(603, 346)
        Me.GroupBoxVerifiche.TabIndex = 14
        Me.GroupBoxVerifiche.TabStop = False
        Me.GroupBoxVerifiche.Text = "Verifiche"
        '
        'dgVerifiche
        '
        Me.dgVerifiche.AllowUserToAddRows = False
        Me.dgVerifiche.AllowUserToDeleteRows = False
        Me.dgVerifiche.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgVerifiche.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgVerifiche.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Verifica, Me.Valore2, Me.Min, Me.Max})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.InactiveCaption
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgVerifiche.DefaultCellStyle = DataGridViewCellStyle2
        Me.dgVerifiche.Location = New System.Drawing.Point(6, 26)
        Me.dgVerifiche.MultiSelect = False
        Me.dgVerifiche.Name = "dgVerifiche"
        Me.dgVerifiche.ReadOnly = True
        Me.dgVerifiche.RowHeadersVisible = False
        Me.dgVerifiche.RowHeadersWidth = 51
        Me.dgVerifiche.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dgVerifiche.Size = New System.Drawing.Size(591, 314)
        Me.dgVerifiche.TabIndex = 2
        '
        'Verifica
        '
        Me.Verifica.HeaderText = "Verifica"
        Me.Verifica.MinimumWidth = 6
        Me.Verifica.Name = "Verifica"
        Me.Verifica.ReadOnly = True
        Me.Verifica.Width = 250
        '
        'Valore2
        '
        Me.Valore2.HeaderText = "Valore"
        Me.Valore2.MinimumWidth = 6
        Me.Valore2.Name = "Valore2"
        Me.Valore2.ReadOnly = True
        Me.Valore2.Width = 125
        '
        'Min
        '
        Me.Min.HeaderText = "Min"
        Me.Min.MinimumWidth = 6
        Me.Min.Name = "Min"
        Me.Min.ReadOnly = True
        Me.Min.Width = 125
        '
        'Max
        '
        Me.Max.HeaderText = "Max"
        Me.Max.MinimumWidth = 6
        Me.Max.Name = "Max"
        Me.Max.ReadOnly = True
        Me.Max.Width = 125
        '
        'lblRanghi
        '
        Me.lblRanghi.AutoSize = True
        Me.lblRanghi.Location = New System.Drawing.Point(276, 64)
        Me.lblRanghi.Name = "lblRanghi"
        Me.lblRanghi.Size = New System.Drawing.Size(52, 20)
        Me.lblRanghi.TabIndex = 16
        Me.lblRanghi.Text = "Rango"
        '
        'ComboRanghi
        '
        Me.ComboRanghi.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboRanghi.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboRanghi.FormattingEnabled = True
        Me.ComboRanghi.Location = New System.Drawing.Point(276, 89)
        Me.ComboRanghi.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.ComboRanghi.Name = "ComboRanghi"
        Me.ComboRanghi.Size = New System.Drawing.Size(87, 24)
        Me.ComboRanghi.TabIndex = 15
        '
        'FormMostraRisultatiAnalisi
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.lblRanghi)
        Me.Controls.Add(Me.GroupBoxVerifiche)
        Me.Controls.Add(Me.GroupBoxDatiEditabili)
        Me.Controls.Add(Me.ComboRanghi)
        Me.Controls.Add(Me.GroupBoxDatiGeometrici)
        Me.Controls.Add(Me.lblTipoEnt)
        Me.Controls.Add(Me.ButtonInsertTable)
        Me.Controls.Add(Me.lblTratte)
        Me.Controls.Add(Me.ComboTratte)
        Me.Controls.Add(Me.ButtonRefreshReport)
        Me.Controls.Add(Me.lblTracciato)
        Me.Controls.Add(Me.TextBoxNomeTracciato)
        Me.Controls.Add(Me.ButtonOpenReport)
        Me.Controls.Add(Me.RichTextBoxGuida)
        Me.Controls.Add(Me.TreeViewRisultati)
        Me.Name = "FormMostraRisultatiAnalisi"
        Me.Size = New System.Drawing.Size(1007, 838)
        Me.GroupBoxDatiGeometrici.ResumeLayout(False)
        CType(Me.dgProgressive, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxDatiEditabili.ResumeLayout(False)
        CType(Me.dgEdit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxVerifiche.ResumeLayout(False)
        CType(Me.dgVerifiche, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TreeViewRisultati As TreeView
    Friend WithEvents RichTextBoxGuida As RichTextBox
    Friend WithEvents ButtonOpenReport As Button
    Friend WithEvents TextBoxNomeTracciato As TextBox
    Friend WithEvents lblTracciato As Label
    Friend WithEvents ButtonRefreshReport As Button
    Friend WithEvents ComboTratte As ComboBox
    Friend WithEvents lblTratte As Label
    Friend WithEvents ButtonInsertTable As Button
    Friend WithEvents lblTipoEnt As Label
    Friend WithEvents GroupBoxDatiGeometrici As GroupBox
    Friend WithEvents dgProgressive As DataGridView
    Friend WithEvents GroupBoxDatiEditabili As GroupBox
    Friend WithEvents dgEdit As DataGridView
    Friend WithEvents GroupBoxVerifiche As GroupBox
    Friend WithEvents dgVerifiche As DataGridView
    Friend WithEvents Dato As DataGridViewTextBoxColumn
    Friend WithEvents Valore As DataGridViewTextBoxColumn
    Friend WithEvents Verifica As DataGridViewTextBoxColumn
    Friend WithEvents Valore2 As DataGridViewTextBoxColumn
    Friend WithEvents Min As DataGridViewTextBoxColumn
    Friend WithEvents Max As DataGridViewTextBoxColumn
    Friend WithEvents Dato1 As DataGridViewTextBoxColumn
    Friend WithEvents Valore1 As DataGridViewTextBoxColumn
    Friend WithEvents salva As DataGridViewButtonColumn
    Friend WithEvents lblRanghi As Label
    Friend WithEvents ComboRanghi As ComboBox
End Class
