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
        TreeView1 = New TreeView()
        RichTextBox1 = New RichTextBox()
        ButtonOpenReport = New Button()
        TextBoxNomeTracciato = New TextBox()
        Label1 = New Label()
        ButtonRefreshReport = New Button()
        lblTipoEnt = New Label()
        GroupBox1 = New GroupBox()
        dgProgressive = New DataGridView()
        Dato = New DataGridViewTextBoxColumn()
        Valore = New DataGridViewTextBoxColumn()
        GroupBox2 = New GroupBox()
        dgEdit = New DataGridView()
        Dato1 = New DataGridViewTextBoxColumn()
        Valore1 = New DataGridViewTextBoxColumn()
        salva = New DataGridViewButtonColumn()
        GroupBox3 = New GroupBox()
        dgVerifiche = New DataGridView()
        DataGridViewTextBoxColumn1 = New DataGridViewTextBoxColumn()
        DataGridViewTextBoxColumn2 = New DataGridViewTextBoxColumn()
        Min = New DataGridViewTextBoxColumn()
        Max = New DataGridViewTextBoxColumn()
        GroupBox1.SuspendLayout()
        CType(dgProgressive, ComponentModel.ISupportInitialize).BeginInit()
        GroupBox2.SuspendLayout()
        CType(dgEdit, ComponentModel.ISupportInitialize).BeginInit()
        GroupBox3.SuspendLayout()
        CType(dgVerifiche, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' TreeView1
        ' 
        TreeView1.BorderStyle = BorderStyle.FixedSingle
        TreeView1.Location = New Point(3, 70)
        TreeView1.Margin = New Padding(3, 4, 3, 4)
        TreeView1.Name = "TreeView1"
        TreeView1.Size = New Size(380, 430)
        TreeView1.TabIndex = 1
        ' 
        ' RichTextBox1
        ' 
        RichTextBox1.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left
        RichTextBox1.BackColor = SystemColors.Window
        RichTextBox1.BorderStyle = BorderStyle.None
        RichTextBox1.Location = New Point(5, 505)
        RichTextBox1.Margin = New Padding(1)
        RichTextBox1.Name = "RichTextBox1"
        RichTextBox1.ReadOnly = True
        RichTextBox1.Size = New Size(378, 311)
        RichTextBox1.TabIndex = 3
        RichTextBox1.Text = ""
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
        ' Label1
        ' 
        Label1.AutoSize = True
        Label1.Location = New Point(3, 18)
        Label1.Name = "Label1"
        Label1.Size = New Size(69, 20)
        Label1.TabIndex = 6
        Label1.Text = "Tracciato"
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
        ' GroupBox1
        ' 
        GroupBox1.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        GroupBox1.Controls.Add(dgProgressive)
        GroupBox1.Location = New Point(389, 72)
        GroupBox1.Name = "GroupBox1"
        GroupBox1.Size = New Size(603, 297)
        GroupBox1.TabIndex = 12
        GroupBox1.TabStop = False
        GroupBox1.Text = "Dati geometrici"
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
        ' GroupBox2
        ' 
        GroupBox2.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        GroupBox2.Controls.Add(dgEdit)
        GroupBox2.Location = New Point(389, 375)
        GroupBox2.Name = "GroupBox2"
        GroupBox2.Size = New Size(603, 95)
        GroupBox2.TabIndex = 13
        GroupBox2.TabStop = False
        GroupBox2.Text = "Dati editabili"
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
        ' GroupBox3
        ' 
        GroupBox3.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        GroupBox3.Controls.Add(dgVerifiche)
        GroupBox3.Location = New Point(389, 476)
        GroupBox3.Name = "GroupBox3"
        GroupBox3.Size = New Size(603, 346)
        GroupBox3.TabIndex = 14
        GroupBox3.TabStop = False
        GroupBox3.Text = "Verifiche"
        ' 
        ' dgVerifiche
        ' 
        dgVerifiche.AllowUserToAddRows = False
        dgVerifiche.AllowUserToDeleteRows = False
        dgVerifiche.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        dgVerifiche.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        dgVerifiche.Columns.AddRange(New DataGridViewColumn() {DataGridViewTextBoxColumn1, DataGridViewTextBoxColumn2, Min, Max})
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
        ' DataGridViewTextBoxColumn1
        ' 
        DataGridViewTextBoxColumn1.HeaderText = "Verifica"
        DataGridViewTextBoxColumn1.MinimumWidth = 6
        DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        DataGridViewTextBoxColumn1.ReadOnly = True
        DataGridViewTextBoxColumn1.Width = 250
        ' 
        ' DataGridViewTextBoxColumn2
        ' 
        DataGridViewTextBoxColumn2.HeaderText = "Valore"
        DataGridViewTextBoxColumn2.MinimumWidth = 6
        DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        DataGridViewTextBoxColumn2.ReadOnly = True
        DataGridViewTextBoxColumn2.Width = 125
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
        Controls.Add(GroupBox2)
        Controls.Add(GroupBox3)
        Controls.Add(GroupBox1)
        Controls.Add(lblTipoEnt)
        Controls.Add(ButtonRefreshReport)
        Controls.Add(Label1)
        Controls.Add(TextBoxNomeTracciato)
        Controls.Add(ButtonOpenReport)
        Controls.Add(RichTextBox1)
        Controls.Add(TreeView1)
        Margin = New Padding(3, 4, 3, 4)
        Name = "FormMostraRisultatiAnalisi"
        Size = New Size(1007, 838)
        GroupBox1.ResumeLayout(False)
        CType(dgProgressive, ComponentModel.ISupportInitialize).EndInit()
        GroupBox2.ResumeLayout(False)
        CType(dgEdit, ComponentModel.ISupportInitialize).EndInit()
        GroupBox3.ResumeLayout(False)
        CType(dgVerifiche, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Friend WithEvents TreeView1 As TreeView
    Friend WithEvents RichTextBox1 As RichTextBox
    Friend WithEvents ButtonOpenReport As Button
    Friend WithEvents TextBoxNomeTracciato As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents ButtonRefreshReport As Button
    Friend WithEvents lblTipoEnt As Label
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents dgProgressive As DataGridView
    Friend WithEvents dgEdit As DataGridView
    Friend WithEvents dgVerifiche As DataGridView
    Friend WithEvents Dato As DataGridViewTextBoxColumn
    Friend WithEvents Valore As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn1 As DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As DataGridViewTextBoxColumn
    Friend WithEvents Min As DataGridViewTextBoxColumn
    Friend WithEvents Max As DataGridViewTextBoxColumn
    Friend WithEvents Dato1 As DataGridViewTextBoxColumn
    Friend WithEvents Valore1 As DataGridViewTextBoxColumn
    Friend WithEvents salva As DataGridViewButtonColumn
End Class
