' Dialog where the user picks an alignment by name from a combo box: the caller fills the list
' through FormPopulateCombo and sets tema before the form loads, and Load then applies a dark or
' light palette. OK and Cancel close the dialog and leave DialogResult set so the caller can read
' the choice.
Imports System.Windows.Forms
Imports System.Drawing

<Runtime.Versioning.SupportedOSPlatform("windows")> Partial Public Class FormSelezioneTracciato

    ''' <summary>
    ''' Read only in the Load handler: 0 selects the dark palette and any other value the light one.
    ''' </summary>
    Public tema As Integer = 1

    Public Function FormPopulateCombo(ByVal m_Alignment As Autodesk.Civil.DatabaseServices.Alignment) As Object

        Try
            ' Items.Add returns the zero-based index of the new entry; any exception, such as a
            ' Nothing alignment, makes the function return -1 instead.
            FormPopulateCombo = ComboTracciato.Items.Add(m_Alignment.Name)
        Catch
            FormPopulateCombo = -1
        End Try

    End Function

    Private Sub ButtonOK_Click(sender As System.Object, e As System.EventArgs) Handles ButtonOK.Click
        Me.Close()
        ' DialogResult is assigned after Close, so OK is the value left for the caller.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub ButtonAnnulla_Click(sender As Object, e As EventArgs) Handles ButtonAnnulla.Click
        Me.Close()
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub FormSelezioneTracciato_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' imposta l'icona della finestra
        Dim cmd As New mirafen
        Me.Icon = cmd.GetIcon("italia.ico")

        ' Dark palette: the combo box shares the buttons' background.
        If tema = 0 Then

            Me.BackColor = Color.FromArgb(33, 40, 48)
            ButtonOK.BackColor = Color.FromArgb(59, 68, 83)
            ButtonOK.ForeColor = Color.FromArgb(255, 255, 255)
            ButtonAnnulla.BackColor = Color.FromArgb(59, 68, 83)
            ButtonAnnulla.ForeColor = Color.FromArgb(255, 255, 255)
            ComboTracciato.BackColor = Color.FromArgb(59, 68, 83)

            ComboTracciato.ForeColor = Color.FromArgb(255, 255, 255)
            Label1.ForeColor = Color.FromArgb(255, 255, 255)

        Else
            ' 245,245,245
            Me.BackColor = Color.FromArgb(245, 245, 245)
            ' Light palette: the combo box gets a white background instead of the form's grey.
            ButtonOK.BackColor = Color.FromArgb(245, 245, 245)
            ButtonOK.ForeColor = Color.FromArgb(0, 0, 0)
            ButtonAnnulla.BackColor = Color.FromArgb(245, 245, 245)
            ButtonAnnulla.ForeColor = Color.FromArgb(0, 0, 0)
            ComboTracciato.BackColor = Color.FromArgb(255, 255, 255)

            ComboTracciato.ForeColor = Color.FromArgb(0, 0, 0)
            Label1.ForeColor = Color.FromArgb(0, 0, 0)
        End If


    End Sub
End Class
