<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FormTratte
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice..
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormTratte))
        label1 = New Label()
        cmbTipo = New ComboBox()
        btSalva = New Button()
        Label2 = New Label()
        Label3 = New Label()
        txtNomeTracciato = New TextBox()
        Label4 = New Label()
        Label5 = New Label()
        txtPrgStart = New TextBox()
        Label6 = New Label()
        txtPrgEnd = New TextBox()
        Label8 = New Label()
        Label9 = New Label()
        Label7 = New Label()
        txtVmin = New TextBox()
        txtVmax = New TextBox()
        txtImax = New TextBox()
        txtEmax = New TextBox()
        Label10 = New Label()
        cmbNE = New ComboBox()
        SuspendLayout()
        ' 
        ' label1
        ' 
        label1.AutoSize = True
        label1.Location = New Point(16, 86)
        label1.Margin = New Padding(4, 0, 4, 0)
        label1.Name = "label1"
        label1.Size = New Size(109, 20)
        label1.TabIndex = 5
        label1.Text = "Tipo Tracciato*"
        ' 
        ' cmbTipo
        ' 
        cmbTipo.DropDownStyle = ComboBoxStyle.DropDownList
        cmbTipo.FormattingEnabled = True
        cmbTipo.Items.AddRange(New Object() {"Circolazione Omotachica", "Circolazione Eterotachica"})
        cmbTipo.Location = New Point(17, 115)
        cmbTipo.Margin = New Padding(4, 5, 4, 5)
        cmbTipo.Name = "cmbTipo"
        cmbTipo.Size = New Size(343, 28)
        cmbTipo.TabIndex = 4
        ' 
        ' btSalva
        ' 
        btSalva.Location = New Point(232, 377)
        btSalva.Margin = New Padding(4, 5, 4, 5)
        btSalva.Name = "btSalva"
        btSalva.Size = New Size(155, 49)
        btSalva.TabIndex = 6
        btSalva.Text = "Salva"
        btSalva.UseVisualStyleBackColor = True
        ' 
        ' Label2
        ' 
        Label2.AutoSize = True
        Label2.Location = New Point(27, 262)
        Label2.Margin = New Padding(4, 0, 4, 0)
        Label2.Name = "Label2"
        Label2.Size = New Size(99, 20)
        Label2.TabIndex = 8
        Label2.Text = "Vmin (km/h)*:"
        ' 
        ' Label3
        ' 
        Label3.AutoSize = True
        Label3.Location = New Point(15, 14)
        Label3.Name = "Label3"
        Label3.Size = New Size(69, 20)
        Label3.TabIndex = 10
        Label3.Text = "Tracciato"
        ' 
        ' txtNomeTracciato
        ' 
        txtNomeTracciato.BackColor = SystemColors.Window
        txtNomeTracciato.BorderStyle = BorderStyle.None
        txtNomeTracciato.Font = New Font("Microsoft Sans Serif", 9F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        txtNomeTracciato.Location = New Point(17, 45)
        txtNomeTracciato.Name = "TextBoxNomeTracciato"
        txtNomeTracciato.ReadOnly = True
        txtNomeTracciato.Size = New Size(344, 17)
        txtNomeTracciato.TabIndex = 9
        ' 
        ' Label4
        ' 
        Label4.AutoSize = True
        Label4.Location = New Point(16, 403)
        Label4.Margin = New Padding(4, 0, 4, 0)
        Label4.Name = "Label4"
        Label4.Size = New Size(139, 20)
        Label4.TabIndex = 12
        Label4.Text = "* campi obbligatori"
        ' 
        ' Label5
        ' 
        Label5.AutoSize = True
        Label5.Location = New Point(383, 14)
        Label5.Name = "Label5"
        Label5.Size = New Size(124, 20)
        Label5.TabIndex = 14
        Label5.Text = "Progressiva inizio"
        ' 
        ' txtPrgStart
        ' 
        txtPrgStart.BackColor = SystemColors.Window
        txtPrgStart.BorderStyle = BorderStyle.None
        txtPrgStart.Font = New Font("Microsoft Sans Serif", 9F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        txtPrgStart.Location = New Point(385, 45)
        txtPrgStart.Name = "txtPrgStart"
        txtPrgStart.ReadOnly = True
        txtPrgStart.Size = New Size(219, 17)
        txtPrgStart.TabIndex = 13
        ' 
        ' Label6
        ' 
        Label6.AutoSize = True
        Label6.Location = New Point(383, 86)
        Label6.Name = "Label6"
        Label6.Size = New Size(113, 20)
        Label6.TabIndex = 16
        Label6.Text = "Progressiva fine"
        ' 
        ' txtPrgEnd
        ' 
        txtPrgEnd.BackColor = SystemColors.Window
        txtPrgEnd.BorderStyle = BorderStyle.None
        txtPrgEnd.Font = New Font("Microsoft Sans Serif", 9F, FontStyle.Bold, GraphicsUnit.Point, CByte(0))
        txtPrgEnd.Location = New Point(385, 117)
        txtPrgEnd.Name = "txtPrgEnd"
        txtPrgEnd.ReadOnly = True
        txtPrgEnd.Size = New Size(219, 17)
        txtPrgEnd.TabIndex = 15
        ' 
        ' Label8
        ' 
        Label8.AutoSize = True
        Label8.Location = New Point(311, 262)
        Label8.Margin = New Padding(4, 0, 4, 0)
        Label8.Name = "Label8"
        Label8.Size = New Size(84, 20)
        Label8.TabIndex = 18
        Label8.Text = "Imax (mm):"
        ' 
        ' Label9
        ' 
        Label9.AutoSize = True
        Label9.Location = New Point(23, 302)
        Label9.Margin = New Padding(4, 0, 4, 0)
        Label9.Name = "Label9"
        Label9.Size = New Size(102, 20)
        Label9.TabIndex = 19
        Label9.Text = "Vmax (km/h)*:"
        ' 
        ' Label7
        ' 
        Label7.AutoSize = True
        Label7.Location = New Point(305, 302)
        Label7.Margin = New Padding(4, 0, 4, 0)
        Label7.Name = "Label7"
        Label7.Size = New Size(88, 20)
        Label7.TabIndex = 20
        Label7.Text = "Emax (mm):"
        ' 
        ' txtVmin
        ' 
        txtVmin.Location = New Point(129, 257)
        txtVmin.Margin = New Padding(4, 5, 4, 5)
        txtVmin.Name = "txtVmin"
        txtVmin.Size = New Size(132, 27)
        txtVmin.TabIndex = 21
        ' 
        ' txtVmax
        ' 
        txtVmax.Location = New Point(129, 297)
        txtVmax.Margin = New Padding(4, 5, 4, 5)
        txtVmax.Name = "txtVmax"
        txtVmax.Size = New Size(132, 27)
        txtVmax.TabIndex = 22
        ' 
        ' txtImax
        ' 
        txtImax.Location = New Point(400, 257)
        txtImax.Margin = New Padding(4, 5, 4, 5)
        txtImax.Name = "txtImax"
        txtImax.Size = New Size(132, 27)
        txtImax.TabIndex = 23
        ' 
        ' txtEmax
        ' 
        txtEmax.Location = New Point(400, 297)
        txtEmax.Margin = New Padding(4, 5, 4, 5)
        txtEmax.Name = "txtEmax"
        txtEmax.Size = New Size(132, 27)
        txtEmax.TabIndex = 24
        ' 
        ' Label10
        ' 
        Label10.AutoSize = True
        Label10.Location = New Point(12, 165)
        Label10.Margin = New Padding(4, 0, 4, 0)
        Label10.Name = "Label10"
        Label10.Size = New Size(123, 20)
        Label10.TabIndex = 26
        Label10.Text = "Nuovo\Esistente*"
        ' 
        ' cmbNE
        ' 
        cmbNE.DropDownStyle = ComboBoxStyle.DropDownList
        cmbNE.FormattingEnabled = True
        cmbNE.Items.AddRange(New Object() {"Tracciato esistente", "Tracciato nuovo"})
        cmbNE.Location = New Point(16, 194)
        cmbNE.Margin = New Padding(4, 5, 4, 5)
        cmbNE.Name = "cmbNE"
        cmbNE.Size = New Size(343, 28)
        cmbNE.TabIndex = 25
        ' 
        ' FormTratte
        ' 
        AutoScaleDimensions = New SizeF(8F, 20F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(623, 437)
        Controls.Add(Label10)
        Controls.Add(cmbNE)
        Controls.Add(txtEmax)
        Controls.Add(txtImax)
        Controls.Add(txtVmax)
        Controls.Add(txtVmin)
        Controls.Add(Label7)
        Controls.Add(Label9)
        Controls.Add(Label8)
        Controls.Add(Label6)
        Controls.Add(txtPrgEnd)
        Controls.Add(Label5)
        Controls.Add(txtPrgStart)
        Controls.Add(Label4)
        Controls.Add(Label3)
        Controls.Add(txtNomeTracciato)
        Controls.Add(Label2)
        Controls.Add(btSalva)
        Controls.Add(label1)
        Controls.Add(cmbTipo)
        Icon = CType(resources.GetObject("$this.Icon"), Icon)
        Margin = New Padding(4, 5, 4, 5)
        MaximizeBox = False
        MinimizeBox = False
        Name = "FormTratte"
        SizeGripStyle = SizeGripStyle.Hide
        Text = "Velocità"
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Private WithEvents label1 As Label
    Public WithEvents cmbTipo As ComboBox
    Friend WithEvents btSalva As Button
    Private WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents txtNomeTracciato As TextBox
    Private WithEvents Label4 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents txtPrgStart As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents txtPrgEnd As TextBox
    Private WithEvents Label8 As Label
    Private WithEvents Label9 As Label
    Private WithEvents Label7 As Label
    Friend WithEvents txtVmin As TextBox
    Friend WithEvents txtVmax As TextBox
    Friend WithEvents txtImax As TextBox
    Friend WithEvents txtEmax As TextBox
    Private WithEvents Label10 As Label
    Public WithEvents cmbNE As ComboBox
End Class
