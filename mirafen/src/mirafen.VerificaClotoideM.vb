' Checks a variable-radius spiral of m_Alignment against railway cant limits. The cant at the
' spiral's start and end comes from the alignment's CANT critical stations, and gives the cant
' change ΔD and the cant-deficiency change ΔI. From these it derives jerk, roll rate, lift rate
' and ramp slope, then compares them with limits that leggeXML reads for the speed band of Vmax.
' Each result goes three ways at once: lines in the report writer, the STOP/OK icon of one tree
' node, and one datiEnt appended to the shared m_listaDati. The node is created before any check
' runs, so that every failing check can flag it.
Imports System.IO
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.DatabaseServices.Styles
Imports acApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports Application = Autodesk.AutoCAD.ApplicationServices.Application

Partial Public Class mirafen
    Implements IExtensionApplication

    ''' <summary>
    ''' Checks one variable-radius spiral against the configured limits. It writes the report block,
    ''' adds a tree node whose icon turns STOP on any failed check, and appends a datiEnt to
    ''' m_listaDati. Any exception is written to the report and marks the node STOP, while
    ''' m_listaDati gets no entry.
    ''' </summary>
    Private Sub verificaClotoideM(ByVal pos As Integer, ByVal subentity As Integer, ByVal oC As AlignmentSubEntitySpiral, ByVal nodi As TreeNodeCollection, ByVal writer As StreamWriter, ByVal Vmax As Double, ByVal Vmin As Double)
        Dim lunghezza As Double
        ' Declared outside the Try so that the Catch can flag it. It stays Nothing when a failure
        ' happens before the node is created, and then no icon is set.
        Dim aNodo As TreeNode = Nothing

        Try

            ' The length is the station difference, for example 1250 to 1310 gives 60 m. A zero
            ' length makes the later Double divisions give Infinity or NaN rather than throw.
            lunghezza = oC.EndStation - oC.StartStation
            Dim IN1 As Double = oC.RadiusIn
            Dim OUT1 As Double = oC.RadiusOut

            ' NE is the first argument of every leggeXML lookup below, so all limits come from the
            ' same configuration entry.
            Dim NE As String = ReadObjectXDATA("NE")
            Dim oDati As New datiEnt

            ' These dictionaries are new for each call and each key is added once. Dictionary.Add
            ' throws on a repeated key, which would send control to the Catch.
            oDati.progressive = New Generic.Dictionary(Of String, String)
            oDati.verifiche = New Generic.Dictionary(Of String, List(Of String))
            oDati.editabili = New Generic.Dictionary(Of String, String)

            'LETTURA DATI DEL TRATTO
            Dim DeltaD As Double = 0.0
            Dim DeltaI As Double = 0.0
            ' These stay 0 when either critical station is missing, so the report then shows
            ' Raggio 0 and ΔD and ΔI as 0.
            Dim R As Double = 0.0


            'dati critical station iniziale finale
            Dim critStationIniziale As CANTCriticalStation = m_Alignment.CANTCriticalStaitons.GetCriticalStationAt(oC.StartStation, 0.1)
            Dim critStationFinale As CANTCriticalStation = m_Alignment.CANTCriticalStaitons.GetCriticalStationAt(oC.EndStation, 0.1)

            If Not critStationIniziale Is Nothing And Not critStationFinale Is Nothing Then
                ' AppliedCANT is multiplied by 1000 for the mm figures. For example, 0.04 at the
                ' start and 0.16 at the end give ΔD = 120.
                DeltaD = Math.Abs(critStationIniziale.AppliedCANT - critStationFinale.AppliedCANT) * 1000
                R = oC.RadiusOut
                Dim D As Double = critStationIniziale.AppliedCANT

                Dim r_in As Double = oC.RadiusIn
                ' I_in stays 0 when the incoming radius is infinite, that is, at a straight end.
                ' For example, r_in infinite, r_out 800, Vmax 100 and an end cant of 120 mm give
                ' I_out = 11.8·10000/800 − 120 = 27.5, so ΔI = 27.5.
                Dim I_in As Double = 0.0

                'dati inizio
                If Not Double.IsInfinity(r_in) Then
                    Dim d_in As Double = critStationIniziale.AppliedCANT * 1000

                    'insufficienza
                    I_in = 11.8 * (Vmax ^ 2 / r_in) - d_in

                End If

                'dati fine
                Dim r_out As Double = oC.RadiusOut
                Dim I_out As Double = 0.0

                If Not Double.IsInfinity(r_out) Then
                    Dim d_out As Double = critStationFinale.AppliedCANT * 1000

                    'insufficienza
                    I_out = 11.8 * (Vmax ^ 2 / r_out) - d_out

                End If
                ' The absolute value makes ΔI independent of whether the radius grows or shrinks
                ' along the spiral.
                DeltaI = Math.Abs(I_in - I_out)
            End If

            writer.WriteLine()
            ' The ID pos+1.subentity is the same string used as the node key, node Tag and
            ' oDati.pos, which ties the report, the tree and the data entry together.
            writer.WriteLine("ID=" & pos + 1 & "." & subentity & " Curva a raggio variabile, da progressiva " & ScriviProgressiva(oC.StartStation) & " a " & ScriviProgressiva(oC.EndStation) & " [Lunghezza=" & Math.Round(lunghezza, 4) & "m, Raggio=" & Math.Round(R, 4) & "m, Variazione sopraelevazione=" & Math.Round(DeltaD, 0) & "mm]" & "")

            writer.WriteLine("       > VMax = " & Math.Round(Vmax, 2) & "Km/h")
            writer.WriteLine("       > VMin = " & Math.Round(Vmin, 2) & "Km/h")


            aNodo = nodi.Add(Convert.ToString(pos + 1) & "." & subentity, Convert.ToString(pos + 1) & "." & subentity & " - Curva a raggio variabile")
            aNodo.Tag = (pos + 1).ToString & "." & subentity
            ' The node starts as OK. Each failing check below calls IconaNodoErrore with STOP, and
            ' no later step sets it back to OK.
            IconaNodo(aNodo, "OK")

            oDati.pos = (pos + 1).ToString & "." & subentity
            oDati.tipo = "Curva a raggio variabile"
            oDati.progressive.Add("Iniziale", ScriviProgressiva(oC.StartStation))
            oDati.progressive.Add("Finale", ScriviProgressiva(oC.EndStation))
            oDati.progressive.Add("Vmax", Math.Round(Vmax, 2) & "Km/h")
            oDati.progressive.Add("VMin", Math.Round(Vmin, 2) & "Km/h")

            oDati.progressive.Add("Lunghezza", Math.Round(lunghezza, 4) & "m")
            oDati.progressive.Add("Raggio", Math.Round(R, 4) & "m")

            'punti iniziale e finale
            ScriviPuntoInizialeFinale(oC.StartPoint, oC.EndPoint, oDati.progressive, writer)

            writer.WriteLine("Parametri Cinematici")

            oDati.progressive.Add("Variazione sopraelevazione ΔD", Math.Round(DeltaD, 0) & "mm")
            writer.WriteLine("       > Variazione sopraelevazione ΔD = " & Math.Round(DeltaD, 0) & "mm")

            oDati.progressive.Add("Variazione dell'insufficienza di sopraelevazione ΔI", Math.Round(DeltaI, 0) & "mm")
            writer.WriteLine("       > Variazione dell'insufficienza di sopraelevazione ΔI = " & Math.Round(DeltaI, 0) & "mm")

            ' Vmax/3.6 turns km/h into m/s. For example, ΔI = 27.5, V = 100 and L = 60 give
            ' 27.5/153·100/216 ≈ 0.0832 m/s2.
            Dim contraccolpo As Double = DeltaI / 153 * Vmax / (3.6 * lunghezza)
            oDati.progressive.Add("Contraccolpo Ψ", Math.Round(contraccolpo, 4) & "m/s2")
            writer.WriteLine("       > Contraccolpo Ψ = " & Math.Round(contraccolpo, 4) & "m/s2")

            ' For example, ΔD = 120, V = 100 and L = 60 give 12000/324000 ≈ 0.0370 rad/s.
            Dim rollio As Double = DeltaD * Vmax / (5400 * lunghezza)
            oDati.progressive.Add("Rollio ω", Math.Round(rollio, 4) & "rad/s")
            writer.WriteLine("       > Rollio ω = " & Math.Round(rollio, 4) & "rad/s")

            ' Cant change over the transit time, in mm/s. For example, ΔD=120, V=100, L=60 give
            ' about 55.6.
            Dim velSollev As Double = DeltaD * Vmax / (3.6 * lunghezza)
            oDati.progressive.Add("Velocità sollevamento", Math.Round(velSollev, 0) & "mm/s")
            writer.WriteLine("       > Velocità sollevamento = " & Math.Round(velSollev, 0) & "mm/s")

            ' For example, 120/60 = 2 mm/m. The report rounds to whole mm/m, so 2.4 shows as 2,
            ' while the comparisons below use the unrounded value.
            Dim pendenzaRacc As Double = DeltaD / lunghezza
            oDati.progressive.Add("Pendenza del raccordo dD/dL", Math.Round(pendenzaRacc, 0) & "mm/m")
            writer.WriteLine("       > Pendenza del raccordo dD/dL = " & Math.Round(pendenzaRacc, 0) & "mm/m")

            ' This uses the same formula as velSollev, so both report lines show the same figure.
            Dim rapSoprelevazione As Double = DeltaD * Vmax / (3.6 * lunghezza)
            oDati.progressive.Add("Rapporto di variazione di sopraelevazione dD/dt", Math.Round(rapSoprelevazione, 0) & "mm/s")
            writer.WriteLine("       > Rapporto di variazione di sopraelevazione dD/dt = " & Math.Round(rapSoprelevazione, 0) & "mm/s")

            ' For example, ΔI = 27.5, V = 100 and L = 60 give 2750/216 ≈ 12.7, reported as 13
            ' mm/s.
            Dim rapInsufficienza As Double = DeltaI * Vmax / (3.6 * lunghezza)
            oDati.progressive.Add("Rapporto di variazione dell'insufficienza di sopraelevazione dI/dt", Math.Round(rapInsufficienza, 0) & "mm/s")
            writer.WriteLine("       > Rapporto di variazione dell'insufficienza di sopraelevazione dI/dt = " & Math.Round(rapInsufficienza, 0) & "mm/s")


            writer.WriteLine("Verifica Normativa")

            'rapporto di variazione della sopraelevazione dD /dt
            Dim rapSop As Double = 0.0
            ' Vmax equal to 200 still falls in the v200 band. Only speeds above it use v500.
            If Vmax <= 200 Then
                rapSop = leggeXML(NE, "VERIFICAFERROVIARIA", "Rapporto_variazione_sopraelevazione", "v200")
            Else
                rapSop = leggeXML(NE, "VERIFICAFERROVIARIA", "Rapporto_variazione_sopraelevazione", "v500")
            End If

            'pendenza massima del raccordo di sopraelevazione nel tratto
            Dim pendVal As Double = leggeXML(NE, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione", "")

            'pendenza massima del raccordo di sopraelevazione nel tratto
            Dim pend2 As Double = 0.0
            ' The bands are V ≤ 75 → v75, 75 < V ≤ 100 → v100, otherwise v500. For example, Vmax
            ' 90 reads v100.
            Select Case Vmax
                Case Is <= 75
                    pend2 = leggeXML(NE, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione2", "v75")
                Case Is <= 100
                    pend2 = leggeXML(NE, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione2", "v100")
                Case Else
                    pend2 = leggeXML(NE, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione2", "v500")
            End Select

            'variazione dell'insufficienza di sopraelevazione dI/dt
            Dim varInsuff As Double = 0.0
            If Vmax <= 200 Then
                varInsuff = leggeXML(NE, "VERIFICAFERROVIARIA", "Rapporto_variazione_insufficienza_sopraelevazione", "v200")
            Else
                varInsuff = leggeXML(NE, "VERIFICAFERROVIARIA", "Rapporto_variazione_insufficienza_sopraelevazione", "v500")
            End If

            'lunghezza minore minimo
            oDati.editabili.Add("Lunghezza", lunghezza.ToString("0.0"))

            ' ^ -1 is the reciprocal, so the test is L ≥ V·ΔD/(3.6·rapSop), which is dD/dt ≤
            ' rapSop. For example, rapSop 50, V 100 and ΔD 120 give 66.67 m, so a 60 m spiral
            ' fails. A zero limit makes the reciprocal Infinity. ΔD = 0 then gives NaN, the ≥ test
            ' is false, and the check reports KO.
            Dim TransitoDeltaD As Double = (Vmax * DeltaD / 3.6) * (rapSop) ^ -1
            If (lunghezza >= TransitoDeltaD) Then
                writer.WriteLine("       > Lunghezza in funzione del rapporto di variazione della sopraelevazione OK (lunghezza maggiore di " & Math.Round(TransitoDeltaD, 4) & "m)")
                ' Length checks store status, actual length and required length. The ratio checks
                ' further down store status, actual value, an empty slot and the limit.
                oDati.verifiche.Add("Lunghezza in funzione del rapporto di variazione della sopraelevazione", New List(Of String)({"OK", Math.Round(lunghezza, 4) & "m", Math.Round(TransitoDeltaD, 4) & "m"}))
            Else
                writer.WriteLine("       > Lunghezza in funzione del rapporto di variazione della sopraelevazione NON verificato (lunghezza minore di " & Math.Round(TransitoDeltaD, 4) & "m)")
                oDati.verifiche.Add("Lunghezza in funzione del rapporto di variazione della sopraelevazione", New List(Of String)({"KO", Math.Round(lunghezza, 4) & "m", Math.Round(TransitoDeltaD, 4) & "m"}))
                IconaNodoErrore(aNodo, "STOP")
            End If

            ' The configured limit, 2.25 mm/m in the standard file. For example, ΔD=120 needs
            ' L ≥ 53.33 m.
            Dim L_min_pendenza_raccordo_limite As Double = (DeltaD * (pendVal) ^ -1)
            If (lunghezza >= L_min_pendenza_raccordo_limite) Then
                writer.WriteLine("       > Lunghezza in funzione della pendenza del raccordo (valore limite) OK (lunghezza maggiore di " & Math.Round(L_min_pendenza_raccordo_limite, 4) & "m)")
                oDati.verifiche.Add("Lunghezza in funzione della pendenza del raccordo (valore limite)", New List(Of String)({"OK", Math.Round(lunghezza, 4) & "m", Math.Round(L_min_pendenza_raccordo_limite, 4) & "m"}))
            Else
                writer.WriteLine("       > Lunghezza in funzione della pendenza del raccordo (valore limite) NON verificato (lunghezza minore di " & Math.Round(L_min_pendenza_raccordo_limite, 4) & "m)")
                oDati.verifiche.Add("Lunghezza in funzione della pendenza del raccordo (valore limite)", New List(Of String)({"KO", Math.Round(lunghezza, 4) & "m", Math.Round(L_min_pendenza_raccordo_limite, 4) & "m"}))
                IconaNodoErrore(aNodo, "STOP")
            End If

            ' This uses the speed-band value pend2, so the recommended minimum changes with Vmax
            ' while the limit check above does not.
            Dim L_min_pendenza_raccordo_raccomandata As Double = (DeltaD * (pend2) ^ -1)
            If (lunghezza >= L_min_pendenza_raccordo_raccomandata) Then
                writer.WriteLine("       > Lunghezza in funzione della pendenza del raccordo (valore raccomandato) OK (lunghezza maggiore di " & Math.Round(L_min_pendenza_raccordo_raccomandata, 4) & "m)")
                oDati.verifiche.Add("Lunghezza in funzione della pendenza del raccordo (valore raccomandato)", New List(Of String)({"OK", Math.Round(lunghezza, 4) & "m", Math.Round(L_min_pendenza_raccordo_raccomandata, 4) & "m"}))
            Else
                writer.WriteLine("       > Lunghezza in funzione della pendenza del raccordo (valore raccomandato) NON verificato (lunghezza minore di " & Math.Round(L_min_pendenza_raccordo_raccomandata, 4) & "m)")
                oDati.verifiche.Add("Lunghezza in funzione della pendenza del raccordo (valore raccomandato)", New List(Of String)({"KO", Math.Round(lunghezza, 4) & "m", Math.Round(L_min_pendenza_raccordo_raccomandata, 4) & "m"}))
                IconaNodoErrore(aNodo, "STOP")
            End If

            ' This has the same form as the ΔD transit check but uses ΔI and varInsuff. For
            ' example, ΔI 27.5, V 100 and a limit of 55 need about 13.89 m.
            Dim TransitoDeltaI As Double = (Vmax * DeltaI / 3.6) * (varInsuff) ^ -1
            If (lunghezza >= TransitoDeltaI) Then
                writer.WriteLine("       > Lunghezza in funzione del rapporto di variazione dell'insufficienza di sopraelevazione OK (lunghezza maggiore di " & Math.Round(TransitoDeltaI, 4) & "m)")
                oDati.verifiche.Add("Lunghezza in funzione del rapporto di variazione dell'insufficienza di sopraelevazione", New List(Of String)({"OK", Math.Round(lunghezza, 4) & "m", Math.Round(TransitoDeltaI, 4) & "m"}))
            Else
                writer.WriteLine("       > Lunghezza in funzione del rapporto di variazione dell'insufficienza di sopraelevazione NON verificato (lunghezza minore di " & Math.Round(TransitoDeltaI, 4) & "m)")
                oDati.verifiche.Add("Lunghezza in funzione del rapporto di variazione dell'insufficienza di sopraelevazione", New List(Of String)({"KO", Math.Round(lunghezza, 4) & "m", Math.Round(TransitoDeltaI, 4) & "m"}))
                IconaNodoErrore(aNodo, "STOP")
            End If

            'rollio
            Dim rollVal As Double = 0.0
            If Vmax <= 200 Then
                rollVal = leggeXML(NE, "VERIFICAFERROVIARIA", "Rollio", "v200")
            Else
                rollVal = leggeXML(NE, "VERIFICAFERROVIARIA", "Rollio", "v500")
            End If
            ' The upper-bound checks use <=, so a value equal to the limit passes.
            If (rollio <= rollVal) Then
                writer.WriteLine("       > Rollio OK (minore di " & Math.Round(rollVal, 4) & "rad/s)")
                oDati.verifiche.Add("Rollio", New List(Of String)({"OK", Math.Round(rollio, 4) & "rad/s", "", Math.Round(rollVal, 4) & "rad/s"}))
            Else
                writer.WriteLine("       > Rollio NON verificato (maggiore di " & Math.Round(rollVal, 4) & "rad/s)")
                oDati.verifiche.Add("Rollio", New List(Of String)({"KO", Math.Round(rollio, 4) & "rad/s", "", Math.Round(rollVal, 4) & "rad/s"}))
                IconaNodoErrore(aNodo, "STOP")
            End If

            ' This is the same limit as pendVal. ΔD/L ≤ limit is the same test as L ≥ ΔD/limit
            ' above, so both give the same result.
            Dim pendVal2 As Double = pendVal

            'pendenza del raccordo di sopraelevazione - valore limite
            If (pendenzaRacc <= pendVal2) Then
                writer.WriteLine("       > Pendenza del raccordo di sopraelevazione - valore limite OK (minore di " & Math.Round(pendVal2, 0) & "mm/m)")
                oDati.verifiche.Add("Pendenza del raccordo di sopraelevazione - valore limite", New List(Of String)({"OK", Math.Round(pendenzaRacc, 0) & "mm/m", "", Math.Round(pendVal2, 0) & "mm/m"}))
            Else
                writer.WriteLine("       > Pendenza del raccordo di sopraelevazione - valore limite NON verificato (maggiore di " & Math.Round(pendVal2, 0) & "mm/m)")
                oDati.verifiche.Add("Pendenza del raccordo di sopraelevazione - valore limite", New List(Of String)({"KO", Math.Round(pendenzaRacc, 0) & "mm/m", "", Math.Round(pendVal2, 0) & "mm/m"}))
                IconaNodoErrore(aNodo, "STOP")
            End If

            ' pend3 reads the same keys for the same bands as pend2, so this slope check always
            ' agrees with the recommended-length check above.
            Dim pend3 As Double = 0.0
            Select Case Vmax
                Case Is <= 75
                    pend3 = leggeXML(NE, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione2", "v75")
                Case Is <= 100
                    pend3 = leggeXML(NE, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione2", "v100")
                Case Else
                    pend3 = leggeXML(NE, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione2", "v500")
            End Select
            If (pendenzaRacc <= pend3) Then
                writer.WriteLine("       > Pendenza del raccordo di sopraelevazione - valore raccomandato OK (minore di " & Math.Round(pend3, 0) & "mm/m)")
                oDati.verifiche.Add("Pendenza del raccordo di sopraelevazione - valore raccomandato", New List(Of String)({"OK", Math.Round(pendenzaRacc, 0) & "mm/m", "", Math.Round(pend3, 0) & "mm/m"}))
            Else
                writer.WriteLine("       > Pendenza del raccordo di sopraelevazione - valore raccomandato NON verificato (maggiore di " & Math.Round(pend3, 0) & "mm/m)")
                oDati.verifiche.Add("Pendenza del raccordo di sopraelevazione - valore raccomandato", New List(Of String)({"KO", Math.Round(pendenzaRacc, 0) & "mm/m", "", Math.Round(pend3, 0) & "mm/m"}))
                IconaNodoErrore(aNodo, "STOP")
            End If

            'contraccolpo
            Dim contraccolpoVal As Double = 0.0
            If Vmax <= 200 Then
                contraccolpoVal = leggeXML(NE, "VERIFICAFERROVIARIA", "Contraccolpo", "v200")
            Else
                contraccolpoVal = leggeXML(NE, "VERIFICAFERROVIARIA", "Contraccolpo", "v500")
            End If
            ' This is the last of the eight entries in verifiche. Each check has its own key, so
            ' none of the Add calls collide.
            If (contraccolpo <= contraccolpoVal) Then
                writer.WriteLine("       > Contraccolpo Ψ OK (minore di " & Math.Round(contraccolpoVal, 4) & "m/s2)")
                oDati.verifiche.Add("Contraccolpo", New List(Of String)({"OK", Math.Round(contraccolpo, 4) & "m/s2", "", Math.Round(contraccolpoVal, 4) & "m/s2"}))
            Else
                writer.WriteLine("       > Contraccolpo Ψ NON verificato (maggiore di " & Math.Round(contraccolpoVal, 4) & "m/s2)")
                oDati.verifiche.Add("Contraccolpo", New List(Of String)({"KO", Math.Round(contraccolpo, 4) & "m/s2", "", Math.Round(contraccolpoVal, 4) & "m/s2"}))
                IconaNodoErrore(aNodo, "STOP")
            End If

            ' This is reached only after all eight checks are recorded, so every entry in
            ' m_listaDati carries a full set of verifiche.
            m_listaDati.Add(oDati)
        Catch ex As System.Exception
            ' Report lines written before the exception stay in the file, so the block may be
            ' partial and end with this error line.
            writer.WriteLine("       > Errore di sistema - " & ex.Message)
            ' The guard covers failures that happen before the node exists, such as a failing
            ' critical-station lookup.
            If aNodo IsNot Nothing Then IconaNodoErrore(aNodo, "STOP")
        End Try
    End Sub
End Class
