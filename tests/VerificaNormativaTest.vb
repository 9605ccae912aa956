''' <summary>
''' The road part's commands (VerificaNormativa, …Rampe, …Ciclo), typed as a user does on a drawing opened in the
''' host, answering the type dialog; then the results palette, clicked as a user does.
''' </summary>
<Collection("host")>
Public Class VerificaNormativaTest

    Private Shared ReadOnly report As String = Path.Combine(Path.GetTempPath(), "Verifica_Normativa.txt")

    ''' <summary>Runs the command on the open drawing, picks the type and speed in the dialog, confirms; returns the report.</summary>
    Private Shared Function Verifica(comando As String, tipo As String, velocita As String) As String
        File.Delete(report)
        Digita(comando, Sub(f)
                            Compila(f, "ComboTipoStrada", tipo)
                            Compila(f, "TB_speed", velocita)
                            Premi(f, "ButtonOK")
                        End Sub)
        Return File.ReadAllText(report)
    End Function

    ''' <summary>The results palette: the control the PaletteSet window hosts. On the UI thread only.</summary>
    Private Shared Function Paletta() As UserControl
        Return Application.OpenForms.Cast(Of Form)().Single(Function(f) f.Text = "CK Italia - Verifica Planimetrica").Controls.OfType(Of UserControl)().Single()
    End Function

    Private Shared Function Di(Of T As Control)(nome As String) As T
        Return CType(Paletta().Controls.Find(nome, True).Single(), T)
    End Function

    ''' <summary>A left click (or a double click) on the tree node with the element's key, e.g. "3" or "6.2".</summary>
    Private Shared Sub Clicca(chiave As String, Optional doppio As Boolean = False)
        Dim albero = Di(Of TreeView)("TreeViewRisultati")
        Dim clic As New TreeNodeMouseClickEventArgs(albero.Nodes(chiave), MouseButtons.Left, If(doppio, 2, 1), 0, 0)
        Invoca(albero, If(doppio, "OnNodeMouseDoubleClick", "OnNodeMouseClick"), clic)
    End Sub

    ''' <summary>A click on the content of a cell of a grid of the palette.</summary>
    Private Shared Sub CliccaCella(griglia As String, riga As Integer, colonna As Integer)
        Invoca(Di(Of DataGridView)(griglia), "OnCellContentClick", New DataGridViewCellEventArgs(colonna, riga))
    End Sub

    ''' <summary>The rows of a grid of the palette, cells joined by "|".</summary>
    Private Shared Function Righe(griglia As String) As List(Of String)
        Return Di(Of DataGridView)(griglia).Rows.Cast(Of DataGridViewRow)().
            Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell)().Select(Function(c) c.Value))).ToList()
    End Function

    <Fact>
    Public Sub VerificaNormativa_controlla_la_strada_e_scrive_report_XData_e_paletta()
        File.Delete(report)
        Dim disegno = Apri("strada.xml")
        Digita("VerificaNormativa", Sub(f)
                                        ' Prefilled from the XData C3DCKIT, with the speeds and radii of the type from the criteria file.
                                        Assert.Equal("Cat. C (Extraurbana Secondaria)", f.Controls.Find("ComboTipoStrada", True).Single().Text)
                                        Assert.Equal("100", f.Controls.Find("TB_speed", True).Single().Text)
                                        Assert.Equal("Vp 60 - 100 km/h, R min 118 - 437 m", f.Controls.Find("lblVelRaggi", True).Single().Text)
                                        Compila(f, "TB_speed", "90")
                                        Premi(f, "ButtonOK")
                                    End Sub)
        Assert.Empty(Messaggi)
        Dim testo = File.ReadAllText(report)
        Assert.Contains("Selezionato il tipo di strada 'Cat. C (Extraurbana Secondaria)'", testo)
        Assert.Contains("Analisi del tracciato secondo il IT_DM-STRADE_05.11.2001", testo)
        Assert.Contains("ID=3 Curva circolare, da progressiva 0+300.00 a 0+460.00 [Lunghezza=160m, Raggio=450]", testo)
        Assert.Contains("ID=6.2 Curva circolare", testo)
        Assert.Contains("ID=7 Rettifilo, da progressiva 0+860.00 a 2+860.00 [Lunghezza=2000m]", testo)

        SulThreadUI(Sub()
                        Dim nodi = Di(Of TreeView)("TreeViewRisultati").Nodes.Cast(Of TreeNode)().ToList()
                        Assert.Equal({"Dati Tracciato", "1 - Rettifilo", "2 - Curva a raggio variabile", "3 - Curva circolare",
                                      "4 - Curva a raggio variabile", "5 - Rettifilo", "6.1 - Curva a raggio variabile",
                                      "6.2 - Curva circolare", "6.3 - Curva a raggio variabile", "7 - Rettifilo"}, nodi.Select(Function(n) n.Text))
                        Assert.Equal({"DOC", "OK", "OK", "OK", "STOP", "STOP", "STOP", "OK", "STOP", "STOP"}, nodi.Select(Function(n) n.ImageKey))
                        Assert.True(nodi.All(Function(n) n.TreeView.ImageList.Images.ContainsKey(n.ImageKey)))
                        Assert.Equal("Strada", Di(Of TextBox)("TextBoxNomeTracciato").Text)
                        Assert.Equal({"Iniziale|0+000.00", "Finale|2+860.00", "Lunghezza|2860m"}, Righe("dgProgressive"))
                    End Sub)

        Dim xdata = Salva(disegno).Root.Element("Alignment").Elements("XData").Single(Function(x) x.@app = "C3DCKIT")
        Assert.Equal({"T=Cat. C (Extraurbana Secondaria)", "V=90"}, xdata.Elements("Value").Select(Function(v) v.Value))
    End Sub

    <Fact>
    Public Sub Criteri_sbagliati_o_dialogo_annullato_finiscono_con_il_loro_messaggio()
        Apri("strada.xml")
        Digita("VerificaNormativaCiclo")
        Assert.StartsWith("ERRORE: per la verifica della normativa si deve assegnare al tracciato un file di parametri IT_DM-CICLABILI_30.11.1999", Assert.Single(Messaggi))

        Digita("VerificaNormativa", Sub(f) Premi(f, "ButtonAnnulla"))
        Assert.Equal("Procedura di analisi annullata", Assert.Single(Messaggi))
    End Sub

    <Fact>
    Public Sub VerificaNormativaRampe_raggio_minimo_secondo_la_velocita()
        Apri("rampa.xml")
        Dim testo = Verifica("VerificaNormativaRampe", "Rampa diretta", "60")
        Assert.Contains("Analisi del tracciato secondo il IT_DM-INTERSEZIONI_2006", testo)
        ' 50 km/h on the first arc, 60 km/h on the second.
        Assert.Contains("       > Raggio MIN della curva OK (R=100m maggiore di R_min=75m per tipo strada='Rampa diretta')", testo)
        Assert.Contains("**NO** > Raggio della curva inferiore al minimo (R=100m minore di R_min=120m per tipo strada='Rampa diretta')", testo)
    End Sub

    <Fact>
    Public Sub VerificaNormativaCiclo_raggio_del_ciglio_interno_e_suo_aiuto()
        ' Width 2.5 m: inner-edge radii 7 - 1.25 = 5.75 (OK), 5 - 1.25 = 3.75 (warning), 4 - 1.25 = 2.75 (KO).
        Apri("ciclabile.xml")
        Dim testo = Verifica("VerificaNormativaCiclo", "Pista ciclabile in sede propria", "20")
        Assert.Contains("Analisi del tracciato secondo il IT_DM-CICLABILI_30.11.1999", testo)
        Assert.Contains("       > Raggio MIN della curva OK (R=7m", testo)
        Assert.Contains("*WARN* > Raggio MIN della curva OK (R=5m", testo)
        Assert.Contains("**NO** > Raggio della curva inferiore al minimo (R=4m", testo)
        SulThreadUI(Sub()
                        Assert.Equal({"OK", "BLUE_WARNING", "STOP"}, {"2", "4", "6"}.Select(Function(k) Di(Of TreeView)("TreeViewRisultati").Nodes(k).ImageKey))
                        Clicca("4")
                        Assert.Equal("Raggio minimo ciglio interno|5m|3m|", Righe("dgVerifiche").Single())
                        CliccaCella("dgVerifiche", 0, 0)
                        Assert.Contains("DM 557/1999 (percorsi ciclabili)", Di(Of RichTextBox)("RichTextBoxGuida").Text)
                    End Sub)
    End Sub

    <Fact>
    Public Sub Diagramma_delle_velocita_scelto_nel_dialogo_da_le_velocita()
        File.Delete(report)
        Apri("strada.xml")
        Civil3D.Host.Typed.Add("Diagramma Velocita")
        Digita("VerificaNormativa", Sub(f)
                                        Premi(f, "btSelVel")
                                        Premi(f, "ButtonOK")
                                    End Sub)
        Dim testo = File.ReadAllText(report)
        ' The design speeds say 90 km/h; the speed diagram 100 km/h up to station 600.
        Assert.Contains("ID=1 Rettifilo, da progressiva 0+000.00 a 0+220.00 [Lunghezza=220m]" & Environment.NewLine & "       > Velocità = 100,", testo)
        Assert.Contains("Sviluppo della curva OK (maggiore di 69.444m - spazio percorso in 2.5s a 100Km/h)", testo)
    End Sub

    <Fact>
    Public Sub Raggio_minimo_e_R_primo_secondo_la_categoria()
        Const oltreRPrimo = "Curva circolare non preceduta/seguita da una curva a raggio variabile ma di raggio maggiore di R'"
        Apri("strada.xml")
        Dim testo = Verifica("VerificaNormativa", "Cat. A (Autostrada Extraurbana)", "100")
        Assert.Contains("       > Raggio MIN della curva OK (R=450m maggiore di R_min=339m per tipo strada='Cat. A (Autostrada Extraurbana)')", testo)
        Assert.Contains("**NO** > Raggio della curva inferiore al minimo (R=300m minore di R_min=339m per tipo strada='Cat. A (Autostrada Extraurbana)')", testo)
        Assert.DoesNotContain(oltreRPrimo, testo)
        ' R' of the urban local roads is 169 m: the 450 m arc (the only plain arc) is warned of it.
        testo = Verifica("VerificaNormativa", "Cat. F (Locale Urbana)", "50")
        Assert.Contains("       > Raggio MIN della curva OK (R=300m maggiore di R_min=19m per tipo strada='Cat. F (Locale Urbana)')", testo)
        Assert.Contains(oltreRPrimo, testo)
    End Sub

    <Fact>
    Public Sub Rettifili_lunghezza_minima_secondo_la_velocita_e_massima_22V()
        Apri("strada.xml")
        Dim testo = Verifica("VerificaNormativa", "Cat. C (Extraurbana Secondaria)", "90")
        ' 100 m at 90 km/h, between spirals turning opposite ways but longer than (A1+A2)/12.5.
        Assert.Contains("**NO** > Lunghezza MIN del rettifilo non raggiunta (115m MIN a 90Km/h)" & Environment.NewLine, testo)
        ' 2000 m at 85 km/h: the minimum is interpolated between 80 and 90 km/h.
        Assert.Contains("       > Lunghezza MIN del rettifilo OK (maggiore di 102.5m a 85Km/h)", testo)
        Assert.Contains("**NO** > Lunghezza MAX del rettifilo superata (1870m MAX a 85Km/h)", testo)
        Assert.Contains("       > Lunghezza MAX del rettifilo OK (minore di 22*V=1980m con V=90Km/h)", testo)
    End Sub

    <Fact>
    Public Sub Clotoidi_rollio_contraccolpo_e_criterio_ottico()
        Apri("strada.xml")
        Dim testo = Verifica("VerificaNormativa", "Cat. C (Extraurbana Secondaria)", "90")
        ' Into the 450 m arc (A = 189.737) all pass; out of it (A = 134.164) all fail, at 90 km/h.
        Assert.Contains("       > Limitazione rollio verificata: A = 189.737 >= 138.293", testo)
        Assert.Contains("       > Limitazione contraccolpo verificata: A = 189.737 >= 144.928", testo)
        Assert.Contains("       > Criterio ottico verificato: A = 189.737 compreso in tra 150 e 450", testo)
        Assert.Contains("**NO** > Limitazione rollio NON verificata: A = 134.164 < 138.293", testo)
        Assert.Contains("**NO** > Limitazione contraccolpo *NON* verificata: A = 134.164 < 144.928", testo)
        Assert.Contains("**NO** > Limitazione contraccolpo semplificata *NON* verificata: A = 134.164 < 0,021 x V^2 = 170.1", testo)
        Assert.Contains("**NO** > Criterio ottico *NON* verificato: A = 134.164, Rin = 450, Rout = Infinity", testo)
    End Sub

    <Fact>
    Public Sub Paletta_nodo_riempie_le_griglie_la_verifica_mostra_l_aiuto_il_doppio_clic_inquadra()
        Apri("strada.xml")
        Verifica("VerificaNormativa", "Cat. C (Extraurbana Secondaria)", "90")
        SulThreadUI(Sub()
                        Clicca("3")
                        Assert.Equal("3 - Curva circolare", Di(Of Label)("lblTipoEnt").Text)
                        Assert.Contains("Raggio|450m", Righe("dgProgressive"))
                        Assert.Equal({"Sviluppo minimo curva|160m|62.5m|", "Raggio minimo curva|450m|118m|"}, Righe("dgVerifiche"))
                        Assert.Equal("Raggio|450.0|Applica", Righe("dgEdit").Single())
                        CliccaCella("dgVerifiche", 1, 0)
                        Assert.Contains("DM 05.11.2001 (strade)", Di(Of RichTextBox)("RichTextBoxGuida").Text)
                        ' A click on the column header raises the event with row -1 (the stand-in's Mono grid does not
                        ' raise it for headers, so the handler is called as Windows does); the help stays as it is.
                        Invoca(Paletta(), "dgVerifiche_CellContentClick", Di(Of DataGridView)("dgVerifiche"), New DataGridViewCellEventArgs(0, -1))
                        Assert.Contains("DM 05.11.2001 (strade)", Di(Of RichTextBox)("RichTextBoxGuida").Text)
                    End Sub)
        Esegui(Sub() Clicca("6.2", doppio:=True))
        ' The arc of the spiral-curve-spiral, from (1484.564,2441.378) to (1576.054,2517.789).
        Assert.Contains("Vista: centro 1530.309,2479.584  larghezza 91.49  altezza 76.41", RigaComando)

        ' "Apre Report" runs Notepad on the report: stubs/Notepad.Exe stands in for it (it prints the report). Without a
        ' Notepad to start, Process.Start throws and the click fails.
        Environment.SetEnvironmentVariable("PATH", Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "stubs")) & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
        SulThreadUI(Sub() Di(Of Button)("ButtonOpenReport").PerformClick())
    End Sub

    <Fact>
    Public Sub Paletta_Applica_cambia_raggio_e_A_nel_disegno_e_Aggiorna_Report_li_riverifica()
        Dim disegno = Apri("strada.xml")
        Verifica("VerificaNormativa", "Cat. C (Extraurbana Secondaria)", "90")
        SulThreadUI(Sub()
                        Clicca("6.2")
                        ' Text that is not a number is not applied.
                        Di(Of DataGridView)("dgEdit").Rows(0).Cells(1).Value = "trecento"
                        CliccaCella("dgEdit", 0, 2)
                        Di(Of DataGridView)("dgEdit").Rows(0).Cells(1).Value = "350"
                        CliccaCella("dgEdit", 0, 2)
                        Clicca("4")
                        Di(Of DataGridView)("dgEdit").Rows(0).Cells(1).Value = "190"
                        CliccaCella("dgEdit", 0, 2)
                    End Sub)
        Dim tracciato = Salva(disegno).Root.Element("Alignment")
        Assert.Equal("350", tracciato.Element("SpiralCurveSpiral").Element("Arc").@radius)
        Assert.Equal("190", tracciato.Elements("Spiral").ElementAt(1).@a)

        File.Delete(report)
        ' The refresh shows the type dialog again, prefilled from what the check wrote.
        Esegui(Sub() Di(Of Button)("ButtonRefreshReport").PerformClick(), Sub(f) Premi(f, "ButtonOK"))
        Dim testo = File.ReadAllText(report)
        Assert.Contains("[Lunghezza=120m, Raggio=350]", testo)
        Assert.Contains("       > Criterio ottico verificato: A = 190 compreso in tra 150 e 450", testo)
        SulThreadUI(Sub() Assert.Equal("OK", Di(Of TreeView)("TreeViewRisultati").Nodes("4").ImageKey))
    End Sub

    <Fact>
    Public Sub Clotoidi_in_sequenza_A_confrontato_con_la_clotoide_seguente()
        Apri("clotoidi-in-sequenza.xml")
        Dim testo = Verifica("VerificaNormativa", "Cat. C (Extraurbana Secondaria)", "60")
        ' The spiral out of the 320 m arc, then the outgoing spiral of the spiral-tangent-spiral, each against the
        ' entering spiral of the spiral-curve-spiral that follows.
        Assert.Contains("       > Campo di utilizzo clotoidi verificato: A1/A2 = 160/200 = 0.8 compreso tra 2/3 e 3/2", testo)
        Assert.Contains("       > Campo di utilizzo clotoidi verificato: A1/A2 = 240/240 = 1 compreso tra 2/3 e 3/2", testo)
        ' A station 5 cm past the first kilometre.
        Assert.Contains("ID=7.3 Curva a raggio variabile, da progressiva 1+000.05 a 1+080.00", testo)
    End Sub

    <Fact>
    Public Sub Zona_da_evitare_comprende_l_angolo_dell_ultimo_vertice()
        Apri("strada.xml")
        SulThreadUI(Sub()
                        Dim tipo = AppDomain.CurrentDomain.GetAssemblies().Select(Function(a) a.GetType("VerificaNormativa.VerificaNormativa")).First(Function(t) t IsNot Nothing)
                        ' (90,10) lies in the corner between the last two vertices, (100,53.18) and (100,0), and the first, (11.97,0).
                        Assert.Equal(1, CInt(Invoca(Activator.CreateInstance(tipo), "InZonaEvitare", 90.0, 10.0)))
                    End Sub)
    End Sub

End Class
