' Displays the results of a road-geometry check: a tree of analysed elements and three grids
' showing the element picked in it. A left click on a node stores its Tag in selPos and looks up
' the matching datiEnt in listadati to fill the grids. The editable grid sends radius or A changes
' for that same element back to VerificaNormativa. A click on a check row loads an embedded RTF
' help page chosen by check name and tipoCalcolo. The caller must set listadati and tipoCalcolo
' before the user interacts with the form.
Imports System.Reflection
Imports System.Runtime.Versioning
Imports Autodesk.AutoCAD.Windows

<SupportedOSPlatform("windows")>
Public Class FormMostraRisultatiAnalisi
    ''' <summary>
    ''' Searched by pos against the Tag of the clicked tree node; it must not be Nothing once a node
    ''' is clicked, or Find throws.
    ''' </summary>
    Public listadati As List(Of datiEnt)
    ''' <summary>
    ''' Tag of the last left-clicked node; the edit handler uses it to decide which element to
    ''' modify, so edits go to the last selected element and use an empty key before any click.
    ''' </summary>
    Dim selPos As String = ""
    ''' <summary>
    ''' "R" or "C" selects the help file suffix; it is also passed unchanged to verifica when the
    ''' report is refreshed.
    ''' </summary>
    Public tipoCalcolo As String = ""

    Public Sub New()

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().

    End Sub

    ''' <summary>
    ''' Appends ".rtf" when the name does not already contain it anywhere (case-insensitive), then
    ''' prefixes the assembly name to build the manifest resource name. For example,
    ''' "Criterio_Ottico_rampe.rtf" is kept and becomes AssemblyName() +
    ''' "Criterio_Ottico_rampe.rtf". Returns Nothing when no such resource exists, and the caller
    ''' owns and disposes the stream.
    ''' </summary>
    Public Shared Function GetRTFfile(RTFName As String) As IO.Stream
        Dim a As Assembly = Assembly.GetExecutingAssembly
        If InStr(RTFName.ToLower, ".rtf") <= 0 Then RTFName += ".rtf"
        RTFName = VerificaNormativa.AssemblyName() + RTFName
        Dim stream As System.IO.Stream = a.GetManifestResourceStream(RTFName)
        If Not stream Is Nothing Then
            GetRTFfile = stream
        Else
            GetRTFfile = Nothing
        End If
    End Function

    Private Sub FormMostraRisultatiAnalisi_Load(sender As Object, e As EventArgs) Handles MyBase.Load


    End Sub

    Private Sub TreeViewRisultati_NodeMouseDoubleClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles TreeViewRisultati.NodeMouseDoubleClick
        ' The node Tag holds the same pos key used by listadati.
        VerificaNormativa.ZoomToSegment(e.Node.Tag)
    End Sub

    Private Sub ButtonOpenReport_Click(sender As Object, e As EventArgs) Handles ButtonOpenReport.Click
        System.Diagnostics.Process.Start("Notepad.Exe", VerificaNormativa.ReportFileName())
    End Sub

    Private Sub ButtonRefreshReport_Click(sender As Object, e As EventArgs) Handles ButtonRefreshReport.Click
        Dim verif As New VerificaNormativa
        ' Reruns the whole check with the current tipoCalcolo on a fresh instance.
        verif.verifica(tipoCalcolo)
    End Sub

    Private Sub TreeViewRisultati_NodeMouseClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles TreeViewRisultati.NodeMouseClick
        If e.Button = MouseButtons.Left Then
            selPos = e.Node.Tag
            Dim dat As datiEnt = listadati.Find(Function(x) x.pos = selPos)

            If Not dat Is Nothing Then
                ' A pos of "3" with tipo "Curva" shows "3 - Curva"; a pos not greater than zero
                ' shows only the tipo.
                lblTipoEnt.Text = If(dat.pos > 0, dat.pos + " - " + dat.tipo, dat.tipo)
                Call compilaTabella(dgProgressive, dat.progressive)
                Call compilaTabellaVerifiche(dgVerifiche, dat.verifiche)
                Call compilaTabellaEdit(dgEdit, dat.editabili)
            End If
            ' Clearing the help pane stops it from showing text for a check of the previously
            ' selected element.
            RichTextBoxGuida.Text = " "
        End If
    End Sub

    ''' <summary>
    ''' Writes each pair as a two-column row (key, value), in the dictionary's enumeration order.
    ''' </summary>
    Public Sub compilaTabella(tab As DataGridView,
                              dati As Dictionary(Of String, String))
        ' Svuota la DataGridView prima di aggiungere nuovi dati
        tab.Rows.Clear()

        ' Aggiunge le righe alla DataGridView
        If Not dati Is Nothing Then

            For Each riga In dati
                tab.Rows.Add(riga.Key, riga.Value)
            Next
        End If
    End Sub

    Public Sub compilaTabellaEdit(tab As DataGridView,
                                  dati As Dictionary(Of String, String))
        ' Svuota la DataGridView prima di aggiungere nuovi dati
        tab.Rows.Clear()

        ' Aggiunge le righe alla DataGridView
        If Not dati Is Nothing Then
            For Each riga In dati
                ' The third cell is the "Applica" text of column 2, which dgEdit_CellContentClick
                ' treats as the apply button.
                tab.Rows.Add(riga.Key, riga.Value, "Applica")
            Next
        End If
    End Sub

    ''' <summary>
    ''' Each list must hold at least one element, because First throws on an empty list. Element 0
    ''' is a status code and the rest fill cells 1 onward. For example, {"KO","12.5","20"} gives a
    ''' red row with the key, 12.5 and 20.
    ''' </summary>
    Public Sub compilaTabellaVerifiche(tab As DataGridView,
                                  dati As Dictionary(Of String, List(Of String)))
        ' Svuota la DataGridView prima di aggiungere nuovi dati
        tab.Rows.Clear()

        ' Aggiunge le righe alla DataGridView
        If Not dati Is Nothing Then
            For Each riga In dati
                Dim ind As Integer = tab.Rows.Add(riga.Key)
                If riga.Value.First = "KO" Then
                    tab.Rows(ind).DefaultCellStyle.ForeColor = Color.White
                    tab.Rows(ind).DefaultCellStyle.BackColor = Color.Red
                ElseIf riga.Value.First = "WR" Then
                    tab.Rows(ind).DefaultCellStyle.ForeColor = Color.White
                    tab.Rows(ind).DefaultCellStyle.BackColor = Color.Blue
                End If
                ' Starts at 1 so the status code is never shown; the key already occupies cell 0.
                For i = 1 To riga.Value.Count - 1
                    tab.Rows(ind).Cells(i).Value = riga.Value.Item(i)
                Next
            Next
        End If
    End Sub

    Private Sub dgEdit_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgEdit.CellContentClick
        ' Column 2 is the "Applica" button column; clicks on other cells, or on its header, do
        ' nothing.
        If e.ColumnIndex = 2 And e.RowIndex >= 0 Then
            Dim verif As New VerificaNormativa
            Dim dato As String = dgEdit.Rows(e.RowIndex).Cells(1).Value
            ' Only a numeric, positive value is applied.
            If IsNumeric(dato) Then
                ' The text is converted for a numeric comparison, so "0" or "-5" is ignored.
                If dato > 0 Then
                    ' Only the "Raggio" and "A" rows call VerificaNormativa; other row names skip
                    ' the call but still rebuild editabili below.
                    If dgEdit.Rows(e.RowIndex).Cells(0).Value = "Raggio" Then
                        verif.modificaRaggio(selPos, dato)
                    ElseIf dgEdit.Rows(e.RowIndex).Cells(0).Value = "A" Then
                        verif.modificaParA(selPos, dato)
                    End If
                    Dim dat As datiEnt = listadati.Find(Function(x) x.pos = selPos)
                    If Not dat Is Nothing Then
                        ' The stored dictionary is rebuilt from every grid row, so selecting the
                        ' node again shows the edited values. CDbl also requires each row's value
                        ' to be numeric.
                        dat.editabili = New Dictionary(Of String, String)
                        For Each r As DataGridViewRow In dgEdit.Rows
                            dat.editabili.Add(r.Cells(0).Value, CDbl(r.Cells(1).Value).ToString)
                        Next
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub dgVerifiche_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgVerifiche.CellContentClick
        ' A click on the column header (row -1) shows no help.
        If e.RowIndex < 0 Then Exit Sub
        ' The check name in column 0 selects the help page.
        Dim nomeVerifica As String = dgVerifiche.Rows(e.RowIndex).Cells(0).Value
        Dim rtf As System.IO.Stream = Nothing

        Dim suffisso As String = ""
        ' With tipoCalcolo "R", "Criterio Ottico" loads "Criterio_Ottico_rampe.rtf". Any value
        ' other than "R" or "C" uses the base name with no suffix.
        If tipoCalcolo = "R" Then
            suffisso = "_rampe"
        ElseIf tipoCalcolo = "C" Then
            suffisso = "_ciclo"
        End If
        ' Both sides are upper-cased, so matching ignores case. A check name not listed leaves
        ' rtf as Nothing and blanks the help text.
        Select Case nomeVerifica.ToUpper
            Case "Lunghezza minima rettifilo".ToUpper
                rtf = GetRTFfile("Rettilineo_L_Min" + suffisso + ".rtf")
            Case "Lunghezza massima rettifilo".ToUpper
                rtf = GetRTFfile("Rettilineo_L_Max" + suffisso + ".rtf")
            Case "Lunghezza massima rettifilo: flesso massimo consentito".ToUpper
                rtf = GetRTFfile("Lungh_max_rettifilo_flesso" + suffisso + ".rtf")
            Case "Relazione rettifilo <-> curve: raggio minimo".ToUpper
                rtf = GetRTFfile("Relazione_rettifilo_curve" + suffisso + ".rtf")
            Case "Sviluppo minimo curva".ToUpper
                rtf = GetRTFfile("Sviluppo_minimo_curva" + suffisso + ".rtf")
            ' Both checks share one help page.
            Case "Raggio minimo curva".ToUpper, "Raggio minimo ciglio interno".ToUpper
                rtf = GetRTFfile("Raggio_minimo_curva" + suffisso + ".rtf")
            Case "Limitazione contraccolpo".ToUpper
                rtf = GetRTFfile("Limitazione_contraccolpo" + suffisso + ".rtf")
            Case "Limitazione contraccolpo semplificata".ToUpper
                rtf = GetRTFfile("Limitazione_contraccolpo_semplificata" + suffisso + ".rtf")
            Case "Criterio Ottico".ToUpper
                rtf = GetRTFfile("Criterio_Ottico" + suffisso + ".rtf")
            Case "Campo utilizzo clotoidi".ToUpper
                rtf = GetRTFfile("Campo_utilizzazione_clotoidi" + suffisso + ".rtf")
            Case "Necessario allargamento in curva".ToUpper
                rtf = GetRTFfile("Allargamento_in_Curva" + suffisso + ".rtf")
            Case "Limitazione rollio".ToUpper
                rtf = GetRTFfile("Criterio_Limitazione_Rollio" + suffisso + ".rtf")
            ' All three cases about missing variable-radius curves share one help page.
            Case "Rettilineo non seguito da una curva a raggio variabile".ToUpper,
                 "Curva circolare non preceduta/seguita da una curva a raggio variabile ma di raggio maggiore di R'".ToUpper,
                "Curva circolare non preceduta/seguita da una curva a raggio variabile".ToUpper
                rtf = GetRTFfile("Necessita_clotoidi" + suffisso + ".rtf")
        End Select
        If Not rtf Is Nothing Then
            RichTextBoxGuida.LoadFile(rtf, RichTextBoxStreamType.RichText)
            ' LoadFile has already read the content, so the resource stream is released right
            ' away.
            rtf.Dispose()
        Else
            RichTextBoxGuida.Text = " "
        End If
    End Sub
End Class
