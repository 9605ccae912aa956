<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormRanghi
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
	'Non modificarla mediante l'editor del codice.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
		Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
		Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
		Dim DataGridViewCellStyle16 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
		Dim DataGridViewCellStyle17 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
		Dim DataGridViewCellStyle18 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormRanghi))
		Me.txtPrgEnd = New System.Windows.Forms.TextBox()
		Me.Label5 = New System.Windows.Forms.Label()
		Me.txtPrgStart = New System.Windows.Forms.TextBox()
		Me.Label4 = New System.Windows.Forms.Label()
		Me.Label6 = New System.Windows.Forms.Label()
		Me.lstTratte = New System.Windows.Forms.DataGridView()
		Me.Progressiva = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.Velocità = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.VA = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.VB = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.VC = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.VP = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.Label3 = New System.Windows.Forms.Label()
		Me.txtNomeTracciato = New System.Windows.Forms.TextBox()
		Me.Label2 = New System.Windows.Forms.Label()
		Me.btVerifica = New System.Windows.Forms.Button()
		Me.label1 = New System.Windows.Forms.Label()
		Me.cmbTipo = New System.Windows.Forms.ComboBox()
		Me.txtVmax = New System.Windows.Forms.TextBox()
		Me.txtVmin = New System.Windows.Forms.TextBox()
		Me.Label9 = New System.Windows.Forms.Label()
		Me.Label7 = New System.Windows.Forms.Label()
		Me.Label10 = New System.Windows.Forms.Label()
		Me.cmbNE = New System.Windows.Forms.ComboBox()
		CType(Me.lstTratte, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'txtPrgEnd
		'
		Me.txtPrgEnd.BackColor = System.Drawing.SystemColors.Window
		Me.txtPrgEnd.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.txtPrgEnd.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtPrgEnd.Location = New System.Drawing.Point(385, 117)
		Me.txtPrgEnd.Name = "txtPrgEnd"
		Me.txtPrgEnd.ReadOnly = True
		Me.txtPrgEnd.Size = New System.Drawing.Size(219, 17)
		Me.txtPrgEnd.TabIndex = 27
		'
		'Label5
		'
		Me.Label5.AutoSize = True
		Me.Label5.Location = New System.Drawing.Point(383, 14)
		Me.Label5.Name = "Label5"
		Me.Label5.Size = New System.Drawing.Size(124, 20)
		Me.Label5.TabIndex = 26
		Me.Label5.Text = "Progressiva inizio"
		'
		'txtPrgStart
		'
		Me.txtPrgStart.BackColor = System.Drawing.SystemColors.Window
		Me.txtPrgStart.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.txtPrgStart.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtPrgStart.Location = New System.Drawing.Point(385, 45)
		Me.txtPrgStart.Name = "txtPrgStart"
		Me.txtPrgStart.ReadOnly = True
		Me.txtPrgStart.Size = New System.Drawing.Size(219, 17)
		Me.txtPrgStart.TabIndex = 25
		'
		'Label4
		'
		Me.Label4.AutoSize = True
		Me.Label4.Location = New System.Drawing.Point(12, 618)
		Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
		Me.Label4.Name = "Label4"
		Me.Label4.Size = New System.Drawing.Size(139, 20)
		Me.Label4.TabIndex = 24
		Me.Label4.Text = "* campi obbligatori"
		'
		'Label6
		'
		Me.Label6.AutoSize = True
		Me.Label6.Location = New System.Drawing.Point(383, 86)
		Me.Label6.Name = "Label6"
		Me.Label6.Size = New System.Drawing.Size(113, 20)
		Me.Label6.TabIndex = 28
		Me.Label6.Text = "Progressiva fine"
		'
		'lstTratte
		'
		Me.lstTratte.AllowUserToResizeRows = False
		Me.lstTratte.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
		Me.lstTratte.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
		Me.lstTratte.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Progressiva, Me.Velocità, Me.VA, Me.VB, Me.VC, Me.VP})
		Me.lstTratte.Location = New System.Drawing.Point(17, 329)
		Me.lstTratte.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
		Me.lstTratte.Name = "lstTratte"
		Me.lstTratte.RowHeadersVisible = False
		Me.lstTratte.RowHeadersWidth = 51
		Me.lstTratte.Size = New System.Drawing.Size(621, 231)
		Me.lstTratte.TabIndex = 23
		'
		'Progressiva
		'
		DataGridViewCellStyle13.Format = "0.00"
		DataGridViewCellStyle13.NullValue = Nothing
		Me.Progressiva.DefaultCellStyle = DataGridViewCellStyle13
		Me.Progressiva.HeaderText = "Progressiva iniziale* (m)"
		Me.Progressiva.MinimumWidth = 6
		Me.Progressiva.Name = "Progressiva"
		Me.Progressiva.Width = 125
		'
		'Velocità
		'
		DataGridViewCellStyle14.Format = "0.00"
		DataGridViewCellStyle14.NullValue = Nothing
		Me.Velocità.DefaultCellStyle = DataGridViewCellStyle14
		Me.Velocità.HeaderText = "Velocità* (km/h)"
		Me.Velocità.MinimumWidth = 6
		Me.Velocità.Name = "Velocità"
		Me.Velocità.Width = 70
		'
		'VA
		'
		DataGridViewCellStyle15.Format = "0.00"
		DataGridViewCellStyle15.NullValue = Nothing
		Me.VA.DefaultCellStyle = DataGridViewCellStyle15
		Me.VA.HeaderText = "Vel A (km/h)"
		Me.VA.MinimumWidth = 6
		Me.VA.Name = "VA"
		Me.VA.Width = 70
		'
		'VB
		'
		DataGridViewCellStyle16.Format = "0.00"
		DataGridViewCellStyle16.NullValue = Nothing
		Me.VB.DefaultCellStyle = DataGridViewCellStyle16
		Me.VB.HeaderText = "Vel B (km/h)"
		Me.VB.MinimumWidth = 6
		Me.VB.Name = "VB"
		Me.VB.Width = 70
		'
		'VC
		'
		DataGridViewCellStyle17.Format = "0.00"
		DataGridViewCellStyle17.NullValue = Nothing
		Me.VC.DefaultCellStyle = DataGridViewCellStyle17
		Me.VC.HeaderText = "Vel C (km/h)"
		Me.VC.MinimumWidth = 6
		Me.VC.Name = "VC"
		Me.VC.Width = 70
		'
		'VP
		'
		DataGridViewCellStyle18.Format = "0.00"
		DataGridViewCellStyle18.NullValue = Nothing
		Me.VP.DefaultCellStyle = DataGridViewCellStyle18
		Me.VP.HeaderText = "Vel P (km/h)"
		Me.VP.MinimumWidth = 6
		Me.VP.Name = "VP"
		Me.VP.Width = 70
		'
		'Label3
		'
		Me.Label3.AutoSize = True
		Me.Label3.Location = New System.Drawing.Point(15, 14)
		Me.Label3.Name = "Label3"
		Me.Label3.Size = New System.Drawing.Size(69, 20)
		Me.Label3.TabIndex = 22
		Me.Label3.Text = "Tracciato"
		'
		'txtNomeTracciato
		'
		Me.txtNomeTracciato.BackColor = System.Drawing.SystemColors.Window
		Me.txtNomeTracciato.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.txtNomeTracciato.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtNomeTracciato.Location = New System.Drawing.Point(17, 45)
		Me.txtNomeTracciato.Name = "TextBoxNomeTracciato"
		Me.txtNomeTracciato.ReadOnly = True
		Me.txtNomeTracciato.Size = New System.Drawing.Size(344, 17)
		Me.txtNomeTracciato.TabIndex = 21
		'
		'Label2
		'
		Me.Label2.AutoSize = True
		Me.Label2.Location = New System.Drawing.Point(15, 305)
		Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(47, 20)
		Me.Label2.TabIndex = 20
		Me.Label2.Text = "Tratte"
		'
		'btVerifica
		'
		Me.btVerifica.Location = New System.Drawing.Point(248, 589)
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
		Me.label1.Location = New System.Drawing.Point(13, 86)
		Me.label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
		Me.label1.Name = "label1"
		Me.label1.Size = New System.Drawing.Size(109, 20)
		Me.label1.TabIndex = 18
		Me.label1.Text = "Tipo Tracciato*"
		'
		'cmbTipo
		'
		Me.cmbTipo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbTipo.FormattingEnabled = True
		Me.cmbTipo.Items.AddRange(New Object() {"Circolazione Omotachica", "Circolazione Eterotachica"})
		Me.cmbTipo.Location = New System.Drawing.Point(17, 115)
		Me.cmbTipo.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
		Me.cmbTipo.Name = "cmbTipo"
		Me.cmbTipo.Size = New System.Drawing.Size(343, 28)
		Me.cmbTipo.TabIndex = 17
		'
		'txtVmax
		'
		Me.txtVmax.Enabled = False
		Me.txtVmax.Location = New System.Drawing.Point(401, 245)
		Me.txtVmax.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
		Me.txtVmax.Name = "txtVmax"
		Me.txtVmax.Size = New System.Drawing.Size(132, 27)
		Me.txtVmax.TabIndex = 32
		'
		'txtVmin
		'
		Me.txtVmin.Enabled = False
		Me.txtVmin.Location = New System.Drawing.Point(117, 245)
		Me.txtVmin.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
		Me.txtVmin.Name = "txtVmin"
		Me.txtVmin.Size = New System.Drawing.Size(132, 27)
		Me.txtVmin.TabIndex = 31
		'
		'Label9
		'
		Me.Label9.AutoSize = True
		Me.Label9.Location = New System.Drawing.Point(295, 249)
		Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
		Me.Label9.Name = "Label9"
		Me.Label9.Size = New System.Drawing.Size(102, 20)
		Me.Label9.TabIndex = 30
		Me.Label9.Text = "Vmax (km/h)*:"
		'
		'Label7
		'
		Me.Label7.AutoSize = True
		Me.Label7.Location = New System.Drawing.Point(15, 249)
		Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
		Me.Label7.Name = "Label7"
		Me.Label7.Size = New System.Drawing.Size(99, 20)
		Me.Label7.TabIndex = 29
		Me.Label7.Text = "Vmin (km/h)*:"
		'
		'Label10
		'
		Me.Label10.AutoSize = True
		Me.Label10.Location = New System.Drawing.Point(16, 165)
		Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
		Me.Label10.Name = "Label10"
		Me.Label10.Size = New System.Drawing.Size(123, 20)
		Me.Label10.TabIndex = 34
		Me.Label10.Text = "Nuovo\Esistente*"
		'
		'cmbNE
		'
		Me.cmbNE.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbNE.FormattingEnabled = True
		Me.cmbNE.Items.AddRange(New Object() {"Tracciato esistente", "Tracciato nuovo"})
		Me.cmbNE.Location = New System.Drawing.Point(16, 194)
		Me.cmbNE.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
		Me.cmbNE.Name = "cmbNE"
		Me.cmbNE.Size = New System.Drawing.Size(343, 28)
		Me.cmbNE.TabIndex = 33
		'
		'FormRanghi
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 20.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(653, 657)
		Me.Controls.Add(Me.Label10)
		Me.Controls.Add(Me.cmbNE)
		Me.Controls.Add(Me.txtVmax)
		Me.Controls.Add(Me.txtVmin)
		Me.Controls.Add(Me.Label9)
		Me.Controls.Add(Me.Label7)
		Me.Controls.Add(Me.txtPrgEnd)
		Me.Controls.Add(Me.Label5)
		Me.Controls.Add(Me.txtPrgStart)
		Me.Controls.Add(Me.Label4)
		Me.Controls.Add(Me.Label6)
		Me.Controls.Add(Me.lstTratte)
		Me.Controls.Add(Me.Label3)
		Me.Controls.Add(Me.txtNomeTracciato)
		Me.Controls.Add(Me.Label2)
		Me.Controls.Add(Me.btVerifica)
		Me.Controls.Add(Me.label1)
		Me.Controls.Add(Me.cmbTipo)
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "FormRanghi"
		Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
		Me.Text = "Ranghi"
		CType(Me.lstTratte, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents txtPrgEnd As System.Windows.Forms.TextBox
	Friend WithEvents Label5 As System.Windows.Forms.Label
	Friend WithEvents txtPrgStart As System.Windows.Forms.TextBox
	Private WithEvents Label4 As System.Windows.Forms.Label
	Friend WithEvents Label6 As System.Windows.Forms.Label
	Friend WithEvents lstTratte As System.Windows.Forms.DataGridView
	Friend WithEvents Label3 As System.Windows.Forms.Label
	Friend WithEvents txtNomeTracciato As System.Windows.Forms.TextBox
	Private WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents btVerifica As System.Windows.Forms.Button
	Private WithEvents label1 As System.Windows.Forms.Label
	Public WithEvents cmbTipo As System.Windows.Forms.ComboBox
	Friend WithEvents txtVmax As System.Windows.Forms.TextBox
	Friend WithEvents txtVmin As System.Windows.Forms.TextBox
	Private WithEvents Label9 As System.Windows.Forms.Label
	Private WithEvents Label7 As System.Windows.Forms.Label
	Private WithEvents Label10 As System.Windows.Forms.Label
	Public WithEvents cmbNE As System.Windows.Forms.ComboBox
	Friend WithEvents Progressiva As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents Velocità As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents VA As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents VB As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents VC As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents VP As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
