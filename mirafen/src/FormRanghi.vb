''' <summary>
''' Dialog that collects settings for a rank check on a grid of segments, one row per segment.
''' Editing a segment's speed in column 1 fills columns 2 to 5 with that speed times a coefficient
''' for each of ranks A, B, C and P, read through mirafen for the current NE value. Editing a rank
''' column instead caps it at that rank's maximum speed. CellEnter records the speed before an edit
''' into velOld and CellEndEdit compares against it, while the aggiorna flag, set only once the form
''' is shown, keeps both idle during loading. The verify button ends the dialog with OK when its
''' inputs pass, and tema picks the colour set applied at load.
''' </summary>
<Runtime.Versioning.SupportedOSPlatform("windows")> Public Class FormRanghi
    ''' <summary>
    ''' Selects the palette in Load: 0 gives the dark colours and any other value the light ones, so
    ''' it must be set before the form loads.
    ''' </summary>
    Public tema As Integer = 1
    ''' <summary>
    ''' When True, verification also requires exactly one segment in the grid.
    ''' </summary>
    Public trattaUnica As Boolean = False

    Private Sub btVerifica_Click(sender As Object, e As EventArgs) Handles btVerifica.Click
        ' Both combos need a non-empty selection. With trattaUnica set, the grid must hold one
        ' row, or two rows where the second has an empty first cell, so one filled row plus a
        ' blank row still passes.
        If cmbTipo.SelectedItem <> "" And cmbNE.SelectedItem <> "" And (Not trattaUnica Or lstTratte.Rows.Count = 1 Or (lstTratte.Rows.Count = 2 AndAlso lstTratte.Rows(1).Cells(0).Value Is Nothing)) Then
            ' If the check fails nothing happens: the dialog stays open and no message is shown.
            DialogResult = DialogResult.OK
            Hide()
        End If

    End Sub

    ''' <summary>
    ''' Speed found in column 1 when that cell was entered, or left at its last value if the cell
    ''' was empty.
    ''' </summary>
    Private velOld As Double = 0
    Private Sub lstTratte_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles lstTratte.CellEndEdit
        If e.RowIndex < 0 Then Return
        ' NE, the coefficients and the limits are all read anew on every edit, so changes to them
        ' take effect on the next edit.
        Dim cmd As New mirafen
        Dim NE As String = cmd.ReadObjectXDATA("NE")
        If e.ColumnIndex = 1 Then 'velocità
            If lstTratte.Rows(e.RowIndex).Cells(1).Value Is Nothing Then Return
            ' A cell left without a number is cleared.
            If Not IsNumeric(lstTratte.Rows(e.RowIndex).Cells(1).Value) Then
                lstTratte.Rows(e.RowIndex).Cells(1).Value = Nothing
                MsgBox("Velocità non numerica", MsgBoxStyle.Exclamation, "Verifica ranghi")
                Return
            End If
            ' The cell value is converted to Double here, after the IsNumeric check above.
            Dim vel As Double = lstTratte.Rows(e.RowIndex).Cells(1).Value
            ' Recomputation is skipped before the form is shown, and when both the new speed and
            ' velOld are zero.
            If Not (aggiorna And (velOld <> 0 Or vel <> velOld)) Then Return
            ' Each rank speed is the segment speed times that rank's coefficient. For example, a
            ' speed of 100 with a coefficient of 0.8 for A puts 80 in column 2.
            lstTratte.Rows(e.RowIndex).Cells(2).Value = vel * cmd.leggeXML(NE, "VERIFICARANGHI", "Coefficienti_velocità_ranghi", "A")
            lstTratte.Rows(e.RowIndex).Cells(3).Value = vel * cmd.leggeXML(NE, "VERIFICARANGHI", "Coefficienti_velocità_ranghi", "B")
            lstTratte.Rows(e.RowIndex).Cells(4).Value = vel * cmd.leggeXML(NE, "VERIFICARANGHI", "Coefficienti_velocità_ranghi", "C")
            ' Values written here are not checked against the rank maxima in this method.
            lstTratte.Rows(e.RowIndex).Cells(5).Value = vel * cmd.leggeXML(NE, "VERIFICARANGHI", "Coefficienti_velocità_ranghi", "P")
        ElseIf e.ColumnIndex > 1 Then
            Dim rango As String = ""
            ' Columns 2 to 5 map to ranks A, B, C and P in that order, matching the coefficient
            ' columns filled above.
            Select Case e.ColumnIndex
                Case 2
                    rango = "A"
                Case 3
                    rango = "B"
                Case 4
                    rango = "C"
                Case 5
                    rango = "P"
            End Select
            ' A cell left without a number is cleared; a cleared cell converts to 0 and so is
            ' never capped.
            If Not IsNumeric(lstTratte.Rows(e.RowIndex).Cells(e.ColumnIndex).Value) AndAlso lstTratte.Rows(e.RowIndex).Cells(e.ColumnIndex).Value IsNot Nothing Then
                lstTratte.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = Nothing
                MsgBox("Velocità non numerica per il rango " & rango, MsgBoxStyle.Exclamation, "Verifica ranghi")
                Return
            End If
            Dim vel As Double = lstTratte.Rows(e.RowIndex).Cells(e.ColumnIndex).Value
            ' The limit is read for the rank that belongs to the edited column.
            Dim velMax As Double = cmd.leggeXML(NE, "VERIFICARANGHI", "Velocità_massima_ranghi", rango)
            If vel > velMax Then
                ' A speed above the limit is replaced by the limit. For example, entering 120 with
                ' a maximum of 100 leaves 100 in the cell, followed by a warning.
                lstTratte.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = velMax
                MsgBox("Velocità impostata maggiore di quella massima " & velMax.ToString & " per il rango " & rango, MsgBoxStyle.Exclamation, "Verifica ranghi")
            End If
        End If
    End Sub

    Private Sub lstTratte_CellEnter(sender As Object, e As DataGridViewCellEventArgs) Handles lstTratte.CellEnter
        ' Only the speed column is tracked, and only after the form has been shown, so that cell
        ' focus changes during loading do not set velOld.
        If aggiorna And Not e.RowIndex < 0 And e.ColumnIndex = 1 Then
            If Not lstTratte.Rows(e.RowIndex).Cells(1).Value Is Nothing Then
                velOld = lstTratte.Rows(e.RowIndex).Cells(1).Value
            End If
        End If
    End Sub

    ''' <summary>
    ''' False until the Shown event sets it to True. Until then, both CellEnter and the speed
    ''' recomputation in CellEndEdit do nothing.
    ''' </summary>
    Private aggiorna As Boolean = False
    Private Sub FormRanghi_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        aggiorna = True
    End Sub

    Private Sub FormRanghi_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Only tema 0 selects the dark palette. Any other value falls through to the light one.
        If tema = 0 Then
            BackColor = Color.FromArgb(33, 40, 48)
            label1.ForeColor = Color.FromArgb(255, 255, 255)
            Label2.ForeColor = Color.FromArgb(255, 255, 255)
            Label3.ForeColor = Color.FromArgb(255, 255, 255)
            Label4.ForeColor = Color.FromArgb(255, 255, 255)
            Label5.ForeColor = Color.FromArgb(255, 255, 255)
            Label6.ForeColor = Color.FromArgb(255, 255, 255)
            Label7.ForeColor = Color.FromArgb(255, 255, 255)
            Label9.ForeColor = Color.FromArgb(255, 255, 255)
            Label10.ForeColor = Color.FromArgb(255, 255, 255)
            btVerifica.BackColor = Color.FromArgb(59, 68, 83)
            btVerifica.ForeColor = Color.FromArgb(255, 255, 255)
            cmbNE.BackColor = Color.FromArgb(59, 68, 83)
            cmbNE.ForeColor = Color.FromArgb(255, 255, 255)
            cmbTipo.BackColor = Color.FromArgb(59, 68, 83)
            cmbTipo.ForeColor = Color.FromArgb(255, 255, 255)
            txtNomeTracciato.BackColor = Color.FromArgb(59, 68, 83)
            txtNomeTracciato.ForeColor = Color.FromArgb(255, 255, 255)
            txtPrgEnd.BackColor = Color.FromArgb(59, 68, 83)
            txtPrgEnd.ForeColor = Color.FromArgb(255, 255, 255)
            txtPrgStart.BackColor = Color.FromArgb(59, 68, 83)
            txtPrgStart.ForeColor = Color.FromArgb(255, 255, 255)
            txtVmin.BackColor = Color.FromArgb(59, 68, 83)
            txtVmin.ForeColor = Color.FromArgb(255, 255, 255)
            txtVmax.BackColor = Color.FromArgb(59, 68, 83)
            txtVmax.ForeColor = Color.FromArgb(255, 255, 255)
            ' Header visual styles are turned off so that the custom header colours below are
            ' actually drawn.
            lstTratte.EnableHeadersVisualStyles = False
            lstTratte.ColumnHeadersDefaultCellStyle.BackColor = Color.FromArgb(46, 52, 64)
            lstTratte.ColumnHeadersDefaultCellStyle.ForeColor = Color.FromArgb(255, 255, 255)
            lstTratte.DefaultCellStyle.BackColor = Color.FromArgb(59, 68, 83)
            lstTratte.DefaultCellStyle.ForeColor = Color.FromArgb(255, 255, 255)
        Else
            BackColor = Color.FromArgb(245, 245, 245)
            label1.ForeColor = Color.FromArgb(0, 0, 0)
            Label2.ForeColor = Color.FromArgb(0, 0, 0)
            Label3.ForeColor = Color.FromArgb(0, 0, 0)
            Label4.ForeColor = Color.FromArgb(0, 0, 0)
            Label5.ForeColor = Color.FromArgb(0, 0, 0)
            Label6.ForeColor = Color.FromArgb(0, 0, 0)
            Label7.ForeColor = Color.FromArgb(0, 0, 0)
            Label9.ForeColor = Color.FromArgb(0, 0, 0)
            Label10.ForeColor = Color.FromArgb(0, 0, 0)
            btVerifica.BackColor = Color.FromArgb(245, 245, 245)
            btVerifica.ForeColor = Color.FromArgb(0, 0, 0)
            cmbNE.BackColor = Color.FromArgb(255, 255, 255)
            cmbNE.ForeColor = Color.FromArgb(0, 0, 0)
            cmbTipo.BackColor = Color.FromArgb(255, 255, 255)
            cmbTipo.ForeColor = Color.FromArgb(0, 0, 0)
            txtNomeTracciato.BackColor = Color.FromArgb(255, 255, 255)
            txtNomeTracciato.ForeColor = Color.FromArgb(0, 0, 0)
            txtPrgEnd.BackColor = Color.FromArgb(255, 255, 255)
            txtPrgEnd.ForeColor = Color.FromArgb(0, 0, 0)
            txtPrgStart.BackColor = Color.FromArgb(255, 255, 255)
            txtPrgStart.ForeColor = Color.FromArgb(0, 0, 0)
            txtVmin.BackColor = Color.FromArgb(255, 255, 255)
            txtVmin.ForeColor = Color.FromArgb(0, 0, 0)
            txtVmax.BackColor = Color.FromArgb(255, 255, 255)
            txtVmax.ForeColor = Color.FromArgb(0, 0, 0)
            ' Turned off here as well, so the light header colour also applies.
            lstTratte.EnableHeadersVisualStyles = False
            lstTratte.ColumnHeadersDefaultCellStyle.BackColor = Color.FromArgb(240, 240, 240)
            lstTratte.ColumnHeadersDefaultCellStyle.ForeColor = Color.FromArgb(0, 0, 0)
            lstTratte.DefaultCellStyle.BackColor = Color.FromArgb(255, 255, 255)
            lstTratte.DefaultCellStyle.ForeColor = Color.FromArgb(0, 0, 0)
        End If
    End Sub
End Class
