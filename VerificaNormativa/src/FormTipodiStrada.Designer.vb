<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FormTipodiStrada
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
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormTipodiStrada))
        lblTipo = New Label()
        ComboTipoStrada = New ComboBox()
        lblVelRaggi = New Label()
        lblVelocita = New Label()
        TB_speed = New TextBox()
        txtMsgLargStrada = New TextBox()
        txtDistAsseCiglio = New TextBox()
        lblDiagramma = New Label()
        btSelVel = New Button()
        lblSelVel = New Label()
        PictureBox1 = New PictureBox()
        PictureBox2 = New PictureBox()
        PictureBox3 = New PictureBox()
        ButtonOK = New Button()
        ButtonAnnulla = New Button()
        lblObbligatori = New Label()
        CType(PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' lblTipo
        ' 
        lblTipo.AutoSize = True
        lblTipo.Location = New Point(16, 15)
        lblTipo.Margin = New Padding(4, 0, 4, 0)
        lblTipo.Name = "lblTipo"
        lblTipo.Size = New Size(110, 20)
        lblTipo.TabIndex = 0
        lblTipo.Text = "Tipo di strada*"
        ' 
        ' ComboTipoStrada
        ' 
        ComboTipoStrada.DropDownStyle = ComboBoxStyle.DropDownList
        ComboTipoStrada.FormattingEnabled = True
        ComboTipoStrada.Location = New Point(16, 44)
        ComboTipoStrada.Margin = New Padding(4, 5, 4, 5)
        ComboTipoStrada.Name = "ComboTipoStrada"
        ComboTipoStrada.Size = New Size(343, 28)
        ComboTipoStrada.TabIndex = 1
        ' 
        ' lblVelRaggi
        ' 
        lblVelRaggi.AutoSize = True
        lblVelRaggi.Location = New Point(16, 80)
        lblVelRaggi.Margin = New Padding(4, 0, 4, 0)
        lblVelRaggi.Name = "lblVelRaggi"
        lblVelRaggi.Size = New Size(0, 20)
        lblVelRaggi.TabIndex = 2
        ' 
        ' lblVelocita
        ' 
        lblVelocita.AutoSize = True
        lblVelocita.Location = New Point(16, 115)
        lblVelocita.Margin = New Padding(4, 0, 4, 0)
        lblVelocita.Name = "lblVelocita"
        lblVelocita.Size = New Size(206, 20)
        lblVelocita.TabIndex = 3
        lblVelocita.Text = "Velocità di progetto (km/h)*"
        ' 
        ' TB_speed
        ' 
        TB_speed.Location = New Point(16, 144)
        TB_speed.Margin = New Padding(4, 5, 4, 5)
        TB_speed.Name = "TB_speed"
        TB_speed.Size = New Size(150, 27)
        TB_speed.TabIndex = 4
        ' 
        ' txtMsgLargStrada
        ' 
        txtMsgLargStrada.BackColor = SystemColors.Control
        txtMsgLargStrada.BorderStyle = BorderStyle.None
        txtMsgLargStrada.Location = New Point(16, 190)
        txtMsgLargStrada.Name = "txtMsgLargStrada"
        txtMsgLargStrada.ReadOnly = True
        txtMsgLargStrada.Size = New Size(343, 20)
        txtMsgLargStrada.TabIndex = 5
        txtMsgLargStrada.TabStop = False
        txtMsgLargStrada.Text = "Distanza asse-ciglio (m)*"
        ' 
        ' txtDistAsseCiglio
        ' 
        txtDistAsseCiglio.Location = New Point(16, 219)
        txtDistAsseCiglio.Margin = New Padding(4, 5, 4, 5)
        txtDistAsseCiglio.Name = "txtDistAsseCiglio"
        txtDistAsseCiglio.Size = New Size(150, 27)
        txtDistAsseCiglio.TabIndex = 6
        ' 
        ' lblDiagramma
        ' 
        lblDiagramma.AutoSize = True
        lblDiagramma.Location = New Point(16, 268)
        lblDiagramma.Margin = New Padding(4, 0, 4, 0)
        lblDiagramma.Name = "lblDiagramma"
        lblDiagramma.Size = New Size(139, 20)
        lblDiagramma.TabIndex = 7
        lblDiagramma.Text = "Diagramma velocità:"
        ' 
        ' btSelVel
        ' 
        btSelVel.Location = New Point(164, 260)
        btSelVel.Margin = New Padding(4, 5, 4, 5)
        btSelVel.Name = "btSelVel"
        btSelVel.Size = New Size(121, 35)
        btSelVel.TabIndex = 8
        btSelVel.Text = "Seleziona ..."
        btSelVel.UseVisualStyleBackColor = True
        ' 
        ' lblSelVel
        ' 
        lblSelVel.AutoSize = True
        lblSelVel.Location = New Point(293, 268)
        lblSelVel.Margin = New Padding(4, 0, 4, 0)
        lblSelVel.Name = "lblSelVel"
        lblSelVel.Size = New Size(64, 20)
        lblSelVel.TabIndex = 9
        lblSelVel.Text = "nessuno"
        ' 
        ' PictureBox1
        ' 
        PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), Image)
        PictureBox1.Location = New Point(383, 15)
        PictureBox1.Name = "PictureBox1"
        PictureBox1.Size = New Size(245, 230)
        PictureBox1.SizeMode = PictureBoxSizeMode.Zoom
        PictureBox1.TabIndex = 10
        PictureBox1.TabStop = False
        ' 
        ' PictureBox2
        ' 
        PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), Image)
        PictureBox2.Location = New Point(383, 15)
        PictureBox2.Name = "PictureBox2"
        PictureBox2.Size = New Size(245, 230)
        PictureBox2.SizeMode = PictureBoxSizeMode.Zoom
        PictureBox2.TabIndex = 11
        PictureBox2.TabStop = False
        PictureBox2.Visible = False
        ' 
        ' PictureBox3
        ' 
        PictureBox3.Image = CType(resources.GetObject("PictureBox3.Image"), Image)
        PictureBox3.Location = New Point(383, 15)
        PictureBox3.Name = "PictureBox3"
        PictureBox3.Size = New Size(245, 230)
        PictureBox3.SizeMode = PictureBoxSizeMode.Zoom
        PictureBox3.TabIndex = 12
        PictureBox3.TabStop = False
        PictureBox3.Visible = False
        ' 
        ' ButtonOK
        ' 
        ButtonOK.Location = New Point(248, 320)
        ButtonOK.Margin = New Padding(4, 5, 4, 5)
        ButtonOK.Name = "ButtonOK"
        ButtonOK.Size = New Size(149, 35)
        ButtonOK.TabIndex = 13
        ButtonOK.Text = "OK"
        ButtonOK.UseVisualStyleBackColor = True
        ' 
        ' ButtonAnnulla
        ' 
        ButtonAnnulla.DialogResult = DialogResult.Cancel
        ButtonAnnulla.Location = New Point(420, 320)
        ButtonAnnulla.Margin = New Padding(4, 5, 4, 5)
        ButtonAnnulla.Name = "ButtonAnnulla"
        ButtonAnnulla.Size = New Size(149, 35)
        ButtonAnnulla.TabIndex = 14
        ButtonAnnulla.Text = "Annulla"
        ButtonAnnulla.UseVisualStyleBackColor = True
        ' 
        ' lblObbligatori
        ' 
        lblObbligatori.AutoSize = True
        lblObbligatori.Location = New Point(16, 352)
        lblObbligatori.Margin = New Padding(4, 0, 4, 0)
        lblObbligatori.Name = "lblObbligatori"
        lblObbligatori.Size = New Size(139, 20)
        lblObbligatori.TabIndex = 15
        lblObbligatori.Text = "* campi obbligatori"
        ' 
        ' FormTipodiStrada
        ' 
        AcceptButton = ButtonOK
        AutoScaleDimensions = New SizeF(8F, 20F)
        AutoScaleMode = AutoScaleMode.Font
        CancelButton = ButtonAnnulla
        ClientSize = New Size(645, 386)
        Controls.Add(lblObbligatori)
        Controls.Add(ButtonAnnulla)
        Controls.Add(ButtonOK)
        Controls.Add(PictureBox3)
        Controls.Add(PictureBox2)
        Controls.Add(PictureBox1)
        Controls.Add(lblSelVel)
        Controls.Add(btSelVel)
        Controls.Add(lblDiagramma)
        Controls.Add(txtDistAsseCiglio)
        Controls.Add(txtMsgLargStrada)
        Controls.Add(TB_speed)
        Controls.Add(lblVelocita)
        Controls.Add(lblVelRaggi)
        Controls.Add(ComboTipoStrada)
        Controls.Add(lblTipo)
        Margin = New Padding(4, 5, 4, 5)
        MaximizeBox = False
        MinimizeBox = False
        Name = "FormTipodiStrada"
        SizeGripStyle = SizeGripStyle.Hide
        StartPosition = FormStartPosition.Manual
        Text = "Tipo di strada"
        CType(PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Private WithEvents lblTipo As Label
    Public WithEvents ComboTipoStrada As ComboBox
    Friend WithEvents lblVelRaggi As Label
    Private WithEvents lblVelocita As Label
    Public WithEvents TB_speed As TextBox
    Public WithEvents txtMsgLargStrada As TextBox
    Public WithEvents txtDistAsseCiglio As TextBox
    Private WithEvents lblDiagramma As Label
    Friend WithEvents btSelVel As Button
    Friend WithEvents lblSelVel As Label
    Public WithEvents PictureBox1 As PictureBox
    Public WithEvents PictureBox2 As PictureBox
    Public WithEvents PictureBox3 As PictureBox
    Friend WithEvents ButtonOK As Button
    Friend WithEvents ButtonAnnulla As Button
    Private WithEvents lblObbligatori As Label
End Class
