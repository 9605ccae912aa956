''' <summary>
''' The railway part's speed, cant and rank commands (DefinizioneVelocita, VerificaSopraelevFerr,
''' VerificaRanghi) and its alignment choice, typed as a user does on a drawing opened in the host.
''' </summary>
<Collection("host")>
Public Class ComandiFerroviaTest
    Implements IDisposable

    ''' <summary>The cant files named in mirafen.dll.config, which DefinizioneVelocita rewrites: put back after each test.</summary>
    Private ReadOnly fileSopraelevazione As Dictionary(Of String, String)

    Public Sub New()
        Dim config = XDocument.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "mirafen", "src", "bin", "Debug", "net48", "mirafen.dll.config"))
        fileSopraelevazione = config.Descendants("add").Where(Function(a) a.@key.StartsWith("cantStdFile")).ToDictionary(Function(a) a.@value, Function(a) File.ReadAllText(a.@value))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f In fileSopraelevazione
            File.WriteAllText(f.Key, f.Value)
        Next
    End Sub

    ''' <summary>FormTratte of ferrovia.xml: Vmin 100, Vmax 180, Imax and Emax left to the defaults (new line: 110, 100).</summary>
    Private Shared Sub SalvaVelocita(f As Form)
        Compila(f, "cmbTipo", "Circolazione Eterotachica")
        Compila(f, "cmbNE", "Tracciato nuovo")
        Compila(f, "txtVmin", "100")
        Compila(f, "txtVmax", "180")
        Compila(f, "txtImax", "")
        Compila(f, "txtEmax", "")
        Premi(f, "btSalva")
    End Sub

    Private Shared Function XData(disegno As XDocument) As List(Of String)
        Return disegno.Descendants("Value").Select(Function(v) v.Value).ToList()
    End Function

    Private Shared Function Sopraelevazioni(disegno As XDocument) As String
        Return String.Join(" ", disegno.Descendants("CriticalStation").Select(Function(c) c.@station & "=" & Xml.XmlConvert.ToString(Math.Round(Xml.XmlConvert.ToDouble(c.@cant), 6))))
    End Function

    ''' <summary>The mirafen palette's control of that name; to be called on the UI thread.</summary>
    Private Shared Function Palette(Of T As Control)(nome As String) As T
        Dim finestra = Application.OpenForms.Cast(Of Form)().Single(Function(f) f.Text = "LanreNor - Verifica Ferroviaria")
        Return CType(finestra.Controls.Find(nome, True).Single(), T)
    End Function

    Private Shared Function Report() As String
        Return File.ReadAllText(Path.Combine(Path.GetTempPath(), "Verifica_Ranghi.txt")).Replace(vbCr, "")
    End Function

    <Fact>
    Public Sub DefinizioneVelocita_scrive_i_dati_del_tracciato_e_di_ogni_tratta_e_le_formule()
        Dim disegno = Apri("ferrovia.xml")
        Dim rifiutato As Boolean
        Digita("DefinizioneVelocita", Sub(f)
                                          ' A required field left empty: the form stays open.
                                          Compila(f, "txtVmax", "")
                                          Premi(f, "btSalva")
                                          rifiutato = f.Visible AndAlso f.DialogResult = DialogResult.None
                                          SalvaVelocita(f)
                                      End Sub)
        Assert.True(rifiutato)
        Assert.Equal({"Dati salvati correttamente"}, Messaggi)
        ' Rmin = 11.8 (V² - 100²) / (100 + 110), Dmax = (110·100² + 100·V²) / (V² - 100²) capped at 160,
        ' with V = Vmax = 180 for the alignment and V = 160, 180 for the two sections.
        Dim dati = XData(Salva(disegno))
        For Each atteso In {"T=Circolazione Eterotachica", "NE=Tracciato nuovo", "Vmin=100", "Vmax=180", "Imax=110", "Emax=100",
                            "Rmin=1258.67", "Dmax=160", "Dati1=160,876.57,160", "Dati2=180,1258.67,160"}
            Assert.Contains(atteso, dati)
        Next
        Dim formule = String.Join("", fileSopraelevazione.Keys.Select(AddressOf File.ReadAllText))
        Assert.Contains("(11.8*180*180/{r})-110", formule)
        Assert.Contains("IF(180&lt;=150,(7.5 * (180 * 180)/{r}),(160 * 1258.67 / {r}))", formule)
        Assert.Contains("(11.8*100*100/{r})+100", formule)
    End Sub

    <Fact>
    Public Sub VerificaSopraelevFerr_dopo_DefinizioneVelocita_corregge_la_curva_della_tratta_diversa()
        Dim disegno = Apri("ferrovia.xml")
        Digita("DefinizioneVelocita", AddressOf SalvaVelocita)
        Digita("VerificaSopraelevFerr")
        Assert.Equal({"Sopraelevazione verificata correttamente dopo correzione"}, Messaggi)
        ' Curve 800-1250 (R 2000) lies in section 1 (Dati1=160,876.57,160): 160 · 876.57 / 2000 / 1000;
        ' curve 2330-2850 lies in section 2, whose data equal the alignment's: unchanged.
        Assert.Equal("600=0 800=0.070126 1250=0.070126 1450=0 2150=0 2330=0.115 2850=0.115 3030=0", Sopraelevazioni(Salva(disegno)))
    End Sub

    <Fact>
    Public Sub VerificaSopraelevFerr_senza_differenze_non_cambia_nulla()
        Dim disegno = Apri("ferrovia-corta.xml")
        Digita("VerificaSopraelevFerr")
        Assert.Equal({"Sopraelevazione verificata correttamente"}, Messaggi)
        Assert.Equal("300=0 400=0.1 800=0.1 900=0 1000=0 1100=0.1 1400=0.1 1500=0", Sopraelevazioni(Salva(disegno)))
    End Sub

    <Fact>
    Public Sub VerificaRanghi_riscrive_le_tratte_e_verifica_ogni_tratta()
        File.Delete(Path.Combine(Path.GetTempPath(), "Verifica_Ranghi.txt"))
        Dim disegno = Apri("ferrovia.xml")
        Dim calcolate As String = Nothing
        Digita("VerificaRanghi", Sub(f)
                                     ' A new speed for section 1: the rank speeds follow from the coefficients 0.9, 0.95, 1, 1.18.
                                     Dim griglia = CType(f.Controls.Find("lstTratte", True).Single(), DataGridView)
                                     griglia.CurrentCell = griglia.Rows(0).Cells(1)
                                     griglia.BeginEdit(True)
                                     griglia.EditingControl.Text = "200"
                                     griglia.EndEdit()
                                     calcolate = String.Join(",", griglia.Rows(0).Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value)))
                                     Premi(f, "btVerifica")
                                 End Sub)
        Assert.Equal("0,200,180,190,200,236", calcolate)
        Dim salvato = Salva(disegno)
        Assert.Equal("0=200 1800=180", String.Join(" ", salvato.Descendants("DesignSpeed").Select(Function(s) s.@station & "=" & s.@value)))
        Assert.Contains("Tratta1=180,190,200,236", XData(salvato))
        Dim testo = Report()
        Assert.Contains("Tratta 1, da progressiva 0+000.00 a 1+800.00", testo)
        Assert.Contains("Tratta 2, da progressiva 1+800.00 a 3+530.00", testo)
        Assert.Contains("Rango A" & vbLf & "Verifica Normativa" & vbLf & "       > Lunghezza MIN del rettifilo OK (maggiore di 90m a 180Km/h)", testo)
        ' The palette's section combo re-runs the check on the chosen section alone.
        Dim tratte As String = Nothing
        Esegui(Sub()
                   Dim combo = Palette(Of ComboBox)("ComboTratte")
                   tratte = String.Join(",", combo.Items.Cast(Of String))
                   combo.SelectedItem = "Tratta 2"
               End Sub)
        Assert.Equal("Tutte,Tratta 1,Tratta 2", tratte)
        Assert.DoesNotContain("Tratta 1,", Report())
        Assert.Contains("Tratta 2, da progressiva 1+800.00 a 3+530.00", Report())
        ' The spiral into the 2500 m curve raises the cant by 115 mm over 180 m, at 180 km/h for rank A.
        Dim spirale = MirafenTest.Blocco(Report(), "6.1")
        Assert.StartsWith("ID=6.1 Curva a raggio variabile, da progressiva 2+150.00 a 2+330.00 [Lunghezza=180m, Raggio=2500m, Variazione sopraelevazione=115mm]", spirale)
        Assert.Contains("Velocità sollevamento = 32mm/s", spirale)
    End Sub

    <Fact>
    Public Sub VerificaRanghi_combo_dei_ranghi_e_dettaglio_del_rettifilo_di_un_elemento_composto()
        Apri("ferrovia-corta.xml")
        Digita("VerificaRanghi", Sub(f) Premi(f, "btVerifica"))
        Dim dettaglio As String = Nothing
        Esegui(Sub()
                   Palette(Of ComboBox)("ComboRanghi").SelectedItem = "P"
                   ' Right click on the line of the spiral-line-spiral (entity 4, part 2).
                   Dim albero = Palette(Of TreeView)("TreeViewRisultati")
                   Dim nodo = albero.Nodes.Cast(Of TreeNode).Single(Function(n) CStr(n.Tag) = "4.2")
                   Invoca(albero, "OnNodeMouseClick", New TreeNodeMouseClickEventArgs(nodo, MouseButtons.Right, 1, 0, 0))
                   dettaglio = Palette(Of Label)("lblTipoEnt").Text & ": " & String.Join(" ", Palette(Of DataGridView)("dgProgressive").Rows.Cast(Of DataGridViewRow).
                       Take(3).Select(Function(r) r.Cells(0).Value & "=" & r.Cells(1).Value))
                   ' The spiral into the first curve (entity 2): its radius is stored with its data.
                   Invoca(albero, "OnNodeMouseClick", New TreeNodeMouseClickEventArgs(albero.Nodes.Cast(Of TreeNode).Single(Function(n) CStr(n.Tag) = "2"), MouseButtons.Right, 1, 0, 0))
                   dettaglio &= " | " & String.Join(" ", Palette(Of DataGridView)("dgProgressive").Rows.Cast(Of DataGridViewRow).
                       Where(Function(r) CStr(r.Cells(0).Value) = "Raggio").Select(Function(r) r.Cells(0).Value & "=" & r.Cells(1).Value))
               End Sub)
        ' 100 mm of cant over the 100 m spiral at 188.8 km/h: 100·188.8 / (3.6·100) ≈ 52 mm/s.
        Dim spirale = MirafenTest.Blocco(Report(), "2")
        Assert.StartsWith("ID=2 Curva a raggio variabile, da progressiva 0+300.00 a 0+400.00 [Lunghezza=100m, Raggio=1000m, Variazione sopraelevazione=100mm]", spirale)
        Assert.Contains("Velocità sollevamento = 52mm/s", spirale)
        Assert.Contains("ID=4.2 Rettifilo", Report())
        Assert.Contains("Rango P" & vbLf, Report())
        Assert.DoesNotContain("Rango A", Report())
        Assert.Equal("4.2 - Rettifilo: Iniziale=0+900.00 Finale=1+000.00 P=188.8Km/h | Raggio=1000m", dettaglio)
    End Sub

    <Fact>
    Public Sub VerificaRanghi_il_messaggio_sulla_finestra_attiva_non_le_resta_legato()
        Apri("ferrovia.xml")
        Digita("VerificaRanghi", Sub(f)
                                     ' The user works in the dialog, the active form when the message shows (after this answer).
                                     f.Activate()
                                     f.BeginInvoke(New MethodInvoker(Sub()
                                                                         Dim griglia = CType(f.Controls.Find("lstTratte", True).Single(), DataGridView)
                                                                         griglia.CurrentCell = griglia.Rows(0).Cells(5)
                                                                         griglia.BeginEdit(True)
                                                                         griglia.EditingControl.Text = "400"
                                                                         griglia.EndEdit()
                                                                         Premi(f, "btVerifica")
                                                                     End Sub))
                                 End Sub)
        Assert.Equal({"Velocità impostata maggiore di quella massima 250 per il rango P"}, Messaggi)
        ' Under Mono the message box took the dialog as its owner; a link left after closing lets the finalizer of the
        ' one lay out the other, which may be finalized already, and end the host.
        Assert.Equal(2, Finestre.Count)
        Assert.All(Finestre, Sub(f) Assert.Null(f.Owner))
    End Sub

    <Fact>
    Public Sub VerificaRanghi_conferma_solo_con_i_dati_completi_e_salta_la_circolazione_omotachica()
        Apri("ferrovia-corta.xml")
        Dim rifiuti As New List(Of Boolean)
        Digita("VerificaRanghi", Sub(f)
                                     Dim griglia = CType(f.Controls.Find("lstTratte", True).Single(), DataGridView)
                                     ' Shorter than 2000 m: one section only.
                                     griglia.Rows.Add(1000, 150, 135, 142.5, 150, 177)
                                     Premi(f, "btVerifica")
                                     rifiuti.Add(f.DialogResult = DialogResult.None)
                                     griglia.Rows.RemoveAt(1)
                                     ' No circulation type chosen.
                                     CType(f.Controls.Find("cmbTipo", True).Single(), ComboBox).SelectedIndex = -1
                                     Premi(f, "btVerifica")
                                     rifiuti.Add(f.DialogResult = DialogResult.None)
                                     Compila(f, "cmbTipo", "Circolazione Omotachica")
                                     Premi(f, "btVerifica")
                                 End Sub)
        Assert.Equal({True, True}, rifiuti)
        Assert.Empty(Messaggi)
        ' The type saved from the form now skips the form.
        Dim aperti As Integer = 0
        Digita("VerificaRanghi", Sub(f)
                                     aperti += 1
                                     f.Close()
                                 End Sub)
        Assert.Equal(0, aperti)
        Assert.Equal({"Circolazione omotachica: non è necessario verificare le velocità di rango"}, Messaggi)
    End Sub

    <Fact>
    Public Sub Con_piu_tracciati_si_sceglie_quello_da_usare()
        Apri("example.xml")
        Dim scelto As String = Nothing
        Digita("DefinizioneVelocita", Sub(f)
                                          Compila(f, "ComboTracciato", "Ferrovia")
                                          Premi(f, "ButtonOK")
                                      End Sub,
                                      Sub(f)
                                          scelto = f.Controls.Find("TextBoxNomeTracciato", True).Single().Text & " " &
                                                   f.Controls.Find("txtVmax", True).Single().Text
                                          f.Close()
                                      End Sub)
        Assert.Equal("Ferrovia 180", scelto)
    End Sub

    <Fact>
    Public Sub Annullare_la_scelta_del_tracciato_termina_il_comando()
        Apri("example.xml")
        Dim aperti As Integer = 0
        Digita("VerificaRanghi", Sub(f) Premi(f, "ButtonAnnulla"), Sub(f)
                                                                     aperti += 1
                                                                     f.Close()
                                                                 End Sub)
        Assert.Equal(0, aperti)
        Assert.Equal({"Selezione del tracciato annullata"}, Messaggi)
    End Sub

    <Fact>
    Public Sub VerificaSopraelevFerr_lascia_la_curva_senza_arco()
        Dim disegno = Apri("sopraelevazione-senza-arco.xml")
        Digita("VerificaSopraelevFerr")
        ' The cant curve 400-790 matches no arc (400-800): no radius, so its cant stays as it is.
        Assert.Equal({"Sopraelevazione verificata correttamente"}, Messaggi)
        Assert.Equal("300=0 400=0.1 790=0.1 900=0", Sopraelevazioni(Salva(disegno)))
    End Sub

    <Fact>
    Public Sub DefinizioneVelocita_e_VerificaSopraelevFerr_in_italiano_usano_il_punto_decimale()
        Dim disegno = Apri("ferrovia.xml")
        ' Commands run in the culture of the calling thread: here an Italian system, with its decimal comma.
        Dim cultura = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("it-IT")
        Try
            Digita("DefinizioneVelocita", AddressOf SalvaVelocita)
            Digita("VerificaSopraelevFerr")
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = cultura
        End Try
        Dim formule = String.Join("", fileSopraelevazione.Keys.Select(AddressOf File.ReadAllText))
        Assert.Contains("(160 * 1258.67 / {r})", formule)
        ' Section 1 (Dati1=160,876.57,160): 160 · 876.57 / 2000 / 1000, as in any other culture.
        Dim salvato = Salva(disegno)
        Assert.Contains("Dati1=160,876.57,160", XData(salvato))
        Assert.StartsWith("600=0 800=0.070126 1250=0.070126", Sopraelevazioni(salvato))
    End Sub

    <Fact>
    Public Sub VerificaRanghi_una_velocita_non_numerica_non_resta_nella_griglia()
        Apri("ferrovia-corta.xml")
        Dim celle As String = Nothing
        Digita("VerificaRanghi", Sub(f)
                                     ' Answered once this answer returns, as the message boxes then show.
                                     f.BeginInvoke(New MethodInvoker(Sub()
                                                                         ' Text typed in the empty cells of a new section.
                                                                         Dim griglia = CType(f.Controls.Find("lstTratte", True).Single(), DataGridView)
                                                                         Dim riga = griglia.Rows.Add()
                                                                         For Each colonna In {1, 2}
                                                                             griglia.CurrentCell = griglia.Rows(riga).Cells(colonna)
                                                                             griglia.BeginEdit(True)
                                                                             griglia.EditingControl.Text = "abc"
                                                                             griglia.EndEdit()
                                                                         Next
                                                                         celle = String.Join(",", griglia.Rows(riga).Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value)))
                                                                         f.Close()
                                                                     End Sub))
                                 End Sub)
        ' Both cells are cleared.
        Assert.Equal({"Velocità non numerica", "Velocità non numerica per il rango A"}, Messaggi)
        Assert.Equal(",,,,,", celle)
    End Sub

End Class
