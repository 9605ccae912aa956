''' <summary>The railway part's commands, typed as a user does on a drawing opened in the host.</summary>
<Collection("host")>
Public Class MirafenTest

    Private Shared ReadOnly planimetrico As String = Path.Combine(Path.GetTempPath(), "Verifica_Ferroviaria.txt")
    Private Shared ReadOnly altimetrico As String = Path.Combine(Path.GetTempPath(), "Verifica_Altimetrica.txt")

    ''' <summary>The block of a report that an "ID=..." line opens, up to the next one.</summary>
    Friend Shared Function Blocco(report As String, id As String) As String
        Dim inizio = report.IndexOf(vbLf & "ID=" & id & " ")
        Assert.True(inizio >= 0, "manca ID=" & id)
        Dim fine = report.IndexOf(vbLf & "ID=", inizio + 1)
        Return report.Substring(inizio + 1, If(fine < 0, report.Length, fine) - inizio - 1)
    End Function

    <Fact>
    Public Sub VerificaFerroviaria_scrive_il_report()
        File.Delete(planimetrico)
        Apri("ferrovia.xml")
        Digita("VerificaFerroviaria")
        Dim testo = File.ReadAllText(planimetrico)
        Assert.Contains("Nome del tracciato: Ferrovia", testo)
        Assert.Contains("Raggio della curva OK (maggiore di 1631.6049m)", Blocco(testo, "3"))
        Assert.Contains("Contraccolpo Ψ OK (minore di 0.36m/s2)", Blocco(testo, "6.1"))
        ' The cant rises 110 mm over 200 m (115 over 180 m) at 180 km/h: 110·180 / (3.6·200) = 27.5 mm/s.
        Assert.Contains("Velocità sollevamento = 28mm/s", Blocco(testo, "2"))
        Assert.Contains("Velocità sollevamento = 32mm/s", Blocco(testo, "6.1"))
        Assert.StartsWith("ID=7 Rettifilo, da progressiva 3+030.00 a 3+530.00 [Lunghezza=500m]", Blocco(testo, "7"))
        Assert.Equal("Dati Tracciato []|1 - Rettifilo [OK]|2 - Curva a raggio variabile [OK]|3 - Curva circolare [OK]|" &
                     "4 - Curva a raggio variabile [OK]|5 - Rettifilo [OK]|6.1 - Curva a raggio variabile [OK]|" &
                     "6.2 - Curva circolare [OK]|6.3 - Curva a raggio variabile [OK]|7 - Rettifilo [OK]", PaletteTest.Albero())
    End Sub

    <Fact>
    Public Sub VerificaFerroviaria_analizza_le_forme_composte_e_segnala_le_altre()
        Apri("composte.xml")
        Digita("VerificaFerroviaria")
        Dim testo = File.ReadAllText(planimetrico)
        Assert.Contains("ID=6 Elemento di tipo non supportato: [Autodesk.Civil.DatabaseServices.AlignmentCLC (273)]", testo)
        ' SCSCS, SCSSCS and SLS give a node per part; the middle spiral of the SCSCS is checked too.
        Assert.Equal("Dati Tracciato []|1 - Rettifilo [OK]|2.1 - Curva a raggio variabile [OK]|2.2 - Curva circolare [OK]|" &
                     "2.3 - Curva a raggio variabile [STOP]|2.4 - Curva circolare [STOP]|2.5 - Curva a raggio variabile [STOP]|" &
                     "3 - Rettifilo [STOP]|4.1 - Curva a raggio variabile [OK]|4.2 - Curva circolare [OK]|" &
                     "4.3 - Curva a raggio variabile [OK]|4.4 - Curva a raggio variabile [OK]|4.5 - Curva circolare [OK]|" &
                     "4.6 - Curva a raggio variabile [OK]|5.1 - Curva a raggio variabile [OK]|5.2 - Rettifilo [OK]|" &
                     "5.3 - Curva a raggio variabile [OK]|6 - Elemento non supportato:Autodesk.Civil.DatabaseServices.AlignmentCLC (273) [STOP]|" &
                     "7 - Rettifilo [OK]", PaletteTest.Albero())
    End Sub

    <Fact>
    Public Sub VerificaFerroviaria_segnala_i_limiti_superati()
        Apri("composte.xml")
        Digita("VerificaFerroviaria")
        Dim testo = File.ReadAllText(planimetrico)
        ' A 50 m tangent at 180 km/h needs 180 / 2 = 90 m.
        Assert.Contains("Lunghezza MIN del rettifilo NON verificata (minore di 90m a 180Km/h)", Blocco(testo, "3"))
        ' Radius 1200 with 170 mm of cant: the radius, the cant, the cant deficiency and the excess over Emax 70 mm fail.
        Dim curva = Blocco(testo, "2.4")
        Assert.Contains("Raggio della curva NON verificato (minore di 1631.6049m)", curva)
        Assert.Contains("Sopraeleveazione massima NON verificata (maggiore di 160mm)", curva)
        Assert.Contains("Insufficienza di sopraelevazione NON verificata (maggiore di 92mm)", curva)
        Assert.Contains("Eccesso sopraeleveazione massimo NON verificata (maggiore di 70mm)", curva)
        ' The 50 m spiral between the two arcs raises the cant by 70 mm: 1.4 mm/m is within the limit
        ' of 2.25, not within the recommended 1, and its jerk is too high.
        Dim spirale = Blocco(testo, "2.3")
        Assert.Contains("Pendenza del raccordo di sopraelevazione - valore limite OK (minore di 2mm/m)", spirale)
        Assert.Contains("Pendenza del raccordo di sopraelevazione - valore raccomandato NON verificato (maggiore di 1mm/m)", spirale)
        Assert.Contains("Contraccolpo Ψ NON verificato (maggiore di 0.36m/s2)", spirale)
        ' 100 mm over 100 m at 180 km/h is exactly the 50 mm/s allowed.
        Assert.Contains("rapporto di variazione della sopraelevazione OK (lunghezza maggiore di 100m)", Blocco(testo, "2.1"))
    End Sub

    <Fact>
    Public Sub VerificaAltimetricaFerr_scrive_il_report()
        File.Delete(altimetrico)
        Dim disegno = Apri("ferrovia.xml")
        Digita("VerificaAltimetricaFerr", Sub(f)
                                              Assert.Equal("Traffico Misto", CType(f.Controls.Find("cmbTraffico", True).Single(), ComboBox).SelectedItem)
                                              Compila(f, "cmbTraffico", "Traffico Viaggiatori")
                                              Civil3D.Host.Typed.Add("Profilo Ferrovia")
                                              Premi(f, "btProfAlt")
                                              Premi(f, "btVerifica")
                                          End Sub)
        Assert.Contains("Selezionare diagramma Altimetria: Profilo Ferrovia", RigaComando)
        Dim testo = File.ReadAllText(altimetrico)
        Assert.Contains("> Traffico = Traffico Viaggiatori", testo)
        Assert.Contains("Pendenza MAX della livelletta OK (minore di 35‰)", Blocco(testo, "1"))
        Assert.Contains("Raggio del raccordo altimetrico circolare OK (maggiore di 12960m)", Blocco(testo, "2"))
        Assert.Contains("Raggio del raccordo altimetrico parabolico OK (maggiore di 11340m)", Blocco(testo, "4"))
        Assert.StartsWith("ID=6 Raccordo altimetrico parabolico, da progressiva 2+900.00 a 3+026.00 [Lunghezza=126m, Raggio=18000m]", Blocco(testo, "6"))
        ' Each vertical curve lies on a curved part of the plan.
        Assert.Contains("Compatibilità planoaltimetrica NON verificata", Blocco(testo, "2"))
        Assert.Equal("Dati Tracciato []|1 - Livelletta [OK]|2 - Raccordo altimetrico circolare [STOP]|3 - Livelletta [OK]|" &
                     "4 - Raccordo altimetrico parabolico [STOP]|5 - Livelletta [OK]|6 - Raccordo altimetrico parabolico [STOP]|" &
                     "7 - Livelletta [OK]", PaletteTest.Albero())
        Assert.Contains("Traffico=Traffico Viaggiatori", Salva(disegno).Descendants("Value").Select(Function(v) v.Value))
    End Sub

    <Fact>
    Public Sub VerificaAltimetricaFerr_segnala_i_limiti_superati()
        Apri("composte.xml")
        Digita("VerificaAltimetricaFerr", Sub(f)
                                              Civil3D.Host.Typed.Add("Profilo Composta")
                                              Premi(f, "btProfAlt")
                                              Premi(f, "btVerifica")
                                          End Sub)
        Dim testo = File.ReadAllText(altimetrico)
        ' A 4000 m sag at 180 km/h needs 0.35 x 180² = 11340 m.
        Dim parabola = Blocco(testo, "4")
        Assert.Contains("Raggio del raccordo altimetrico parabolico NON verificato (minore di 11340m)", parabola)
        Assert.Contains("Accelerazione verticale MAX del raccordo altimetrico parabolico NON verificata (maggiore di 0.2205m/s2)", parabola)
        ' Vertical curves on a straight: a whole tangent, and the tangent of a spiral-line-spiral.
        Assert.Contains("Compatibilità planoaltimetrica OK", parabola)
        Assert.Contains("Compatibilità planoaltimetrica OK", Blocco(testo, "2"))
        ' 20 per mille against 12 for mixed traffic.
        Assert.Contains("Pendenza MAX della livelletta NON verificata (maggiore di 12‰)", Blocco(testo, "5"))
    End Sub

    <Fact>
    Public Sub VerificaFerroviaria_scrive_le_progressive_negative()
        Apri("sopraelevazione-senza-arco.xml")
        Digita("VerificaFerroviaria")
        Assert.StartsWith("ID=1 Rettifilo, da progressiva -0+050.00 a 0+300.00", Blocco(File.ReadAllText(planimetrico), "1"))
    End Sub

    <Fact>
    Public Sub VerificaRanghi_eccesso_di_sopraelevazione_alla_velocita_minima()
        Apri("ferrovia-corta.xml")
        Digita("VerificaRanghi", Sub(f) Premi(f, "btVerifica"))
        Dim testo = File.ReadAllText(Path.Combine(Path.GetTempPath(), "Verifica_Ranghi.txt"))
        ' Rank A runs at 144 km/h, but the excess is that of the slowest trains: 100 mm - 11.8 x 100² / 1000 = -18 mm.
        Assert.Contains("> Eccesso di sopraelevazione = -18mm", Blocco(testo, "3"))
        Assert.Contains("> Accelerazione ipercompensata= -0.1176m/s2", Blocco(testo, "3"))
    End Sub

    <Fact>
    Public Sub VerificaRanghi_scrive_nel_report_l_errore_di_una_velocita_mancante()
        Apri("ferrovia.xml")
        Digita("VerificaRanghi", Sub(f)
                                     ' Rank C's speed of the second section left empty.
                                     CType(f.Controls.Find("lstTratte", True).Single(), DataGridView).Rows(1).Cells(4).Value = Nothing
                                     Premi(f, "btVerifica")
                                 End Sub)
        Dim testo = File.ReadAllText(Path.Combine(Path.GetTempPath(), "Verifica_Ranghi.txt"))
        For Each id In {"6.1", "6.2", "7"}
            Assert.Contains("       > Errore di sistema - ", Blocco(testo, id))
        Next
    End Sub

End Class
