''' <summary>
''' Collects settings for an altimetric profile and lets the user confirm them only after a diagram
''' has been obtained. The profile button asks a new mirafen object for the "Altimetria" diagram,
''' and the result decides whether the profile picture is shown. The verify button then closes the
''' dialog with OK only when both combo boxes have a selection and that picture is visible. The
''' caller sets tema before the form first loads, which picks a dark or light palette.
''' </summary>
Public Class FormAltimetria
    ''' <summary>
    ''' Read only in the Load handler, so it must be set before the form is first shown; 0 gives the
    ''' dark palette and any other value the light one.
    ''' </summary>
    Public tema As Integer = 1

    'Pulsante verifica
    Private Sub btVerifica_Click(sender As Object, e As EventArgs) Handles btVerifica.Click
        ' A combo with no selection returns Nothing, which VB compares as equal to "", so it fails
        ' here. If any check fails, nothing happens and the form stays open without a message.
        If cmbTraffico.SelectedItem <> "" And cmbNE.SelectedItem <> "" And pictureBoxProfilo.Visible = True Then
            DialogResult = System.Windows.Forms.DialogResult.OK
            ' Hiding rather than disposing keeps the instance and its controls readable by the
            ' caller after the dialog returns.
            Me.Hide()
        End If
    End Sub

    Private Sub btProfAlt_Click(sender As Object, e As EventArgs) Handles btProfAlt.Click
        Dim cmd As New mirafen


        ' The value returned by selDiagramma becomes the picture's visibility, and that visibility
        ' is what btVerifica requires before it accepts.
        pictureBoxProfilo.Visible = cmd.selDiagramma("Altimetria")
    End Sub

    'Tema
    Private Sub FormAltimetria_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Every control is recoloured here, so a control added to the form needs a line in both
        ' branches.
        If tema = 0 Then
            'tema scuro
            Me.BackColor = Color.FromArgb(33, 40, 48)
            label1.ForeColor = Color.FromArgb(255, 255, 255)
            Label2.ForeColor = Color.FromArgb(255, 255, 255)
            Label3.ForeColor = Color.FromArgb(255, 255, 255)
            Label4.ForeColor = Color.FromArgb(255, 255, 255)
            Label5.ForeColor = Color.FromArgb(255, 255, 255)
            Label6.ForeColor = Color.FromArgb(255, 255, 255)
            Label7.ForeColor = Color.FromArgb(255, 255, 255)
            Label10.ForeColor = Color.FromArgb(255, 255, 255)
            btProfAlt.BackColor = Color.FromArgb(59, 68, 83)
            btProfAlt.ForeColor = Color.FromArgb(255, 255, 255)
            btVerifica.BackColor = Color.FromArgb(59, 68, 83)
            btVerifica.ForeColor = Color.FromArgb(255, 255, 255)
            cmbNE.BackColor = Color.FromArgb(59, 68, 83)
            cmbNE.ForeColor = Color.FromArgb(255, 255, 255)
            cmbTraffico.BackColor = Color.FromArgb(59, 68, 83)
            cmbTraffico.ForeColor = Color.FromArgb(255, 255, 255)
            txtNomeTracciato.BackColor = Color.FromArgb(59, 68, 83)
            txtNomeTracciato.ForeColor = Color.FromArgb(255, 255, 255)
            txtPrgEnd.BackColor = Color.FromArgb(59, 68, 83)
            txtPrgEnd.ForeColor = Color.FromArgb(255, 255, 255)
            txtPrgStart.BackColor = Color.FromArgb(59, 68, 83)
            txtPrgStart.ForeColor = Color.FromArgb(255, 255, 255)
            txtTipo.BackColor = Color.FromArgb(59, 68, 83)
            txtTipo.ForeColor = Color.FromArgb(255, 255, 255)
        Else
            'tema chiaro
            Me.BackColor = Color.FromArgb(245, 245, 245)
            label1.ForeColor = Color.FromArgb(0, 0, 0)
            Label2.ForeColor = Color.FromArgb(0, 0, 0)
            Label3.ForeColor = Color.FromArgb(0, 0, 0)
            Label4.ForeColor = Color.FromArgb(0, 0, 0)
            Label5.ForeColor = Color.FromArgb(0, 0, 0)
            Label6.ForeColor = Color.FromArgb(0, 0, 0)
            Label7.ForeColor = Color.FromArgb(0, 0, 0)
            Label10.ForeColor = Color.FromArgb(0, 0, 0)
            ' In the light theme the buttons take the form's background colour, while the inputs
            ' stay white.
            btProfAlt.BackColor = Color.FromArgb(245, 245, 245)
            btProfAlt.ForeColor = Color.FromArgb(0, 0, 0)
            btVerifica.BackColor = Color.FromArgb(245, 245, 245)
            btVerifica.ForeColor = Color.FromArgb(0, 0, 0)
            cmbNE.BackColor = Color.FromArgb(255, 255, 255)
            cmbNE.ForeColor = Color.FromArgb(0, 0, 0)
            cmbTraffico.BackColor = Color.FromArgb(255, 255, 255)
            cmbTraffico.ForeColor = Color.FromArgb(0, 0, 0)
            txtNomeTracciato.BackColor = Color.FromArgb(255, 255, 255)
            txtNomeTracciato.ForeColor = Color.FromArgb(0, 0, 0)
            txtPrgEnd.BackColor = Color.FromArgb(255, 255, 255)
            txtPrgEnd.ForeColor = Color.FromArgb(0, 0, 0)
            txtPrgStart.BackColor = Color.FromArgb(255, 255, 255)
            txtPrgStart.ForeColor = Color.FromArgb(0, 0, 0)
            txtTipo.BackColor = Color.FromArgb(255, 255, 255)
            txtTipo.ForeColor = Color.FromArgb(0, 0, 0)

        End If

    End Sub
End Class
