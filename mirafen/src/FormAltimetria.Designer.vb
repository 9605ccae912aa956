<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> <Global.System.Runtime.Versioning.SupportedOSPlatform("windows")> _
Partial Class FormAltimetria
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormAltimetria))
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtPrgEnd = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtPrgStart = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtNomeTracciato = New System.Windows.Forms.TextBox()
        Me.btVerifica = New System.Windows.Forms.Button()
        Me.label1 = New System.Windows.Forms.Label()
        Me.txtTipo = New System.Windows.Forms.TextBox()
        Me.pictureBoxProfilo = New System.Windows.Forms.PictureBox()
        Me.btProfAlt = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cmbTraffico = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.cmbNE = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        CType(Me.pictureBoxProfilo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(380, 88)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(113, 20)
        Me.Label6.TabIndex = 25
        Me.Label6.Text = "Progressiva fine"
        '
        'txtPrgEnd
        '
        Me.txtPrgEnd.BackColor = System.Drawing.SystemColors.Window
        Me.txtPrgEnd.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtPrgEnd.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPrgEnd.Location = New System.Drawing.Point(383, 118)
        Me.txtPrgEnd.Name = "txtPrgEnd"
        Me.txtPrgEnd.ReadOnly = True
        Me.txtPrgEnd.Size = New System.Drawing.Size(219, 17)
        Me.txtPrgEnd.TabIndex = 24
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(380, 15)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(124, 20)
        Me.Label5.TabIndex = 23
        Me.Label5.Text = "Progressiva inizio"
        '
        'txtPrgStart
        '
        Me.txtPrgStart.BackColor = System.Drawing.SystemColors.Window
        Me.txtPrgStart.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtPrgStart.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPrgStart.Location = New System.Drawing.Point(383, 46)
        Me.txtPrgStart.Name = "txtPrgStart"
        Me.txtPrgStart.ReadOnly = True
        Me.txtPrgStart.Size = New System.Drawing.Size(219, 17)
        Me.txtPrgStart.TabIndex = 22
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 15)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(69, 20)
        Me.Label3.TabIndex = 21
        Me.Label3.Text = "Tracciato"
        '
        'txtNomeTracciato
        '
        Me.txtNomeTracciato.BackColor = System.Drawing.SystemColors.Window
        Me.txtNomeTracciato.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtNomeTracciato.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNomeTracciato.Location = New System.Drawing.Point(15, 46)
        Me.txtNomeTracciato.Name = "TextBoxNomeTracciato"
        Me.txtNomeTracciato.ReadOnly = True
        Me.txtNomeTracciato.Size = New System.Drawing.Size(344, 17)
        Me.txtNomeTracciato.TabIndex = 20
        '
        'btVerifica
        '
        Me.btVerifica.Location = New System.Drawing.Point(248, 320)
        Me.btVerifica.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btVerifica.Name = "btVerifica"
        Me.btVerifica.Size = New System.Drawing.Size(155, 49)
        Me.btVerifica.TabIndex = 19
        Me.btVerifica.Text = "Verifica"
        Me.btVerifica.UseVisualStyleBackColor = True
        '
        'label1
        '
        Me.label1.AutoSize = True
        Me.label1.Location = New System.Drawing.Point(11, 88)
        Me.label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(103, 20)
        Me.label1.TabIndex = 18
        Me.label1.Text = "Tipo Tracciato"
        '
        'txtTipo
        '
        Me.txtTipo.BackColor = System.Drawing.SystemColors.Window
        Me.txtTipo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtTipo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTipo.Location = New System.Drawing.Point(16, 118)
        Me.txtTipo.Name = "txtTipo"
        Me.txtTipo.ReadOnly = True
        Me.txtTipo.Size = New System.Drawing.Size(344, 17)
        Me.txtTipo.TabIndex = 26
        '
        'pictureBoxProfilo
        '
        Me.pictureBoxProfilo.Image = CType(resources.GetObject("pictureBoxProfilo.Image"), System.Drawing.Image)
        Me.pictureBoxProfilo.Location = New System.Drawing.Point(291, 246)
        Me.pictureBoxProfilo.Name = "pictureBoxProfilo"
        Me.pictureBoxProfilo.Size = New System.Drawing.Size(45, 32)
        Me.pictureBoxProfilo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pictureBoxProfilo.TabIndex = 56
        Me.pictureBoxProfilo.TabStop = False
        Me.pictureBoxProfilo.Visible = False
        '
        'btProfAlt
        '
        Me.btProfAlt.Location = New System.Drawing.Point(164, 246)
        Me.btProfAlt.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btProfAlt.Name = "btProfAlt"
        Me.btProfAlt.Size = New System.Drawing.Size(121, 35)
        Me.btProfAlt.TabIndex = 55
        Me.btProfAlt.Text = "Seleziona ..."
        Me.btProfAlt.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 254)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(132, 20)
        Me.Label2.TabIndex = 54
        Me.Label2.Text = "Profilo altimetrico:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(379, 160)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(99, 20)
        Me.Label4.TabIndex = 58
        Me.Label4.Text = "Tipo Traffico*"
        '
        'cmbTraffico
        '
        Me.cmbTraffico.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTraffico.FormattingEnabled = True
        Me.cmbTraffico.Items.AddRange(New Object() {"Traffico Misto", "Traffico Viaggiatori"})
        Me.cmbTraffico.Location = New System.Drawing.Point(383, 189)
        Me.cmbTraffico.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cmbTraffico.Name = "cmbTraffico"
        Me.cmbTraffico.Size = New System.Drawing.Size(217, 28)
        Me.cmbTraffico.TabIndex = 57
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(15, 160)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(123, 20)
        Me.Label10.TabIndex = 60
        Me.Label10.Text = "Nuovo\Esistente*"
        '
        'cmbNE
        '
        Me.cmbNE.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbNE.FormattingEnabled = True
        Me.cmbNE.Items.AddRange(New Object() {"Tracciato esistente", "Tracciato nuovo"})
        Me.cmbNE.Location = New System.Drawing.Point(15, 189)
        Me.cmbNE.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cmbNE.Name = "cmbNE"
        Me.cmbNE.Size = New System.Drawing.Size(343, 28)
        Me.cmbNE.TabIndex = 59
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(16, 352)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(139, 20)
        Me.Label7.TabIndex = 61
        Me.Label7.Text = "* campi obbligatori"
        '
        'FormAltimetria
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(645, 386)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.cmbNE)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.cmbTraffico)
        Me.Controls.Add(Me.pictureBoxProfilo)
        Me.Controls.Add(Me.btProfAlt)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtTipo)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtPrgEnd)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtPrgStart)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtNomeTracciato)
        Me.Controls.Add(Me.btVerifica)
        Me.Controls.Add(Me.label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormAltimetria"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Altimetria"
        CType(Me.pictureBoxProfilo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label6 As Label
    Friend WithEvents txtPrgEnd As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents txtPrgStart As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents txtNomeTracciato As TextBox
    Friend WithEvents btVerifica As Button
    Private WithEvents label1 As Label
    Friend WithEvents txtTipo As TextBox
    Private WithEvents pictureBoxProfilo As PictureBox
    Private WithEvents btProfAlt As Button
    Private WithEvents Label2 As Label
    Private WithEvents Label4 As Label
    Public WithEvents cmbTraffico As ComboBox
    Private WithEvents Label10 As Label
    Public WithEvents cmbNE As ComboBox
    Private WithEvents Label7 As Label
End Class
