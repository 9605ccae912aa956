''' <summary>The railway results palette: its tree, grids and buttons, used as a user does after a check.</summary>
<Collection("host")>
Public Class PaletteTest

    ''' <summary>The mirafen palette control (in the PaletteSet window); to be called on the UI thread.</summary>
    Private Shared Function Pannello() As Control
        ' Pannello finds the window by its exact title and the palette control by its type name
        ' alone. Single throws when no form or control matches, or when more than one does, so a
        ' second open palette window fails here.
        Dim finestra = Application.OpenForms.Cast(Of Form)().Single(Function(f) f.Text = "LanreNor - Verifica Ferroviaria")
        Return finestra.Controls.Cast(Of Control)().Single(Function(c) c.GetType().Name = "FormMostraRisultatiAnalisi")
    End Function

    ''' <summary>
    ''' Controllo searches all nested children by control name. Single throws on a missing or
    ''' duplicated name, and CType throws when the control is not a T. It reads live controls, so
    ''' callers must already be on the UI thread.
    ''' </summary>
    Private Shared Function Controllo(Of T As Control)(nome As String) As T
        Return CType(Pannello().Controls.Find(nome, True).Single(), T)
    End Function

    ''' <summary>The palette's tree, one "text [icon]" per top node, joined by "|".</summary>
    Friend Shared Function Albero() As String
        Dim testo = ""
        ' The query runs on the UI thread, and the result leaves through the captured testo. An
        ' exception inside is rethrown by SulThreadUI wrapped in a new Exception.
        SulThreadUI(Sub() testo = String.Join("|", Controllo(Of TreeView)("TreeViewRisultati").Nodes.Cast(Of TreeNode).Select(Function(n) n.Text & " [" & n.ImageKey & "]")))
        Return testo
    End Function

    ''' <summary>A grid's rows, cells joined by ";" and rows by "|".</summary>
    Private Shared Function Griglia(nome As String) As String
        ' A cell whose Value is Nothing is dropped with no empty slot, so an edit row reads
        ' "Raggio;1200.0;Applica". A cell holding an empty string still leaves an empty field, as
        ' in ";;70mm". The method does not switch threads itself.
        Return String.Join("|", Controllo(Of DataGridView)(nome).Rows.Cast(Of DataGridViewRow).Select(
            Function(r) String.Join(";", r.Cells.Cast(Of DataGridViewCell).Where(Function(c) c.Value IsNot Nothing).Select(Function(c) c.Value))))
    End Function

    ''' <summary>Clicks (right button) or double-clicks the top node whose text starts with "numero - ".</summary>
    Private Shared Sub Clic(numero As String, Optional doppio As Boolean = False)
        Dim albero = Controllo(Of TreeView)("TreeViewRisultati")
        ' The key followed by " -" keeps "2" from matching "2.4 - …", because the next character
        ' there is "." rather than a space. First throws when no top node matches, and only
        ' top-level nodes are searched.
        Dim nodo = albero.Nodes.Cast(Of TreeNode).First(Function(n) n.Text.StartsWith(numero & " -"))
        If doppio Then
            ' Invoca calls the protected handler by reflection, which raises the tree's event as a
            ' real double click with the left button and a click count of 2 would.
            Invoca(albero, "OnNodeMouseDoubleClick", New TreeNodeMouseClickEventArgs(nodo, MouseButtons.Left, 2, 0, 0))
        Else
            ' A single right-button click with a click count of 1; this is the handler that fills
            ' the label and the three grids.
            Invoca(albero, "OnNodeMouseClick", New TreeNodeMouseClickEventArgs(nodo, MouseButtons.Right, 1, 0, 0))
        End If
    End Sub

    ''' <summary>Types a value in the edit grid's first row and presses its "Applica" cell.</summary>
    Private Shared Sub Applica(valore As String)
        Dim griglia = Controllo(Of DataGridView)("dgEdit")
        ' Column 1 of the first edit row holds the value, and column 2 holds the Applica cell.
        griglia.Rows(0).Cells(1).Value = valore
        ' The arguments are column 2, row 0, so the content click lands on the Applica cell of the
        ' row just edited.
        Invoca(griglia, "OnCellContentClick", New DataGridViewCellEventArgs(2, 0))
    End Sub

    Private Shared Sub Bottone(nome As String)
        Controllo(Of Button)(nome).PerformClick()
    End Sub

    <Fact>
    Public Sub Clic_destro_riempie_le_griglie()
        Dim griglie = ""
        ' Each case is "drawing|node|node…". Split gives the file in part 0, and the remaining
        ' parts are the node keys to click, in order.
        For Each prova In {"ferrovia.xml|3|2", "composte.xml|2.4|2.3|2.1|5.2"}
            Dim parti = prova.Split("|"c)
            Apri(parti(0))
            ' No answers are passed, so any modal form the command opens is closed, and message
            ' boxes are read into Messaggi.
            Digita("VerificaFerroviaria")
            For Each nodo In parti.Skip(1)
                Esegui(Sub()
                           Clic(nodo)
                           ' Each click appends the label and then the three grids, each ended by
                           ' vbLf. The assertions can therefore anchor on a grid's start or end,
                           ' or on one node's edit grid running into the next node's label.
                           griglie &= Controllo(Of Label)("lblTipoEnt").Text & vbLf & Griglia("dgProgressive") & vbLf & Griglia("dgVerifiche") & vbLf & Griglia("dgEdit") & vbLf
                       End Sub)
            Next
        Next
        Assert.Contains("2.4 - Curva circolare" & vbLf & "Iniziale;0+650.00|Finale;0+850.00|", griglie)
        Assert.Contains("|Raggio;1200m|", griglie)
        Assert.Contains(vbLf & "Raggio della curva;1200m;1631.6049m|", griglie)
        ' The edit grid of node 2.4 is followed directly by the label of 2.3, because the nodes
        ' are clicked in the order listed.
        Assert.Contains(vbLf & "Raggio;1200.0;Applica" & vbLf & "2.3 - Curva a raggio variabile", griglie)
        ' Maximum limits go in the Max column (the fourth), for arcs and spirals, whole or parts of a compound shape.
        Assert.Contains("|Eccesso sopraeleveazione massimo;51mm;;70mm|", griglie)
        ' A value above the limit, 72 against 70, is still written with the limit in the fourth
        ' column and an empty third one.
        Assert.Contains("|Eccesso sopraeleveazione massimo;72mm;;70mm|", griglie)
        ' The jerk row is the last one of dgVerifiche, since the vbLf that follows leads straight
        ' into the dgEdit row.
        Assert.Contains("|Contraccolpo;0.1326m/s2;;0.36m/s2" & vbLf & "Lunghezza;200.0;Applica", griglie)
        Assert.Contains("|Contraccolpo;0.3754m/s2;;0.36m/s2" & vbLf & "Lunghezza;50.0;Applica", griglie)
        Assert.Contains("|Contraccolpo;0.2979m/s2;;0.36m/s2" & vbLf & "Lunghezza;100.0;Applica", griglie)
        ' The tangent of a spiral-line-spiral.
        Assert.Contains("5.2 - Rettifilo" & vbLf & "Iniziale;1+900.00|Finale;2+100.00|", griglie)
    End Sub

    <Fact>
    Public Sub Applica_cambia_raggio_e_lunghezza_nel_disegno()
        ' Apri returns the path of the temporary copy, which Salva later saves and loads as XML.
        Dim disegno = Apri("ferrovia.xml")
        Digita("VerificaFerroviaria")
        Esegui(Sub()
                   ' Node 6.2's edit value is a radius and node 2's is a length. Each Applica
                   ' applies to the node clicked just before it.
                   Clic("6.2")
                   Applica("2400")
                   Clic("2")
                   Applica("250")
               End Sub)
        ' An empty Messaggi shows that no message box opened while the two values were applied.
        Assert.Empty(Messaggi)
        Dim tracciato = Salva(disegno).Root.Element("Alignment")
        Assert.Equal("2400", tracciato.Element("SpiralCurveSpiral").Element("Arc").@radius)
        ' The first spiral now spans 0+600.00 to 0+850.00, as the report below prints, so a length
        ' of 250 moves its end to 850.
        Assert.Equal("850", tracciato.Elements("Spiral").First().@end)
        Assert.Equal("3580", tracciato.Elements("Line").Last().@end)
        ' The refresh rewrites the report file in the temp folder, which is read back below.
        Esegui(Sub() Bottone("ButtonRefreshReport"))
        Dim testo = File.ReadAllText(Path.Combine(Path.GetTempPath(), "Verifica_Ferroviaria.txt"))
        Assert.Contains("ID=2 Curva a raggio variabile, da progressiva 0+600.00 a 0+850.00 [Lunghezza=250m,", testo)
        Assert.Contains("ID=6.2 Curva circolare, da progressiva 2+380.00 a 2+900.00 [Lunghezza=520m, Raggio=2400m,", testo)
        ' Clicking the node again after the refresh shows the applied radius, formatted with one
        ' decimal.
        Esegui(Sub() Clic("6.2"))
        SulThreadUI(Sub() Assert.Equal("Raggio;2400.0;Applica", Griglia("dgEdit")))
    End Sub

    <Fact>
    Public Sub Applica_cambia_il_raggio_altimetrico()
        Dim disegno = Apri("ferrovia.xml")
        ' The profile name is queued in the host's typed input before btProfAlt is pressed on the
        ' first modal form. btVerifica then starts the check.
        Digita("VerificaAltimetricaFerr", Sub(f)
                                              Civil3D.Host.Typed.Add("Profilo Ferrovia")
                                              Premi(f, "btProfAlt")
                                              Premi(f, "btVerifica")
                                          End Sub)
        Esegui(Sub()
                   Clic("2")
                   Applica("16000")
                   Clic("6")
                   Applica("19000")
               End Sub)
        Dim profilo = Salva(disegno).Root.Element("Alignment").Element("Profile")
        Assert.Equal("16000", profilo.Element("Circular").@radius)
        ' A radius of 19000 is stored on the asymmetric parabola as k = 190, that is 19000 / 100.
        Assert.Equal("190", profilo.Element("ParabolaAsymmetric").@k)
        Esegui(Sub() Bottone("ButtonRefreshReport"))
        Dim testo = File.ReadAllText(Path.Combine(Path.GetTempPath(), "Verifica_Altimetrica.txt"))
        Assert.Contains("[Lunghezza=179.9965m, Raggio=16000m]", MirafenTest.Blocco(testo, "2"))
        Assert.Contains("Accelerazione verticale = 0.1562m/s2", MirafenTest.Blocco(testo, "2"))
        Assert.Contains("[Lunghezza=126m, Raggio=19000m]", MirafenTest.Blocco(testo, "6"))
    End Sub

    ''' <summary>
    ''' dup and dup2 are the POSIX calls from libc. dup copies a descriptor, and dup2 makes its
    ''' second argument refer to the first.
    ''' </summary>
    Private Declare Function dup Lib "libc" (fd As Integer) As Integer
    Private Declare Function dup2 Lib "libc" (fd As Integer, fd2 As Integer) As Integer

    <Fact>
    Public Sub Apre_report_in_Notepad()
        Apri("ferrovia.xml")
        Digita("VerificaFerroviaria")
        Dim report = Path.Combine(Path.GetTempPath(), "Verifica_Ferroviaria.txt")
        Dim uscita = Path.Combine(Path.GetTempPath(), "verifiche-test", "notepad.txt")
        Dim percorso = Environment.GetEnvironmentVariable("PATH")
        ' What Notepad (stubs/Notepad.Exe, on the PATH) prints goes to a file: standard output is pointed at it while it starts.
        Environment.SetEnvironmentVariable("PATH", Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "stubs")) & ":" & percorso)
        Try
            ' The stream is opened with FileShare.ReadWrite, so the poll below can read the file
            ' while another open handle still writes to it.
            Using f As New FileStream(uscita, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
                Esegui(Sub()
                           ' Console.SetOut in Esegui only swaps the managed writer. To make a
                           ' started process write into the file, descriptor 1 is saved here and
                           ' pointed at the file for the click, then restored in the Finally block
                           ' even if the click throws.
                           Dim stdout = dup(1)
                           dup2(f.SafeFileHandle.DangerousGetHandle().ToInt32(), 1)
                           Try
                               Bottone("ButtonOpenReport")
                           Finally
                               dup2(stdout, 1)
                           End Try
                       End Sub)
            End Using
        Finally
            ' PATH is restored whether or not the click succeeded, so later tests see the original
            ' search path.
            Environment.SetEnvironmentVariable("PATH", percorso)
        End Try
        Dim atteso = File.ReadAllText(report)
        Dim attesa = Diagnostics.Stopwatch.StartNew()
        ' The started process writes on its own schedule. The loop polls every 50 ms for up to 5
        ' seconds, and the assertion after it reports any remaining difference.
        While File.ReadAllText(uscita) <> atteso AndAlso attesa.ElapsedMilliseconds < 5000
            Threading.Thread.Sleep(50)
        End While
        Assert.Equal(atteso, File.ReadAllText(uscita))
    End Sub

    <Fact>
    Public Sub Inserisce_la_tabella_del_report()
        Apri("ferrovia.xml")
        Digita("VerificaFerroviaria")
        ' The name box shows the alignment of the drawing just checked, and the second check
        ' replaces it.
        SulThreadUI(Sub() Assert.Equal("Ferrovia", Controllo(Of TextBox)("TextBoxNomeTracciato").Text))
        Dim disegno = Apri("composte.xml")
        Digita("VerificaFerroviaria")
        SulThreadUI(Sub() Assert.Equal("Composta", Controllo(Of TextBox)("TextBoxNomeTracciato").Text))
        ' With the command loop running, as in the start, the line typed at the button's prompt is the prompt's.
        Dim comandi = Ascolta()
        ' Terminale types "100,200" once, when the trimmed prompt text is written to the console,
        ' and then removes the entry.
        Battute("Punto di inserimento tabella:") = "100,200"
        ' Should the loop take the line, the prompt would wait forever: the end of the input then cancels it.
        Using attesa As New Threading.Timer(Sub(s) Civil3D.Host.Typed.CompleteAdding(), Nothing, 10000, Threading.Timeout.Infinite)
            Esegui(Sub() Bottone("ButtonInsertTable"))
        End Using
        ' QUIT ends the command loop started by Ascolta, and Join waits for that thread to finish.
        Civil3D.Host.Typed.Add("QUIT")
        comandi.Join()
        Assert.DoesNotContain("Comando sconosciuto", RigaComando)
        Dim tabella = Salva(disegno).Root.Element("Table")
        ' The typed point gets a z of 0.
        Assert.Equal("100,200,0", tabella.@position)
        ' Cells are keyed "row,column", so each lookup below throws if a cell was not written.
        Dim celle = tabella.Elements("Cell").ToDictionary(Function(c) c.@row & "," & c.@column, Function(c) c.Value)
        ' Title with the alignment checked last, headings, then one row per report line.
        Assert.Equal("Verifica Planimetrica - Composta", celle("0,0"))
        Assert.Equal("Elemento|Rango|Verifica|Valore", String.Join("|", {celle("1,0"), celle("1,1"), celle("1,2"), celle("1,3")}))
        Assert.Equal("1 Rettifilo|Dati| da progressiva 0+000.00 a 0+300.00 [Lunghezza=300m]", String.Join("|", {celle("2,0"), celle("2,2"), celle("2,3")}))
        ' The rows attribute is the row count, so the last report line is row rows − 1.
        Dim righe = CInt(tabella.@rows)
        Assert.Equal("7 Rettifilo|Verifica Normativa|Lunghezza MIN del rettifilo OK (maggiore di 90m a 180Km/h)",
                     String.Join("|", {celle((righe - 1) & ",0"), celle((righe - 1) & ",2"), celle((righe - 1) & ",3")}))
    End Sub

    <Fact>
    Public Sub Ranghi_doppio_clic_inquadra_il_segmento()
        Apri("composte.xml")
        Digita("VerificaRanghi", Sub(f) Premi(f, "btVerifica"))
        ' A double click zooms the view, and the host writes the new centre and size to the
        ' command line captured in RigaComando.
        Esegui(Sub() Clic("6", doppio:=True))
        Assert.Equal("Vista: centro 12350,5144  larghezza 300  altezza 100", RigaComando.Trim())
        ' A right click shows the element for the chosen rank.
        Esegui(Sub() Clic("2.2"))
        SulThreadUI(Sub()
                        Assert.Equal("2.2 - Curva circolare", Controllo(Of Label)("lblTipoEnt").Text)
                        Assert.Equal("Raggio;2000.0;Applica", Griglia("dgEdit"))
                    End Sub)
    End Sub

    <Fact>
    Public Sub Ranghi_il_raggio_minimo_mostra_il_limite_verificato()
        Apri("ferrovia.xml")
        Digita("VerificaRanghi", Sub(f) Premi(f, "btVerifica"))
        Esegui(Sub() Clic("3"))
        ' Rank A at 160 km/h: 11.8 x (160² - 100²) / (70 + 92) = 1136.2963 m, as the report prints.
        Assert.Contains("Raggio della curva OK (maggiore di 1136.2963m)", MirafenTest.Blocco(File.ReadAllText(Path.Combine(Path.GetTempPath(), "Verifica_Ranghi.txt")), "3"))
        ' The grid row shows the same computed limit as the report next to the 2000 m radius.
        SulThreadUI(Sub() Assert.StartsWith("Raggio minimo;2000m;1136.2963m|", Griglia("dgVerifiche")))
    End Sub

    <Fact>
    Public Sub Applica_ignora_un_valore_non_numerico()
        Dim disegno = Apri("ferrovia.xml")
        Digita("VerificaFerroviaria")
        Esegui(Sub()
                   Clic("6.2")
                   Applica("abc")
               End Sub)
        Assert.Empty(Messaggi)
        ' The non-numeric "abc" is not applied, so the arc keeps the drawing's radius of 2500 and
        ' no message box opens.
        Assert.Equal("2500", Salva(disegno).Root.Element("Alignment").Element("SpiralCurveSpiral").Element("Arc").@radius)
    End Sub

End Class
