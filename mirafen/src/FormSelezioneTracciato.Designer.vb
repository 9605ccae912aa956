<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.Runtime.Versioning.SupportedOSPlatform("windows")> _
Partial Class FormSelezioneTracciato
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSelezioneTracciato))
        Label1 = New Label()
        ComboTracciato = New ComboBox()
        ButtonAnnulla = New Button()
        ButtonOK = New Button()
        SuspendLayout()
        ' 
        ' Label1
        ' 
        Label1.AutoSize = True
        Label1.Location = New Point(19, 22)
        Label1.Name = "Label1"
        Label1.Size = New Size(252, 20)
        Label1.TabIndex = 6
        Label1.Text = "Selezionare il tracciato da analizzare"
        ' 
        ' ComboTracciato
        ' 
        ComboTracciato.DropDownStyle = ComboBoxStyle.DropDownList
        ComboTracciato.FormattingEnabled = True
        ComboTracciato.Location = New Point(22, 48)
        ComboTracciato.Margin = New Padding(3, 4, 3, 4)
        ComboTracciato.Name = "ComboTracciato"
        ComboTracciato.Size = New Size(354, 28)
        ComboTracciato.TabIndex = 5
        ' 
        ' ButtonAnnulla
        ' 
        ButtonAnnulla.DialogResult = DialogResult.Cancel
        ButtonAnnulla.Location = New Point(217, 119)
        ButtonAnnulla.Margin = New Padding(3, 4, 3, 4)
        ButtonAnnulla.Name = "ButtonAnnulla"
        ButtonAnnulla.Size = New Size(149, 35)
        ButtonAnnulla.TabIndex = 8
        ButtonAnnulla.Text = "Annulla"
        ButtonAnnulla.UseVisualStyleBackColor = True
        ' 
        ' ButtonOK
        ' 
        ButtonOK.Location = New Point(34, 119)
        ButtonOK.Margin = New Padding(3, 4, 3, 4)
        ButtonOK.Name = "ButtonOK"
        ButtonOK.Size = New Size(149, 35)
        ButtonOK.TabIndex = 7
        ButtonOK.Text = "OK"
        ButtonOK.UseVisualStyleBackColor = True
        ' 
        ' FormSelezioneTracciato
        ' 
        AutoScaleDimensions = New SizeF(8F, 20F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(393, 171)
        Controls.Add(ButtonAnnulla)
        Controls.Add(ButtonOK)
        Controls.Add(Label1)
        Controls.Add(ComboTracciato)
        Icon = CType(resources.GetObject("$this.Icon"), Icon)
        Margin = New Padding(3, 4, 3, 4)
        MaximizeBox = False
        MinimizeBox = False
        Name = "FormSelezioneTracciato"
        SizeGripStyle = SizeGripStyle.Hide
        Text = "Selezione Tracciato"
        ResumeLayout(False)
        PerformLayout()
    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents ComboTracciato As System.Windows.Forms.ComboBox
    Friend WithEvents ButtonAnnulla As System.Windows.Forms.Button
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
End Class
