''' <summary>
''' Dialog of verifica: road type from the criteria file, design speed, axis-to-edge distance and
''' an optional speed diagram. The caller fills it, shows it modally and reads its controls when
''' DialogResult is OK.
''' </summary>
Public Class FormTipodiStrada

    ''' <summary>
    ''' Read only in Load, so it must be set before the form is shown. 0 gives the dark theme and
    ''' every other value the light one.
    ''' </summary>
    Public tema As Integer = 1

    ''' <summary>
    ''' Speed diagram picked with btSelVel. Nothing leaves the check on the alignment's design
    ''' speeds.
    ''' </summary>
    Public selVel As Autodesk.Civil.DatabaseServices.Profile = Nothing

    ' Speed/radius pairs {vMin, rMin, vMax, rMax} of each road type, keyed by the type name.
    Private velRaggi As New Dictionary(Of String, Double())

    Public Sub FormReset()
        ComboTipoStrada.Items.Clear()
        velRaggi.Clear()
        lblVelRaggi.Text = ""
        TB_speed.Text = ""
        ' CStr writes the current culture's decimal separator, which is what the caller's
        ' conversion reads back.
        txtDistAsseCiglio.Text = CStr(3.75)
        selVel = Nothing
        lblSelVel.Text = "nessuno"
    End Sub

    Public Sub FormPopulateCombo(ByVal tipoStrada As String)
        ComboTipoStrada.Items.Add(tipoStrada)
    End Sub

    ''' <summary>
    ''' The pairs belong to the type added last by FormPopulateCombo.
    ''' </summary>
    Public Sub FormPopulateSpeedRadius(ByVal vMin As Double, ByVal rMin As Double, ByVal vMax As Double, ByVal rMax As Double)
        velRaggi(ComboTipoStrada.Items(ComboTipoStrada.Items.Count - 1)) = {vMin, rMin, vMax, rMax}
    End Sub

    ''' <summary>
    ''' A type not in the combo, or "", leaves no type selected.
    ''' </summary>
    Public Sub FormSetType(ByVal tipoStrada As String)
        ComboTipoStrada.SelectedIndex = ComboTipoStrada.FindStringExact(tipoStrada)
    End Sub

    Public Sub FormSetSpeed(ByVal velocita As String)
        TB_speed.Text = velocita
    End Sub

    Private Sub ComboTipoStrada_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboTipoStrada.SelectedIndexChanged
        Dim vr() As Double = Nothing
        If velRaggi.TryGetValue(ComboTipoStrada.Text, vr) Then
            lblVelRaggi.Text = "Vp " & vr(0) & " - " & vr(2) & " km/h, R min " & vr(1) & " - " & vr(3) & " m"
        Else
            lblVelRaggi.Text = ""
        End If
    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        ' The caller converts speed and distance without checks, so the dialog stays open, with
        ' no message, until a type is chosen and both are numbers.
        If ComboTipoStrada.Text <> "" And IsNumeric(TB_speed.Text) And IsNumeric(txtDistAsseCiglio.Text) Then
            Me.DialogResult = DialogResult.OK
            Me.Hide()
        End If
    End Sub

    ''' <summary>
    ''' Picks the speed diagram at the command line. Cancelling keeps the earlier choice.
    ''' </summary>
    Private Sub btSelVel_Click(sender As Object, e As EventArgs) Handles btSelVel.Click
        Try
            Dim doc As Autodesk.AutoCAD.ApplicationServices.Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            Dim peo As New Autodesk.AutoCAD.EditorInput.PromptEntityOptions(vbLf & "Selezionare diagramma delle velocità: ")
            peo.SetRejectMessage(vbLf & "La selezione deve essere un profilo:" & vbLf)
            peo.AddAllowedClass(GetType(Autodesk.Civil.DatabaseServices.Profile), False)
            Dim per As Autodesk.AutoCAD.EditorInput.PromptEntityResult = doc.Editor.GetEntity(peo)
            If Not per.ObjectId.IsNull Then
                Using tr As Autodesk.AutoCAD.DatabaseServices.Transaction = doc.Database.TransactionManager.StartTransaction
                    selVel = TryCast(tr.GetObject(per.ObjectId, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead), Autodesk.Civil.DatabaseServices.Profile)
                End Using
                lblSelVel.Text = "selezionato"
            End If
        Catch ex As System.Exception
            MsgBox("Selezione diagramma delle velocità - " & ex.Message, MsgBoxStyle.Exclamation, "Verifica normativa")
        End Try
    End Sub

    'Tema
    Private Sub FormTipodiStrada_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If tema = 0 Then
            'tema scuro
            Me.BackColor = Color.FromArgb(33, 40, 48)
            lblTipo.ForeColor = Color.FromArgb(255, 255, 255)
            lblVelRaggi.ForeColor = Color.FromArgb(255, 255, 255)
            lblVelocita.ForeColor = Color.FromArgb(255, 255, 255)
            lblDiagramma.ForeColor = Color.FromArgb(255, 255, 255)
            lblSelVel.ForeColor = Color.FromArgb(255, 255, 255)
            lblObbligatori.ForeColor = Color.FromArgb(255, 255, 255)
            ' The caption box takes the form colour so it reads as a label.
            txtMsgLargStrada.BackColor = Color.FromArgb(33, 40, 48)
            txtMsgLargStrada.ForeColor = Color.FromArgb(255, 255, 255)
            ComboTipoStrada.BackColor = Color.FromArgb(59, 68, 83)
            ComboTipoStrada.ForeColor = Color.FromArgb(255, 255, 255)
            TB_speed.BackColor = Color.FromArgb(59, 68, 83)
            TB_speed.ForeColor = Color.FromArgb(255, 255, 255)
            txtDistAsseCiglio.BackColor = Color.FromArgb(59, 68, 83)
            txtDistAsseCiglio.ForeColor = Color.FromArgb(255, 255, 255)
            btSelVel.BackColor = Color.FromArgb(59, 68, 83)
            btSelVel.ForeColor = Color.FromArgb(255, 255, 255)
            ButtonOK.BackColor = Color.FromArgb(59, 68, 83)
            ButtonOK.ForeColor = Color.FromArgb(255, 255, 255)
            ButtonAnnulla.BackColor = Color.FromArgb(59, 68, 83)
            ButtonAnnulla.ForeColor = Color.FromArgb(255, 255, 255)
        Else
            'tema chiaro
            Me.BackColor = Color.FromArgb(245, 245, 245)
            lblTipo.ForeColor = Color.FromArgb(0, 0, 0)
            lblVelRaggi.ForeColor = Color.FromArgb(0, 0, 0)
            lblVelocita.ForeColor = Color.FromArgb(0, 0, 0)
            lblDiagramma.ForeColor = Color.FromArgb(0, 0, 0)
            lblSelVel.ForeColor = Color.FromArgb(0, 0, 0)
            lblObbligatori.ForeColor = Color.FromArgb(0, 0, 0)
            txtMsgLargStrada.BackColor = Color.FromArgb(245, 245, 245)
            txtMsgLargStrada.ForeColor = Color.FromArgb(0, 0, 0)
            ComboTipoStrada.BackColor = Color.FromArgb(255, 255, 255)
            ComboTipoStrada.ForeColor = Color.FromArgb(0, 0, 0)
            TB_speed.BackColor = Color.FromArgb(255, 255, 255)
            TB_speed.ForeColor = Color.FromArgb(0, 0, 0)
            txtDistAsseCiglio.BackColor = Color.FromArgb(255, 255, 255)
            txtDistAsseCiglio.ForeColor = Color.FromArgb(0, 0, 0)
            btSelVel.BackColor = Color.FromArgb(245, 245, 245)
            btSelVel.ForeColor = Color.FromArgb(0, 0, 0)
            ButtonOK.BackColor = Color.FromArgb(245, 245, 245)
            ButtonOK.ForeColor = Color.FromArgb(0, 0, 0)
            ButtonAnnulla.BackColor = Color.FromArgb(245, 245, 245)
            ButtonAnnulla.ForeColor = Color.FromArgb(0, 0, 0)
        End If
    End Sub
End Class
