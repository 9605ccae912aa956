''' <summary>
''' A modal input form whose Save button accepts the entry only when four required fields are
''' filled, and whose colours follow a dark or light scheme picked by the caller. The caller sets
''' tema before showing the form, and Load reads it to pick the scheme. On a valid save the form
''' sets DialogResult to OK and hides instead of closing, so the caller can still read the controls'
''' values afterwards.
''' </summary>
Public Class FormTratte

    Public trattaUnica As Boolean = False
    ''' <summary>
    ''' Only the value 0 selects the dark scheme; 1 and every other value give the light one. It is
    ''' read only in Load, so a change after the form's first load is not applied.
    ''' </summary>
    Public tema As Integer = 1
    ''' <summary>
    ''' Leaves the form open and shows no message when the check fails. Only the type, NE, Vmin and
    ''' Vmax fields are required; the name, Prg start/end, Imax and Emax boxes can stay blank.
    ''' </summary>
    Private Sub btSalva_Click(sender As Object, e As EventArgs) Handles btSalva.Click

        ' An unselected combo box returns Nothing, which VB treats as equal to "" here, so saving
        ' is blocked until both combos have a selection. A box holding only spaces still counts as
        ' filled.
        If cmbTipo.SelectedItem <> "" And cmbNE.SelectedItem <> "" And txtVmin.Text <> "" And txtVmax.Text <> "" Then
            ' The OK result is what tells the code that showed this form that the entry was
            ' accepted.
            Me.DialogResult = DialogResult.OK
            Me.Hide()
        End If

    End Sub

    ''' <summary>
    ''' Colours are set in code at load time, so any control added to the form also needs a line in
    ''' both branches below to follow the scheme.
    ''' </summary>
    Private Sub FormTratte_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Dark scheme: white text on a dark background, with the button, combo boxes and text
        ' boxes one shade lighter (59, 68, 83) so they stand out from the form.
        If tema = 0 Then
            Me.BackColor = System.Drawing.Color.FromArgb(33, 40, 48)
            label1.ForeColor = System.Drawing.Color.FromArgb(255, 255, 255)
            Label2.ForeColor = System.Drawing.Color.FromArgb(255, 255, 255)
            Label3.ForeColor = System.Drawing.Color.FromArgb(255, 255, 255)
            Label4.ForeColor = System.Drawing.Color.FromArgb(255, 255, 255)
            Label5.ForeColor = System.Drawing.Color.FromArgb(255, 255, 255)
            Label6.ForeColor = System.Drawing.Color.FromArgb(255, 255, 255)
            Label7.ForeColor = System.Drawing.Color.FromArgb(255, 255, 255)
            Label8.ForeColor = System.Drawing.Color.FromArgb(255, 255, 255)
            Label9.ForeColor = System.Drawing.Color.FromArgb(255, 255, 255)
            Label10.ForeColor = System.Drawing.Color.FromArgb(255, 255, 255)

            btSalva.BackColor = System.Drawing.Color.FromArgb(59, 68, 83)
            btSalva.ForeColor = System.Drawing.Color.FromArgb(255, 255, 255)

            cmbNE.BackColor = System.Drawing.Color.FromArgb(59, 68, 83)
            cmbNE.ForeColor = System.Drawing.Color.FromArgb(255, 255, 255)

            cmbTipo.BackColor = System.Drawing.Color.FromArgb(59, 68, 83)
            cmbTipo.ForeColor = System.Drawing.Color.FromArgb(255, 255, 255)

            txtNomeTracciato.BackColor = System.Drawing.Color.FromArgb(59, 68, 83)
            txtNomeTracciato.ForeColor = System.Drawing.Color.FromArgb(255, 255, 255)


            txtPrgEnd.BackColor = System.Drawing.Color.FromArgb(59, 68, 83)
            txtPrgEnd.ForeColor = System.Drawing.Color.FromArgb(255, 255, 255)

            txtPrgStart.BackColor = System.Drawing.Color.FromArgb(59, 68, 83)
            txtPrgStart.ForeColor = System.Drawing.Color.FromArgb(255, 255, 255)

            txtVmin.BackColor = System.Drawing.Color.FromArgb(59, 68, 83)
            txtVmin.ForeColor = System.Drawing.Color.FromArgb(255, 255, 255)

            txtVmax.BackColor = System.Drawing.Color.FromArgb(59, 68, 83)
            txtVmax.ForeColor = System.Drawing.Color.FromArgb(255, 255, 255)

            txtImax.BackColor = System.Drawing.Color.FromArgb(59, 68, 83)
            txtImax.ForeColor = System.Drawing.Color.FromArgb(255, 255, 255)


            txtEmax.BackColor = System.Drawing.Color.FromArgb(59, 68, 83)
            txtEmax.ForeColor = System.Drawing.Color.FromArgb(255, 255, 255)

        Else
            ' Light scheme: black text on a near-white form, with white input fields.
            Me.BackColor = System.Drawing.Color.FromArgb(245, 245, 245)
            label1.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
            Label2.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
            Label3.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
            Label4.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
            Label5.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
            Label6.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
            Label7.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
            Label8.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
            Label9.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
            Label10.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)

            ' The button takes the same near-white as the form, while the inputs below are pure
            ' white.
            btSalva.BackColor = System.Drawing.Color.FromArgb(245, 245, 245)
            btSalva.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)

            cmbNE.BackColor = System.Drawing.Color.FromArgb(255, 255, 255)
            cmbNE.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)

            cmbTipo.BackColor = System.Drawing.Color.FromArgb(255, 255, 255)
            cmbTipo.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)

            txtNomeTracciato.BackColor = System.Drawing.Color.FromArgb(255, 255, 255)
            txtNomeTracciato.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)

            txtPrgEnd.BackColor = System.Drawing.Color.FromArgb(255, 255, 255)
            txtPrgEnd.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)

            txtPrgStart.BackColor = System.Drawing.Color.FromArgb(255, 255, 255)
            txtPrgStart.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)

            txtVmin.BackColor = System.Drawing.Color.FromArgb(255, 255, 255)
            txtVmin.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)

            txtVmax.BackColor = System.Drawing.Color.FromArgb(255, 255, 255)
            txtVmax.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)

            txtImax.BackColor = System.Drawing.Color.FromArgb(255, 255, 255)
            txtImax.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)


            txtEmax.BackColor = System.Drawing.Color.FromArgb(255, 255, 255)
            txtEmax.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        End If
    End Sub
End Class
