' Shows the results of a report check in a tree and fills three grids with the data of an entry
' found in listadati, matched to the node's Tag. A right-click on a node stores that Tag in
' selPos. The edit grid's button then uses selPos to send a new radius or length to a mirafen
' instance and writes the edited values back into the same entry. tipoReport ("F", "A" or "R")
' chooses which check is rerun, which edit calls are made and which table title is used, so it and
' listadati must be set before the user interacts. Changing the combos reruns the rank check only
' once caricamentoCompleto is True.
Imports System.IO
<System.Runtime.Versioning.SupportedOSPlatform("windows")> _
Public Class FormMostraRisultatiAnalisi
    Public tvFull As TreeView = Nothing
    Public tipoReport As String
    Public listadati As List(Of mirafen.datiEnt)
    ''' <summary>
    ''' Tag of the last right-clicked node, possibly with the rank appended. It is shared between
    ''' NodeMouseClick and the edit button handler, so edits before any right-click look up "".
    ''' </summary>
    Dim selPos As String = ""
    Public caricamentoCompleto As Boolean = False

    Private Sub FormMostraRisultatiAnalisi_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    Shared Function GetRTFfile(ByVal RTFName As String) As Stream
        Return Nothing
    End Function


    ''' <summary>
    ''' Walks from the clicked node up to the root and compares each text case-insensitively against
    ''' known headings, so a detail node picks up the help file of a heading above it. The first
    ''' seven matches stop the walk. The last four keep climbing, so a matching ancestor higher up
    ''' replaces their stream. With no stream the box gets a single space; otherwise the node text
    ''' and a separator line are put in front of the loaded text.
    ''' </summary>
    Private Sub AggiornaRTBox(nodo As TreeNode)
        Dim t As TreeNode = nodo
        Dim f As Stream = Nothing
        Do
            Select Case t.Text.ToUpper
                Case "Lunghezza minima rettifilo".ToUpper
                    f = GetRTFfile("Rettilineo_L_Min.rtf")
                    Exit Do
                Case "Lunghezza massima rettifilo".ToUpper
                    f = GetRTFfile("Rettilineo_L_Max.rtf")
                    Exit Do
                Case "Relazione rettifilo <-> curve".ToUpper
                    f = GetRTFfile("Relazione_rettifilo_curve.rtf")
                    Exit Do
                Case "Sviluppo minimo curva".ToUpper
                    f = GetRTFfile("Sviluppo_minimo_curva.rtf")
                    Exit Do
                Case "Raggio minimo curva".ToUpper
                    f = GetRTFfile("Raggio_minimo_curva.rtf")
                    Exit Do
                Case "Limitazione del contraccolpo".ToUpper
                    f = GetRTFfile("Limitazione_contraccolpo.rtf")
                    Exit Do
                Case "Criterio Ottico".ToUpper
                    f = GetRTFfile("Criterio_Ottico.rtf")
                    Exit Do
                Case "Campo di utilizzazione clotoidi".ToUpper
                    f = GetRTFfile("Campo_utilizzazione_clotoidi.rtf")
                Case "Allargamento in curva".ToUpper
                    f = GetRTFfile("Allargamento_in_Curva.rtf")
                Case "Limitazione del rollio".ToUpper
                    f = GetRTFfile("Criterio_Limitazione_Rollio.rtf")
                Case "Rettilineo non seguito da una curva a raggio variabile".ToUpper, "Curva circolare non seguita da una curva a raggio variabile".ToUpper
                    f = GetRTFfile("Necessita_clotoidi.rtf")
            End Select
            t = t.Parent
        Loop While Not t Is Nothing
        If Not f Is Nothing Then
            RichTextBoxGuida.LoadFile(f, RichTextBoxStreamType.RichText)
            RichTextBoxGuida.Text = nodo.Text & vbCrLf & "---" & vbCrLf & vbCrLf & RichTextBoxGuida.Text
        Else
            RichTextBoxGuida.Text = " "
        End If
    End Sub

    Private Sub ButtonOpenReport_Click(sender As Object, e As EventArgs) Handles ButtonOpenReport.Click
        ' Opens whatever path mirafen.ReportFileName returns in Notepad.
        System.Diagnostics.Process.Start("Notepad.Exe", mirafen.ReportFileName())
    End Sub

    Private Sub ButtonRefreshReport_Click(sender As Object, e As EventArgs) Handles ButtonRefreshReport.Click
        ' A new mirafen instance is made for each click. A tipoReport other than "F", "A" or "R"
        ' makes the click do nothing.
        Dim cmd As New mirafen
        If tipoReport = "F" Then
            cmd.verificaFerroviaria()
        ElseIf tipoReport = "A" Then
            cmd.verificaAltimetrica()
        ElseIf tipoReport = "R" Then
            cmd.verificaRanghi(ComboTratte.SelectedItem, ComboRanghi.SelectedItem)
        End If
    End Sub

    Private Sub TreeViewRisultati_NodeMouseClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles TreeViewRisultati.NodeMouseClick
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' Only right-clicks change the selection; left clicks leave the grids as they are.
            selPos = e.Node.Tag
            ' For rank reports a non-negative tag gets the selected rank appended, because
            ' listadati keys those entries by position plus rank.
            If tipoReport = "R" AndAlso selPos >= 0 Then selPos &= ComboRanghi.SelectedItem.ToString
            Dim dati As mirafen.datiEnt = listadati.Find(Function(x) x.pos = selPos)
            If Not dati Is Nothing Then
                Dim posTest As String = ""
                ' A key that parses as a number is used whole. Otherwise its last character, the
                ' appended rank, is dropped; for example "12" with a rank suffix "B" becomes "12B"
                ' and is reduced back to "12".
                If Int32.TryParse(dati.pos, 1) Or Double.TryParse(dati.pos, 1) Then
                    posTest = dati.pos
                Else
                    posTest = dati.pos.Substring(0, dati.pos.Length - 1)
                End If

                ' A position above zero is shown before the type; zero or negative positions show
                ' the type alone.
                lblTipoEnt.Text = If(CInt(posTest) > 0, posTest & " - " & dati.tipo, dati.tipo)
                compilaTabella(dgProgressive, dati.progressive)
                compilaTabellaVerifiche(dgVerifiche, dati.verifiche)
                compilaTabellaEdit(dgEdit, dati.editabili)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the grid as key/value rows; a Nothing dictionary leaves it empty.
    ''' </summary>
    Public Sub compilaTabella(tab As DataGridView, dati As Dictionary(Of String, String))
        tab.Rows.Clear()
        If Not dati Is Nothing Then
            For Each item As KeyValuePair(Of String, String) In dati
                tab.Rows.Add(New Object() {item.Key, item.Value})
            Next
        End If
    End Sub
    ''' <summary>
    ''' Each row gets a third cell with the text "Applica", which dgEdit_CellContentClick treats as
    ''' its action button in column 2.
    ''' </summary>
    Public Sub compilaTabellaEdit(tab As DataGridView, dati As Dictionary(Of String, String))
        tab.Rows.Clear()
        If Not dati Is Nothing Then
            For Each item As KeyValuePair(Of String, String) In dati
                tab.Rows.Add(New Object() {item.Key, item.Value, "Applica"})
            Next
        End If
    End Sub
    ''' <summary>
    ''' The first element of each list is the outcome, and the rest go into cells 1 onward. For
    ''' example {"KO","12.5","10"} gives a white-on-red row with the key, 12.5 and 10.
    ''' </summary>
    Public Sub compilaTabellaVerifiche(tab As DataGridView, dati As Dictionary(Of String, List(Of String)))
        tab.Rows.Clear()
        If Not dati Is Nothing Then
            For Each item As KeyValuePair(Of String, List(Of String)) In dati
                Dim rigaNew As Integer = tab.Rows.Add(New Object() {item.Key})
                Dim esito = item.Value.First()
                If esito = "KO" Then
                    tab.Rows(rigaNew).DefaultCellStyle.ForeColor = Color.White
                    tab.Rows(rigaNew).DefaultCellStyle.BackColor = Color.Red
                End If
                For i As Integer = 1 To item.Value.Count - 1
                    tab.Rows(rigaNew).Cells(i).Value = item.Value(i)
                Next
            Next
        End If
    End Sub

    Private Sub ComboTratte_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboTratte.SelectedIndexChanged
        ' Runs only after caricamentoCompleto becomes True, so combo changes while it is still
        ' False, its initial value, do not start a rank check.
        If (tipoReport = "R") And caricamentoCompleto Then
            Dim cmd As New mirafen
            cmd.verificaRanghi(ComboTratte.SelectedItem, ComboRanghi.SelectedItem)
        End If
    End Sub

    Private Sub ButtonInsertTable_Click(sender As Object, e As EventArgs) Handles ButtonInsertTable.Click
        Dim tipoTab As String = ""
        If tipoReport = "F" Then
            tipoTab = "Verifica Planimetrica"
        ElseIf tipoReport = "A" Then
            tipoTab = "Verifica Altimetrica"
        ElseIf tipoReport = "R" Then
            tipoTab = "Verifica Ranghi"
        End If
        Dim cmd As New mirafen
        ' Reads the current report file for this type and inserts it as a table, titled by type
        ' and the name in TextBoxNomeTracciato. An unknown type gives an empty title.
        Dim report As List(Of mirafen.datiTabella) = cmd.leggeReport(mirafen.ReportFileName(), tipoReport)
        cmd.creaTabella(tipoTab, TextBoxNomeTracciato.Text, tipoReport, report)
    End Sub

    Private Sub dgEdit_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgEdit.CellContentClick
        ' Only the "Applica" column starts an edit; clicks on name or value cells are ignored.
        If e.ColumnIndex = 2 Then
            Dim cmd As New mirafen
            Dim newValore As String = dgEdit.Rows(e.RowIndex).Cells(1).Value
            ' The empty and numeric checks must come first, because AndAlso skips the numeric
            ' comparison, which would fail on "" or other text.
            If (newValore <> "" AndAlso IsNumeric(newValore) AndAlso newValore > 0) Then
                ' Planimetric and rank entries are edited through selPos. Altimetric ones are
                ' edited through the entry's id, and only for "Raggio".
                If (tipoReport = "F" Or tipoReport = "R") Then
                    If dgEdit.Rows(e.RowIndex).Cells(0).Value = "Raggio" Then
                        cmd.modificaRaggio(selPos, newValore)
                    ElseIf dgEdit.Rows(e.RowIndex).Cells(0).Value = "Lunghezza" Then
                        cmd.modificaLunghezza(selPos, newValore)
                    End If
                ElseIf tipoReport = "A" Then
                    If dgEdit.Rows(e.RowIndex).Cells(0).Value = "Raggio" Then
                        Dim de As mirafen.datiEnt = listadati.Find(Function(x) x.pos = selPos)
                        If de IsNot Nothing Then cmd.modificaRaggioAltimetria(de.id, newValore)
                    End If
                End If
                ' Copies every grid row back into the entry so the next right-click shows the new
                ' values. CDbl makes each value a number string, and Add throws if two rows share
                ' a name.
                Dim dato As mirafen.datiEnt = listadati.Find(Function(x) x.pos = selPos)
                If Not dato Is Nothing Then
                    dato.editabili = New Dictionary(Of String, String)
                    For Each item As DataGridViewRow In dgEdit.Rows
                        dato.editabili.Add(item.Cells(0).Value, CDbl(item.Cells(1).Value).ToString)
                    Next
                End If
            End If
        End If
    End Sub

    Private Sub ComboRanghi_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboRanghi.SelectedIndexChanged
        ' Uses the same caricamentoCompleto gate as the other combo, with the current pair of
        ' selections.
        If (tipoReport = "R") And caricamentoCompleto Then
            Dim cmd As New mirafen
            cmd.verificaRanghi(ComboTratte.SelectedItem, ComboRanghi.SelectedItem)
        End If
    End Sub

    Private Sub TreeViewRisultati_BeforeSelect(sender As Object, e As TreeViewCancelEventArgs) Handles TreeViewRisultati.BeforeSelect
        Dim selected As TreeNode = TreeViewRisultati.SelectedNode
    End Sub

    Private Sub TreeViewRisultati_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles TreeViewRisultati.AfterSelect
    End Sub

    Private Sub TreeViewRisultati_NodeMouseDoubleClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles TreeViewRisultati.NodeMouseDoubleClick
        ' A double-click hands the node to mirafen.ZoomToSegment.
        mirafen.ZoomToSegment(e.Node)
    End Sub
End Class
