<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FormMostraRisultatiAnalisi
    Inherits System.Windows.Forms.UserControl

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()>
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

    'NOTA: la procedura che segue è richiesta da Progettazione componenti di Windows Form
    'Può essere modificata in Progettazione componenti di Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        TreeViewRisultati = New TreeView()
        RichTextBoxGuida = New RichTextBox()
        ButtonOpenReport = New Button()
        TextBoxNomeTracciato = New TextBox()
        lblTracciato = New Label()
        ButtonRefreshReport = New Button()
        lblTipoEnt = New Label()
        GroupBoxDatiGeometrici = New GroupBox()
        dgProgressive = New DataGridView()
        Dato = New DataGridViewTextBoxColumn()
        Valore = New DataGridViewTextBoxColumn()
        GroupBoxDatiEditabili = New GroupBox()
        dgEdit = New DataGridView()
        Dato1 = New DataGridViewTextBoxColumn()
        Valore1 = New DataGridViewTextBoxColumn()
        salva = New DataGridViewButtonColumn()
        GroupBoxVerifiche = New GroupBox()
        dgVerifiche = New DataGridView()
        Verifica = New DataGridViewTextBoxColumn()
        Valore2 = New DataGridViewTextBoxColumn()
        Min = New DataGridViewTextBoxColumn()
        Max = New DataGridViewTextBoxColumn()
        GroupBoxDatiGeometrici.SuspendLayout()
        CType(dgProgressive, ComponentModel.ISupportInitialize).BeginInit()
        GroupBoxDatiEditabili.SuspendLayout()
        CType(dgEdit, ComponentModel.ISupportInitialize).BeginInit()
        GroupBoxVerifiche.SuspendLayout()
        CType(dgVerifiche, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' TreeViewRisultati
        ' 
        TreeViewRisultati.BorderStyle = BorderStyle.FixedSingle
        TreeViewRisultati.Location = New Point(3, 70)
        TreeViewRisultati.Margin = New Padding(3, 4, 3, 4)
        TreeViewRisultati.Name = "TreeViewRisultati"
        TreeViewRisultati.Size = New Size(380, 430)
        TreeViewRisultati.TabIndex = 1
        ' 
        ' RichTextBoxGuida
        ' 
        RichTextBoxGuida.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left
        RichTextBoxGuida.BackColor = SystemColors.Window
        RichTextBoxGuida.BorderStyle = BorderStyle.None
        RichTextBoxGuida.Location = New Point(5, 505)
        RichTextBoxGuida.Margin = New Padding(1)
        RichTextBoxGuida.Name = "RichTextBoxGuida"
        RichTextBoxGuida.ReadOnly = True
        RichTextBoxGuida.Size = New Size(378, 311)
        RichTextBoxGuida.TabIndex = 3
        RichTextBoxGuida.Text = ""
        ' 
        ' ButtonOpenReport
        ' 
        ButtonOpenReport.Location = New Point(527, 27)
        ButtonOpenReport.Margin = New Padding(3, 4, 3, 4)
        ButtonOpenReport.Name = "ButtonOpenReport"
        ButtonOpenReport.Size = New Size(126, 31)
        ButtonOpenReport.TabIndex = 4
        ButtonOpenReport.Text = "Apre Report"
        ButtonOpenReport.UseVisualStyleBackColor = True
        ' 
        ' TextBoxNomeTracciato
        ' 
        TextBoxNomeTracciato.BackColor = SystemColors.Window
        TextBoxNomeTracciato.BorderStyle = BorderStyle.None
        TextBoxNomeTracciato.Font = New Font("Microsoft Sans Serif", 8F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        TextBoxNomeTracciato.Location = New Point(6, 42)
        TextBoxNomeTracciato.Margin = New Padding(3, 4, 3, 4)
        TextBoxNomeTracciato.Name = "TextBoxNomeTracciato"
        TextBoxNomeTracciato.ReadOnly = True
        TextBoxNomeTracciato.Size = New Size(377, 16)
        TextBoxNomeTracciato.TabIndex = 5
        ' 
        ' lblTracciato
        ' 
        lblTracciato.AutoSize = True
        lblTracciato.Location = New Point(3, 18)
        lblTracciato.Name = "lblTracciato"
        lblTracciato.Size = New Size(69, 20)
        lblTracciato.TabIndex = 6
        lblTracciato.Text = "Tracciato"
        ' 
        ' ButtonRefreshReport
        ' 
        ButtonRefreshReport.Location = New Point(395, 27)
        ButtonRefreshReport.Margin = New Padding(3, 4, 3, 4)
        ButtonRefreshReport.Name = "ButtonRefreshReport"
        ButtonRefreshReport.Size = New Size(126, 31)
        ButtonRefreshReport.TabIndex = 7
        ButtonRefreshReport.Text = "Aggiorna Report"
        ButtonRefreshReport.UseVisualStyleBackColor = True
        ' 
        ' lblTipoEnt
        ' 
        lblTipoEnt.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        lblTipoEnt.Font = New Font("Segoe UI", 12F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        lblTipoEnt.ImageAlign = ContentAlignment.MiddleRight
        lblTipoEnt.Location = New Point(659, 41)
        lblTipoEnt.Name = "lblTipoEnt"
        lblTipoEnt.Size = New Size(333, 28)
        lblTipoEnt.TabIndex = 11
        lblTipoEnt.Text = "Tipo entità"
        lblTipoEnt.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' GroupBoxDatiGeometrici
        ' 
        GroupBoxDatiGeometrici.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        GroupBoxDatiGeometrici.Controls.Add(dgProgressive)
        GroupBoxDatiGeometrici.Location = New Point(389, 72)
        GroupBoxDatiGeometrici.Name = "GroupBoxDatiGeometrici"
        GroupBoxDatiGeometrici.Size = New Size(603, 297)
        GroupBoxDatiGeometrici.TabIndex = 12
        GroupBoxDatiGeometrici.TabStop = False
        GroupBoxDatiGeometrici.Text = "Dati geometrici"
        ' 
        ' dgProgressive
        ' 
        dgProgressive.AllowUserToAddRows = False
        dgProgressive.AllowUserToDeleteRows = False
        dgProgressive.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        dgProgressive.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        dgProgressive.Columns.AddRange(New DataGridViewColumn() {Dato, Valore})
        DataGridViewCellStyle1.Alignment = DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = SystemColors.InactiveCaption
        DataGridViewCellStyle1.Font = New Font("Segoe UI", 9F)
        DataGridViewCellStyle1.ForeColor = SystemColors.ControlText
        DataGridViewCellStyle1.SelectionBackColor = SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = DataGridViewTriState.False
        dgProgressive.DefaultCellStyle = DataGridViewCellStyle1
        dgProgressive.Location = New Point(6, 26)
        dgProgressive.Name = "dgProgressive"
        dgProgressive.ReadOnly = True
        dgProgressive.RowHeadersVisible = False
        dgProgressive.RowHeadersWidth = 51
        dgProgressive.SelectionMode = DataGridViewSelectionMode.CellSelect
        dgProgressive.Size = New Size(591, 265)
        dgProgressive.TabIndex = 1
        ' 
        ' Dato
        ' 
        Dato.HeaderText = "Dato"
        Dato.MinimumWidth = 6
        Dato.Name = "Dato"
        Dato.ReadOnly = True
        Dato.Width = 200
        ' 
        ' Valore
        ' 
        Valore.HeaderText = "Valore"
        Valore.MinimumWidth = 6
        Valore.Name = "Valore"
        Valore.ReadOnly = True
        Valore.Width = 250
        ' 
        ' GroupBoxDatiEditabili
        ' 
        GroupBoxDatiEditabili.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        GroupBoxDatiEditabili.Controls.Add(dgEdit)
        GroupBoxDatiEditabili.Location = New Point(389, 375)
        GroupBoxDatiEditabili.Name = "GroupBoxDatiEditabili"
        GroupBoxDatiEditabili.Size = New Size(603, 95)
        GroupBoxDatiEditabili.TabIndex = 13
        GroupBoxDatiEditabili.TabStop = False
        GroupBoxDatiEditabili.Text = "Dati editabili"
        ' 
        ' dgEdit
        ' 
        dgEdit.AllowUserToAddRows = False
        dgEdit.AllowUserToDeleteRows = False
        dgEdit.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        dgEdit.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        dgEdit.Columns.AddRange(New DataGridViewColumn() {Dato1, Valore1, salva})
        dgEdit.Location = New Point(6, 26)
        dgEdit.Name = "dgEdit"
        dgEdit.RowHeadersVisible = False
        dgEdit.RowHeadersWidth = 51
        dgEdit.SelectionMode = DataGridViewSelectionMode.CellSelect
        dgEdit.Size = New Size(591, 63)
        dgEdit.TabIndex = 0
        ' 
        ' Dato1
        ' 
        Dato1.HeaderText = "Dato"
        Dato1.MinimumWidth = 6
        Dato1.Name = "Dato1"
        Dato1.Width = 200
        ' 
        ' Valore1
        ' 
        Valore1.HeaderText = "Valore"
        Valore1.MinimumWidth = 6
        Valore1.Name = "Valore1"
        Valore1.Width = 250
        ' 
        ' salva
        ' 
        salva.HeaderText = ""
        salva.MinimumWidth = 6
        salva.Name = "salva"
        salva.Text = ""
        salva.Width = 125
        ' 
        ' GroupBoxVerifiche
        ' 
        GroupBoxVerifiche.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        GroupBoxVerifiche.Controls.Add(dgVerifiche)
        GroupBoxVerifiche.Location = New Point(389, 476)
        GroupBoxVerifiche.Name = "GroupBoxVerifiche"
        GroupBoxVerifiche.Size = New Size(603, 346)
        GroupBoxVerifiche.TabIndex = 14
        GroupBoxVerifiche.TabStop = False
        GroupBoxVerifiche.Text = "Verifiche"
        ' 
        ' dgVerifiche
        ' 
        dgVerifiche.AllowUserToAddRows = False
        dgVerifiche.AllowUserToDeleteRows = False
        dgVerifiche.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        dgVerifiche.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        dgVerifiche.Columns.AddRange(New DataGridViewColumn() {Verifica, Valore2, Min, Max})
        DataGridViewCellStyle2.Alignment = DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = SystemColors.InactiveCaption
        DataGridViewCellStyle2.Font = New Font("Segoe UI", 9F)
        DataGridViewCellStyle2.ForeColor = SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = DataGridViewTriState.False
        dgVerifiche.DefaultCellStyle = DataGridViewCellStyle2
        dgVerifiche.Location = New Point(6, 26)
        dgVerifiche.MultiSelect = False
        dgVerifiche.Name = "dgVerifiche"
        dgVerifiche.ReadOnly = True
        dgVerifiche.RowHeadersVisible = False
        dgVerifiche.RowHeadersWidth = 51
        dgVerifiche.SelectionMode = DataGridViewSelectionMode.CellSelect
        dgVerifiche.Size = New Size(591, 314)
        dgVerifiche.TabIndex = 2
        ' 
        ' Verifica
        ' 
        Verifica.HeaderText = "Verifica"
        Verifica.MinimumWidth = 6
        Verifica.Name = "Verifica"
        Verifica.ReadOnly = True
        Verifica.Width = 250
        ' 
        ' Valore2
        ' 
        Valore2.HeaderText = "Valore"
        Valore2.MinimumWidth = 6
        Valore2.Name = "Valore2"
        Valore2.ReadOnly = True
        Valore2.Width = 125
        ' 
        ' Min
        ' 
        Min.HeaderText = "Min"
        Min.MinimumWidth = 6
        Min.Name = "Min"
        Min.ReadOnly = True
        Min.Width = 125
        ' 
        ' Max
        ' 
        Max.HeaderText = "Max"
        Max.MinimumWidth = 6
        Max.Name = "Max"
        Max.ReadOnly = True
        Max.Width = 125
        ' 
        ' FormMostraRisultatiAnalisi
        ' 
        AutoScaleDimensions = New SizeF(8F, 20F)
        AutoScaleMode = AutoScaleMode.Font
        BorderStyle = BorderStyle.FixedSingle
        Controls.Add(GroupBoxDatiEditabili)
        Controls.Add(GroupBoxVerifiche)
        Controls.Add(GroupBoxDatiGeometrici)
        Controls.Add(lblTipoEnt)
        Controls.Add(ButtonRefreshReport)
        Controls.Add(lblTracciato)
        Controls.Add(TextBoxNomeTracciato)
        Controls.Add(ButtonOpenReport)
        Controls.Add(RichTextBoxGuida)
        Controls.Add(TreeViewRisultati)
        Margin = New Padding(3, 4, 3, 4)
        Name = "FormMostraRisultatiAnalisi"
        Size = New Size(1007, 838)
        GroupBoxDatiGeometrici.ResumeLayout(False)
        CType(dgProgressive, ComponentModel.ISupportInitialize).EndInit()
        GroupBoxDatiEditabili.ResumeLayout(False)
        CType(dgEdit, ComponentModel.ISupportInitialize).EndInit()
        GroupBoxVerifiche.ResumeLayout(False)
        CType(dgVerifiche, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Friend WithEvents TreeViewRisultati As TreeView
    Friend WithEvents RichTextBoxGuida As RichTextBox
    Friend WithEvents ButtonOpenReport As Button
    Friend WithEvents TextBoxNomeTracciato As TextBox
    Friend WithEvents lblTracciato As Label
    Friend WithEvents ButtonRefreshReport As Button
    Friend WithEvents lblTipoEnt As Label
    Friend WithEvents GroupBoxDatiGeometrici As GroupBox
    Friend WithEvents GroupBoxDatiEditabili As GroupBox
    Friend WithEvents GroupBoxVerifiche As GroupBox
    Friend WithEvents dgProgressive As DataGridView
    Friend WithEvents dgEdit As DataGridView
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
End Class
