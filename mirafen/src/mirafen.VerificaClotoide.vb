' Checks one variable-radius curve (an AlignmentSpiral) of the alignment held in m_Alignment
' against railway cant criteria. It reads the applied cant at the critical stations matched to the
' spiral's two ends and derives the cant change ΔD and the cant deficiency change ΔI. From these
' it computes the kinematic values, and each one is compared with limits from leggeXML, picked by
' speed band. Every result goes to three places at once: the open StreamWriter report, a new node
' in the given tree collection, and a datiEnt record appended to m_listaDati.
Imports System.IO
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Civil.DatabaseServices
Imports System.Linq

Partial Public Class mirafen
    Implements IExtensionApplication

#Region "Verifica Clotoide"
    ''' <summary>
    ''' Checks one spiral (pos is zero-based and shown as pos + 1) and writes its results to the
    ''' report, the tree and m_listaDati. Any exception ends the check: it is written to the report
    ''' and marks the node STOP, and no entry reaches m_listaDati.
    ''' </summary>
    Private Sub verificaClotoide(pos As Integer, posIF As String, ByVal oC As AlignmentSpiral, ByVal nodi As TreeNodeCollection, writer As StreamWriter, Vmax As Double, Vmin As Double)
        ' Declared outside the Try so the catch can tell whether a node exists yet. A failure
        ' before the node is added leaves it Nothing, so the error reaches only the report and the
        ' tree gets no node for this element.
        Dim cNodo As TreeNode = Nothing
        Try

            ' A zero length makes every ratio below infinite or NaN. A comparison with NaN is
            ' false, so those checks land in their KO branch.
            Dim Lunghezza As Double = oC.EndStation - oC.StartStation
            Dim RaggioIn As Double = oC.RadiusIn
            Dim RaggioOut As Double = oC.RadiusOut

            ' NE is passed to every leggeXML call below.
            Dim NE As String = ReadObjectXDATA("NE")

            Dim datiIn As New datiEnt
            ' All three dictionaries use Add, which throws on a repeated key. A repeated label
            ' below would therefore end the check in the catch.
            datiIn.progressive = New Dictionary(Of String, String)
            datiIn.verifiche = New Dictionary(Of String, List(Of String))
            datiIn.editabili = New Dictionary(Of String, String)

            ' These stay 0 when either critical station is missing. Then every kinematic value is
            ' 0 and, with finite non-zero limits, every minimum length is 0.
            Dim ΔD As Double = 0.0
            Dim ΔI As Double = 0.0
            Dim Raggio As Double = 0.0
            ' m_Alignment must be set before this runs, or this line throws and the catch reports
            ' the error. The 0.1 is the station tolerance for matching a critical station
            ' to each end of the spiral.
            Dim FirstCriticalStation As CANTCriticalStation = m_Alignment.CANTCriticalStaitons.GetCriticalStationAt(oC.StartStation, 0.1)
            Dim SecondCriticalStation As CANTCriticalStation = m_Alignment.CANTCriticalStaitons.GetCriticalStationAt(oC.EndStation, 0.1)

            ' Both branches compute ΔD and ΔI the same way; only the reported Raggio differs. "i"
            ' reports RadiusOut, and any other value, including an empty string, reports RadiusIn.
            If posIF = "i" Then
                ' ΔD is the cant difference between the two ends, scaled by 1000 to the mm the
                ' report prints. For example, 0.10 and 0.02 give 80 mm.
                If FirstCriticalStation IsNot Nothing And SecondCriticalStation IsNot Nothing Then
                    ΔD = Math.Abs(FirstCriticalStation.AppliedCANT - SecondCriticalStation.AppliedCANT) * 1000
                    Raggio = oC.RadiusOut
                    Dim D As Double = FirstCriticalStation.AppliedCANT
                    Dim Ri As Double = oC.RadiusIn
                    Dim Iup_max As Double = 0
                    ' An infinite radius (a straight end) leaves Iup_max at 0, so ΔI then equals
                    ' the deficiency at the other end alone.
                    If Not Double.IsInfinity(Ri) Then
                        Dim Cant_0 As Double = FirstCriticalStation.AppliedCANT * 1000
                        ' Deficiency is 11.8·V²/R minus the applied cant in mm. With Vmax = 100,
                        ' Ri = 500 and cant 0.10, this gives 236 − 100 = 136 mm.
                        Iup_max = (11.8 * (Math.Pow(Vmax, 2) / Ri)) - Cant_0
                    End If
                    Dim R As Double = oC.RadiusOut
                    Dim Idwn_max As Double = 0
                    ' Same deficiency formula at the end station, using the second critical
                    ' station's cant.
                    If Not Double.IsInfinity(R) Then
                        Dim Cant_1 As Double = SecondCriticalStation.AppliedCANT * 1000
                        Idwn_max = (11.8 * (Math.Pow(Vmax, 2) / R)) - Cant_1
                    End If
                    ΔI = Math.Abs(Iup_max - Idwn_max)
                End If
            Else
                ' Same computation as the "i" branch; only Raggio takes RadiusIn here.
                If FirstCriticalStation IsNot Nothing And SecondCriticalStation IsNot Nothing Then
                    ΔD = Math.Abs(FirstCriticalStation.AppliedCANT - SecondCriticalStation.AppliedCANT) * 1000
                    Raggio = oC.RadiusIn
                    Dim D As Double = FirstCriticalStation.AppliedCANT
                    Dim Ri As Double = oC.RadiusIn
                    Dim Iup_max As Double = 0
                    If Not Double.IsInfinity(Ri) Then
                        Dim Cant_0 As Double = FirstCriticalStation.AppliedCANT * 1000
                        Iup_max = (11.8 * (Math.Pow(Vmax, 2) / Ri)) - Cant_0
                    End If
                    Dim R As Double = oC.RadiusOut
                    Dim Idwn_max As Double = 0
                    If Not Double.IsInfinity(R) Then
                        Dim Cant_1 As Double = SecondCriticalStation.AppliedCANT * 1000
                        Idwn_max = (11.8 * (Math.Pow(Vmax, 2) / R)) - Cant_1
                    End If
                    ΔI = Math.Abs(Iup_max - Idwn_max)
                End If
            End If
            ' The blank line separates each element's block in the report.
            writer.WriteLine()
            writer.WriteLine("ID=" & pos + 1 & " Curva a raggio variabile" & ", da progressiva " & ScriviProgressiva(oC.StartStation) & " a " & ScriviProgressiva(oC.EndStation) & " [" & _
                                                                             "Lunghezza=" & Math.Round(Lunghezza, 4) & "m" & ", " & _
                                                                             "Raggio=" & Math.Round(Raggio, 4) & "m" & ", " & _
                                                                             "Variazione sopraelevazione=" & Math.Round(ΔD, 0) & "mm" & "]")
            writer.WriteLine("       > VMax = " & Math.Round(Vmax, 2) & "Km/h")
            writer.WriteLine("       > VMin = " & Math.Round(Vmin, 2) & "Km/h")

            ' Key, text and Tag all use the one-based position, matching datiIn.pos below.
            cNodo = nodi.Add(Convert.ToString(pos + 1), Convert.ToString(pos + 1) & " - Curva a raggio variabile")
            cNodo.Tag = (pos + 1).ToString()
            ' The node starts as OK. Each failed check below switches it to STOP, and no later
            ' call switches it back, so one failure is enough.
            IconaNodo(cNodo, "OK")

            ' datiIn mirrors the report: progressive holds label → formatted value, verifiche
            ' holds check name → result list, editabili holds editable values.
            datiIn.pos = (pos + 1).ToString()
            datiIn.tipo = "Curva a raggio variabile"
            datiIn.progressive.Add("Iniziale", ScriviProgressiva(oC.StartStation))
            datiIn.progressive.Add("Finale", ScriviProgressiva(oC.EndStation))
            datiIn.progressive.Add("Vmax", Math.Round(Vmax, 2) & "Km/h")
            datiIn.progressive.Add("VMin", Math.Round(Vmin, 2) & "Km/h")
            datiIn.progressive.Add("Lunghezza", Math.Round(Lunghezza, 4) & "m")
            datiIn.progressive.Add("Raggio", Math.Round(Raggio, 4) & "m")

            ' Called before "Parametri Cinematici" is written, so whatever it adds precedes the
            ' kinematic section and its dictionary keys.
            ScriviPuntoInizialeFinale(oC.StartPoint, oC.EndPoint, datiIn.progressive, writer)

            writer.WriteLine("Parametri Cinematici")
            datiIn.progressive.Add("Variazione sopraelevazione ΔD", Math.Round(ΔD, 0) & "mm")
            writer.WriteLine("       > Variazione sopraelevazione ΔD = " & Math.Round(ΔD, 0) & "mm")
            datiIn.progressive.Add("Variazione dell'insufficienza di sopraelevazione ΔI", Math.Round(ΔI, 0) & "mm")
            writer.WriteLine("       > Variazione dell'insufficienza di sopraelevazione ΔI = " & Math.Round(ΔI, 0) & "mm")
            ' Vmax/(3.6·Lunghezza) is the inverse of the crossing time in seconds. With ΔI = 136,
            ' Vmax = 100 and Lunghezza = 100, Ψ = 136/153 × 100/360 ≈ 0.247 m/s².
            Dim Ψ As Double = ΔI / 153 * Vmax / (3.6 * Lunghezza)
            datiIn.progressive.Add("Contraccolpo Ψ", Math.Round(Ψ, 4) & "m/s2")
            writer.WriteLine("       > Contraccolpo Ψ = " & Math.Round(Ψ, 4) & "m/s2")
            ' With ΔD = 80 mm, Vmax = 100 km/h and Lunghezza = 100 m, ω = 8000 / 540000 ≈ 0.0148
            ' rad/s.
            Dim ω As Double = (ΔD * Vmax / (5400 * Lunghezza))
            datiIn.progressive.Add("Rollio ω", Math.Round(ω, 4) & "rad/s")
            writer.WriteLine("       > Rollio ω = " & Math.Round(ω, 4) & "rad/s")
            ' The same example gives 8000 / 360 ≈ 22 mm/s.
            Dim u As Double = (ΔD * Vmax / (3.6 * Lunghezza))
            datiIn.progressive.Add("Velocità sollevamento", Math.Round(u, 0) & "mm/s")
            writer.WriteLine("       > Velocità sollevamento = " & Math.Round(u, 0) & "mm/s")
            ' The same example gives 80/100 = 0.8, printed as 1 mm/m after rounding to zero
            ' decimals. The checks below compare the unrounded value, so a printed value can look
            ' equal to its limit yet fail.
            Dim P As Double = (ΔD / Lunghezza)
            datiIn.progressive.Add("Pendenza del raccordo dD/dL", Math.Round(P, 0) & "mm/m")
            writer.WriteLine("       > Pendenza del raccordo dD/dL = " & Math.Round(P, 0) & "mm/m")
            ' Same formula as u, so the same number is reported under two labels.
            Dim dD_dt As Double = (ΔD * Vmax / (3.6 * Lunghezza))
            datiIn.progressive.Add("Rapporto di variazione di sopraelevazione dD/dt", Math.Round(dD_dt, 0) & "mm/s")
            writer.WriteLine("       > Rapporto di variazione di sopraelevazione dD/dt = " & Math.Round(dD_dt, 0) & "mm/s")
            ' The same example with ΔI = 136 gives 13600/360 ≈ 38 mm/s.
            Dim dI_dt As Double = (ΔI * Vmax / (3.6 * Lunghezza))
            datiIn.progressive.Add("Rapporto di variazione dell'insufficienza di sopraelevazione dI/dt", Math.Round(dI_dt, 0) & "mm/s")
            writer.WriteLine("       > Rapporto di variazione dell'insufficienza di sopraelevazione dI/dt = " & Math.Round(dI_dt, 0) & "mm/s")

            writer.WriteLine("Verifica Normativa")

            ' Two speed bands: up to and including 200 km/h reads the "v200" entry, anything
            ' faster reads "v500".
            Dim rapporto_variazione_sopraelevazione As Double = 0
            If Vmax <= 200 Then
                rapporto_variazione_sopraelevazione = leggeXML(NE, "VERIFICAFERROVIARIA", "Rapporto_variazione_sopraelevazione", "v200")
            Else
                rapporto_variazione_sopraelevazione = leggeXML(NE, "VERIFICAFERROVIARIA", "Rapporto_variazione_sopraelevazione", "v500")
            End If
            ' This configured limit feeds the "valore limite" length check. The file value read
            ' below feeds the "valore raccomandato" one.
            Dim pendenza_max_raccordo_limite As Double = leggeXML(NE, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione", "")
            Dim Pendenza_max_raccordo_sopraelevazione2 As Double = 0
            ' Select Case takes the first matching Case: 60 km/h reads "v75", 90 reads "v100", 120
            ' reads "v500".
            Select Case Vmax
                Case Is <= 75
                    Pendenza_max_raccordo_sopraelevazione2 = leggeXML(NE, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione2", "v75")
                Case Is <= 100
                    Pendenza_max_raccordo_sopraelevazione2 = leggeXML(NE, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione2", "v100")
                Case Else
                    Pendenza_max_raccordo_sopraelevazione2 = leggeXML(NE, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione2", "v500")
            End Select
            ' Limit on the rate of change of cant deficiency, in the same two bands as above.
            Dim tassoMaxI As Double = 0
            If Vmax <= 200 Then
                tassoMaxI = leggeXML(NE, "VERIFICAFERROVIARIA", "Rapporto_variazione_insufficienza_sopraelevazione", "v200")
            Else
                tassoMaxI = leggeXML(NE, "VERIFICAFERROVIARIA", "Rapporto_variazione_insufficienza_sopraelevazione", "v500")
            End If

            ' Formatted with one decimal and the current culture's separator, unlike the four
            ' decimals used in the report.
            datiIn.editabili.Add("Lunghezza", Lunghezza.ToString("0.0"))

            ' The minimum length is the distance covered while the cant changes at the configured
            ' rate. The example gives 8000/3.6 ≈ 2222.2 divided by that rate. A configured 0 makes
            ' ^-1 infinite, and with ΔD = 0 the product is NaN, which fails the check.
            Dim L_min_variazione_sopraelevazione As Double = ((Vmax * ΔD) / 3.6) * (rapporto_variazione_sopraelevazione ^ -1)
            ' Uses >=, so a length exactly at the minimum passes.
            If Lunghezza >= L_min_variazione_sopraelevazione Then
                writer.WriteLine("       > Lunghezza in funzione del rapporto di variazione della sopraelevazione OK (lunghezza maggiore di " & Math.Round(L_min_variazione_sopraelevazione, 4) & "m)")
                ' Length checks store {status, actual length, minimum length}.
                datiIn.verifiche.Add("Lunghezza in funzione del rapporto di variazione della sopraelevazione", New List(Of String) From {"OK", Math.Round(Lunghezza, 4) & "m", Math.Round(L_min_variazione_sopraelevazione, 4) & "m"})
            Else
                writer.WriteLine("       > Lunghezza in funzione del rapporto di variazione della sopraelevazione NON verificato (lunghezza minore di " & Math.Round(L_min_variazione_sopraelevazione, 4) & "m)")
                datiIn.verifiche.Add("Lunghezza in funzione del rapporto di variazione della sopraelevazione", New List(Of String) From {"KO", Math.Round(Lunghezza, 4) & "m", Math.Round(L_min_variazione_sopraelevazione, 4) & "m"})
                IconaNodoErrore(cNodo, "STOP")
            End If
            ' Minimum length for the configured limit slope: 80 mm of cant change at a limit of 2
            ' mm/m would require 40 m.
            Dim L_min_pendenza_raccordo_limite As Double = (ΔD) * (pendenza_max_raccordo_limite ^ -1)
            If Lunghezza >= L_min_pendenza_raccordo_limite Then
                writer.WriteLine("       > Lunghezza in funzione della pendenza del raccordo (valore limite) OK (lunghezza maggiore di " & Math.Round(L_min_pendenza_raccordo_limite, 4) & "m)")
                datiIn.verifiche.Add("Lunghezza in funzione della pendenza del raccordo (valore limite)", New List(Of String) From {"OK", Math.Round(Lunghezza, 4) & "m", Math.Round(L_min_pendenza_raccordo_limite, 4) & "m"})
            Else
                writer.WriteLine("       > Lunghezza in funzione della pendenza del raccordo (valore limite) NON verificato (lunghezza minore di " & Math.Round(L_min_pendenza_raccordo_limite, 4) & "m)")
                datiIn.verifiche.Add("Lunghezza in funzione della pendenza del raccordo (valore limite)", New List(Of String) From {"KO", Math.Round(Lunghezza, 4) & "m", Math.Round(L_min_pendenza_raccordo_limite, 4) & "m"})
                IconaNodoErrore(cNodo, "STOP")
            End If
            ' Same calculation with the speed-banded recommended slope read above.
            Dim L_min_pendenza_raccordo_raccomandata As Double = (ΔD) * (Pendenza_max_raccordo_sopraelevazione2 ^ -1)
            If Lunghezza >= L_min_pendenza_raccordo_raccomandata Then
                writer.WriteLine("       > Lunghezza in funzione della pendenza del raccordo (valore raccomandato) OK (lunghezza maggiore di " & Math.Round(L_min_pendenza_raccordo_raccomandata, 4) & "m)")
                datiIn.verifiche.Add("Lunghezza in funzione della pendenza del raccordo (valore raccomandato)", New List(Of String) From {"OK", Math.Round(Lunghezza, 4) & "m", Math.Round(L_min_pendenza_raccordo_raccomandata, 4) & "m"})
            Else
                writer.WriteLine("       > Lunghezza in funzione della pendenza del raccordo (valore raccomandato) NON verificato (lunghezza minore di " & Math.Round(L_min_pendenza_raccordo_raccomandata, 4) & "m)")
                datiIn.verifiche.Add("Lunghezza in funzione della pendenza del raccordo (valore raccomandato)", New List(Of String) From {"KO", Math.Round(Lunghezza, 4) & "m", Math.Round(L_min_pendenza_raccordo_raccomandata, 4) & "m"})
                IconaNodoErrore(cNodo, "STOP")
            End If
            ' Same pattern as the first length check, but driven by ΔI and tassoMaxI. With ΔI =
            ' 136 the numerator is 13600/3.6 ≈ 3777.8.
            Dim L_min_variazione_insufficienza_sopraelevazione As Double = ((Vmax * ΔI) / 3.6) * (tassoMaxI ^ -1)
            If Lunghezza >= L_min_variazione_insufficienza_sopraelevazione Then
                writer.WriteLine("       > Lunghezza in funzione del rapporto di variazione dell'insufficienza di sopraelevazione OK (lunghezza maggiore di " & Math.Round(L_min_variazione_insufficienza_sopraelevazione, 4) & "m)")
                datiIn.verifiche.Add("Lunghezza in funzione del rapporto di variazione dell'insufficienza di sopraelevazione", New List(Of String) From {"OK", Math.Round(Lunghezza, 4) & "m", Math.Round(L_min_variazione_insufficienza_sopraelevazione, 4) & "m"})
            Else
                writer.WriteLine("       > Lunghezza in funzione del rapporto di variazione dell'insufficienza di sopraelevazione NON verificato (lunghezza minore di " & Math.Round(L_min_variazione_insufficienza_sopraelevazione, 4) & "m)")
                datiIn.verifiche.Add("Lunghezza in funzione del rapporto di variazione dell'insufficienza di sopraelevazione", New List(Of String) From {"KO", Math.Round(Lunghezza, 4) & "m", Math.Round(L_min_variazione_insufficienza_sopraelevazione, 4) & "m"})
                IconaNodoErrore(cNodo, "STOP")
            End If
            Dim rollio As Double = 0
            If Vmax <= 200 Then
                rollio = leggeXML(NE, "VERIFICAFERROVIARIA", "Rollio", "v200")
            Else
                rollio = leggeXML(NE, "VERIFICAFERROVIARIA", "Rollio", "v500")
            End If
            ' Limit checks store {status, actual, "", limit}. The empty third slot keeps the limit
            ' in fourth position, where the length checks have no entry.
            If ω <= rollio Then
                writer.WriteLine("       > Rollio OK (minore di " & Math.Round(rollio, 4) & "rad/s)")
                datiIn.verifiche.Add("Rollio", New List(Of String) From {"OK", Math.Round(ω, 4) & "rad/s", "", Math.Round(rollio, 4) & "rad/s"})
            Else
                writer.WriteLine("       > Rollio NON verificato (maggiore di " & Math.Round(rollio, 4) & "rad/s)")
                datiIn.verifiche.Add("Rollio", New List(Of String) From {"KO", Math.Round(ω, 4) & "rad/s", "", Math.Round(rollio, 4) & "rad/s"})
                IconaNodoErrore(cNodo, "STOP")
            End If
            ' Same configured limit as the length check above. For a positive limit, P <= limit
            ' holds exactly when Lunghezza >= ΔD/limit, so the two checks agree.
            Dim pendenza As Double = pendenza_max_raccordo_limite
            If P <= pendenza Then
                writer.WriteLine("       > Pendenza del raccordo di sopraelevazione - valore limite OK (minore di " & Math.Round(pendenza, 0) & "mm/m)")
                datiIn.verifiche.Add("Pendenza del raccordo di sopraelevazione - valore limite", New List(Of String) From {"OK", Math.Round(P, 0) & "mm/m", "", Math.Round(pendenza, 0) & "mm/m"})
            Else
                writer.WriteLine("       > Pendenza del raccordo di sopraelevazione - valore limite NON verificato (maggiore di " & Math.Round(pendenza, 0) & "mm/m)")
                datiIn.verifiche.Add("Pendenza del raccordo di sopraelevazione - valore limite", New List(Of String) From {"KO", Math.Round(P, 0) & "mm/m", "", Math.Round(pendenza, 0) & "mm/m"})
                IconaNodoErrore(cNodo, "STOP")
            End If
            ' Reads the same keys in the same bands as Pendenza_max_raccordo_sopraelevazione2, so
            ' it holds the same value, and this check agrees with the recommended length check.
            Dim pendenza2 As Double = 0
            Select Case Vmax
                Case Is <= 75
                    pendenza2 = leggeXML(NE, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione2", "v75")
                Case Is <= 100
                    pendenza2 = leggeXML(NE, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione2", "v100")
                Case Else
                    pendenza2 = leggeXML(NE, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione2", "v500")
            End Select
            If P <= pendenza2 Then
                writer.WriteLine("       > Pendenza del raccordo di sopraelevazione - valore raccomandato OK (minore di " & Math.Round(pendenza2, 0) & "mm/m)")
                datiIn.verifiche.Add("Pendenza del raccordo di sopraelevazione - valore raccomandato", New List(Of String) From {"OK", Math.Round(P, 0) & "mm/m", "", Math.Round(pendenza2, 0) & "mm/m"})
            Else
                writer.WriteLine("       > Pendenza del raccordo di sopraelevazione - valore raccomandato NON verificato (maggiore di " & Math.Round(pendenza2, 0) & "mm/m)")
                datiIn.verifiche.Add("Pendenza del raccordo di sopraelevazione - valore raccomandato", New List(Of String) From {"KO", Math.Round(P, 0) & "mm/m", "", Math.Round(pendenza2, 0) & "mm/m"})
                IconaNodoErrore(cNodo, "STOP")
            End If
            ' Jerk limit for Ψ, in the same two speed bands as the other limits.
            Dim contraccolpo As Double = 0
            If Vmax <= 200 Then
                contraccolpo = leggeXML(NE, "VERIFICAFERROVIARIA", "Contraccolpo", "v200")
            Else
                contraccolpo = leggeXML(NE, "VERIFICAFERROVIARIA", "Contraccolpo", "v500")
            End If
            If Ψ <= contraccolpo Then
                writer.WriteLine("       > Contraccolpo Ψ OK (minore di " & Math.Round(contraccolpo, 4) & "m/s2)")
                datiIn.verifiche.Add("Contraccolpo", New List(Of String) From {"OK", Math.Round(Ψ, 4) & "m/s2", "", Math.Round(contraccolpo, 4) & "m/s2"})
            Else
                writer.WriteLine("       > Contraccolpo Ψ NON verificato (maggiore di " & Math.Round(contraccolpo, 4) & "m/s2)")
                datiIn.verifiche.Add("Contraccolpo", New List(Of String) From {"KO", Math.Round(Ψ, 4) & "m/s2", "", Math.Round(contraccolpo, 4) & "m/s2"})
                IconaNodoErrore(cNodo, "STOP")
            End If
            ' Reached only when nothing threw. The record is added whether the checks came out OK
            ' or KO.
            m_listaDati.Add(datiIn)
        Catch ex As System.Exception
            ' Lines already written for this element stay in the report; the error line follows
            ' them.
            writer.WriteLine("       > Errore di sistema - " & ex.Message)
            ' cNodo is Nothing when the failure came before the node was added.
            If cNodo IsNot Nothing Then IconaNodoErrore(cNodo, "STOP")
        End Try
    End Sub
#End Region

End Class
