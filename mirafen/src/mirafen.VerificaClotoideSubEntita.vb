' Runs a set of railway checks on one variable-radius alignment element, an
' AlignmentSubEntitySpiral. It takes the applied cant at the element's two ends and derives the
' change of cant (ΔD) and the change of cant deficiency (ΔI). From these, the element's length and
' Vmax, it computes kinematic quantities and compares them with limits that leggeXML looks up for
' the NE value, split by speed bands. Each result goes three ways: lines appended to the open
' StreamWriter report, a node added to the given TreeNodeCollection, and a datiEnt record appended
' to the shared m_listaDati. m_Alignment must already be set, because the cant critical stations
' are looked up through it. Vmin is only printed and is never used in a check.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.Civil

Imports Autodesk.AutoCAD.Geometry

Imports System.IO
Imports System.DirectoryServices
Imports Microsoft.Win32
Imports System.Drawing.Imaging

Imports Microsoft.VisualBasic

Imports System.Security
Imports System.Security.Permissions
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Pkcs


Imports System.Math
Imports Autodesk.Civil.DatabaseServices
Imports autocad = Autodesk.AutoCAD.ApplicationServices.Application
Imports System.Windows.Forms

Partial Public Class mirafen
    Implements IExtensionApplication

    ''' <summary>
    ''' pos is 0-based and printed as pos+1, while subentity is printed as given. posIF changes only
    ''' which end radius is reported.
    ''' </summary>
    Private Sub verificaClotoide(pos As Integer, subentity As Integer, posIF As String,
                                        oC As AlignmentSubEntitySpiral,
                                        nodi As TreeNodeCollection, writer As StreamWriter, Vmax As Double, Vmin As Double)
        ' Any exception is written to the report and marks the node STOP. oDati is added only at
        ' the very end, so the stored results then miss the curve that the tree and report show.
        Dim currentNode As TreeNode = Nothing
        Try
            ' A zero length is not an error for Double division: the quantities divided by it
            ' become Infinity, or NaN when ΔD or ΔI is also 0. NaN fails every <= and >= test
            ' below, so those checks report KO instead of throwing.
            Dim lunghSpirale As Double = oC.EndStation - oC.StartStation
            Dim Raggioiniziale As Double = oC.RadiusIn
            Dim Raggiofinale As Double = oC.RadiusOut
            ' NE is read once and passed to every leggeXML lookup below, so every limit in this
            ' method comes from the same NE value.
            Dim NE As String = ReadObjectXDATA("NE")
            Dim oDati As New datiEnt()
            ' Each dictionary key is added once with a fixed string. A repeated Add would throw,
            ' and the catch would report the error.
            oDati.progressive = New Dictionary(Of String, String)
            oDati.verifiche = New Dictionary(Of String, List(Of String))
            oDati.editabili = New Dictionary(Of String, String)
            ' These three stay 0 when either end has no cant critical station. The checks then run
            ' with no cant change, and the report shows Raggio=0.
            Dim dVarSopraelevazione As Double = 0
            Dim dVarInsufficienzaSopraelevazione As Double = 0
            Dim dRaggio As Double = 0

            ' Each end is matched to a cant critical station within 0.1 station units. The IsNot
            ' Nothing tests below cover the case where either lookup finds none.
            Dim superelCRSIniziale = m_Alignment.CANTCriticalStaitons.GetCriticalStationAt(oC.StartStation, 0.1)
            Dim superelCRSFinale = m_Alignment.CANTCriticalStaitons.GetCriticalStationAt(oC.EndStation, 0.1)
            ' Both branches compute ΔD and ΔI in the same way. posIF = "i" (case-sensitive) makes
            ' dRaggio the RadiusOut, and any other value makes it the RadiusIn.
            If posIF = "i" Then
                If superelCRSIniziale IsNot Nothing And superelCRSFinale IsNot Nothing Then
                    ' AppliedCANT times 1000 gives mm. For example, 0.160 at the start and 0 at
                    ' the end give ΔD = 160.
                    dVarSopraelevazione = Abs(superelCRSIniziale.AppliedCANT - superelCRSFinale.AppliedCANT) * 1000
                    dRaggio = oC.RadiusOut
                    Dim dSopraelevazione = superelCRSIniziale.AppliedCANT
                    Dim dRaggioTeoricoIniziale = oC.RadiusIn
                    Dim dAlpha1 As Double = 0
                    Dim ih1 As Double = 0
                    ' An infinite radius marks a tangent end. Its deficiency stays 0, because
                    ' 11.8·V²/∞ minus the cant would give the negative of the applied cant.
                    If Not Double.IsInfinity(dRaggioTeoricoIniziale) Then
                        Dim dSopraelevazioneCurva = superelCRSIniziale.AppliedCANT * 1000

                        ' Deficiency at the start is 11.8·Vmax²/R minus the applied cant in mm.
                        ' With Vmax=100, R=500 and 160 mm of cant, this gives 236 − 160 = 76.
                        dAlpha1 = 11.8 * (Vmax ^ 2 / dRaggioTeoricoIniziale) - dSopraelevazioneCurva
                    End If
                    Dim dRaggioTeoricoFinale = oC.RadiusOut
                    Dim dAlpha2 As Double = 0
                    Dim ih2 As Double = 0
                    If Not Double.IsInfinity(dRaggioTeoricoFinale) Then
                        Dim dSopraelevazioneCurva = superelCRSFinale.AppliedCANT * 1000

                        dAlpha2 = 11.8 * (Vmax ^ 2 / dRaggioTeoricoFinale) - dSopraelevazioneCurva
                    End If
                    ' ΔI is the absolute difference of the two end deficiencies. With 76 at one
                    ' end and a tangent (0) at the other, ΔI = 76.
                    dVarInsufficienzaSopraelevazione = Abs(dAlpha1 - dAlpha2)
                End If
            Else
                ' This branch repeats the "i" computation, and only the dRaggio assignment
                ' differs.
                If superelCRSIniziale IsNot Nothing And superelCRSFinale IsNot Nothing Then
                    dVarSopraelevazione = Abs(superelCRSIniziale.AppliedCANT - superelCRSFinale.AppliedCANT) * 1000
                    dRaggio = oC.RadiusIn
                    Dim dSopraelevazione = superelCRSIniziale.AppliedCANT
                    Dim dRaggioTeoricoIniziale = oC.RadiusIn
                    Dim dAlpha1 As Double = 0
                    Dim ih1 As Double = 0
                    If Not Double.IsInfinity(dRaggioTeoricoIniziale) Then
                        Dim dSopraelevazioneCurva = superelCRSIniziale.AppliedCANT * 1000
                        dAlpha1 = 11.8 * (Vmax ^ 2 / dRaggioTeoricoIniziale) - dSopraelevazioneCurva
                    End If
                    Dim dRaggioTeoricoFinale = oC.RadiusOut
                    Dim dAlpha2 As Double = 0
                    Dim ih2 As Double = 0
                    If Not Double.IsInfinity(dRaggioTeoricoFinale) Then
                        Dim dSopraelevazioneCurva = superelCRSFinale.AppliedCANT * 1000
                        dAlpha2 = 11.8 * (Vmax ^ 2 / dRaggioTeoricoFinale) - dSopraelevazioneCurva
                    End If
                    dVarInsufficienzaSopraelevazione = Abs(dAlpha1 - dAlpha2)
                End If
            End If

            writer.WriteLine()
            ' The report header for this element. Length is rounded to 4 decimals and ΔD to whole
            ' mm. The radius printed is the one posIF picked, or 0 when a cant station was
            ' missing.
            writer.WriteLine("ID=" & CStr(pos + 1) & "." & CStr(subentity) & " Curva a raggio variabile, da progressiva " & ScriviProgressiva(oC.StartStation) & " a " & ScriviProgressiva(oC.EndStation) & " [Lunghezza=" & CStr(Math.Round(lunghSpirale, 4)) & "m, Raggio=" & CStr(Math.Round(dRaggio, 4)) & "m, Variazione sopraelevazione=" & Math.Round(dVarSopraelevazione, 0) & "mm]")
            writer.WriteLine("       > VMax = " & CStr(Math.Round(Vmax, 2)) & "Km/h")
            writer.WriteLine("       > VMin = " & CStr(Math.Round(Vmin, 2)) & "Km/h")


            ' Creare nodo padre
            ' The node key, text prefix and Tag all use the 1-based id "pos+1.subentity". The node
            ' starts as OK, and any failed check below switches it to STOP.
            currentNode = nodi.Add(Convert.ToString(pos + 1) & "." & subentity, Convert.ToString(pos + 1) & "." & subentity & " - Curva a raggio variabile")
            currentNode.Tag = (pos + 1).ToString & "." & subentity
            IconaNodo(currentNode, "OK")


            oDati.pos = (pos + 1).ToString & "." & subentity
            oDati.tipo = "Curva a raggio variabile"
            ' progressive stores display strings with the units already appended. Any reader of
            ' m_listaDati that needs numbers has to parse them back.
            oDati.progressive.Add("Iniziale", ScriviProgressiva(oC.StartStation))
            oDati.progressive.Add("Finale", ScriviProgressiva(oC.EndStation))
            oDati.progressive.Add("Vmax", CStr(Math.Round(Vmax, 2)) + "Km/h")
            oDati.progressive.Add("VMin", CStr(Math.Round(Vmin, 2)) + "Km/h")
            oDati.progressive.Add("Lunghezza", CStr(Math.Round(lunghSpirale, 4)) + "m")
            oDati.progressive.Add("Raggio", CStr(Math.Round(dRaggio, 4)) + "m")

            ' Punto iniziale e finale
            ScriviPuntoInizialeFinale(oC.StartPoint, oC.EndPoint, oDati.progressive, writer)

            ' Parametri cinematici
            writer.WriteLine("Parametri Cinematici")

            ' Each kinematic value is stored and written with the same Math.Round call, so the
            ' record and the report always show the same figure.
            oDati.progressive.Add("Variazione sopraelevazione ΔD", CStr(Math.Round(dVarSopraelevazione, 0)) & "mm")
            writer.WriteLine("       > Variazione sopraelevazione ΔD = " & CStr(Math.Round(dVarSopraelevazione, 0)) & "mm")

            oDati.progressive.Add("Variazione dell'insufficienza di sopraelevazione ΔI", CStr(Math.Round(dVarInsufficienzaSopraelevazione, 0)) & "mm")
            writer.WriteLine("       > Variazione dell'insufficienza di sopraelevazione ΔI = " & CStr(Math.Round(dVarInsufficienzaSopraelevazione, 0)) & "mm")

            ' Jerk is ΔI/153 multiplied by Vmax/(3.6·L). With ΔI=76, Vmax=100 and L=80, this gives
            ' 0.4967·100/288 ≈ 0.1725 m/s2.
            Dim dContraccolpo As Double = dVarInsufficienzaSopraelevazione / 153 * Vmax / (3.6 * lunghSpirale)
            oDati.progressive.Add("Contraccolpo Ψ", CStr(Math.Round(dContraccolpo, 4)) & "m/s2")
            writer.WriteLine("       > Contraccolpo Ψ = " & CStr(Math.Round(dContraccolpo, 4)) & "m/s2")

            ' Roll rate is ΔD·Vmax/(5400·L). With ΔD=160, Vmax=100 and L=80, this gives
            ' 16000/432000 ≈ 0.0370 rad/s.
            Dim dRollio As Double = dVarSopraelevazione * Vmax / (5400 * lunghSpirale)
            oDati.progressive.Add("Rollio ω", CStr(Math.Round(dRollio, 4)) & "rad/s")
            writer.WriteLine("       > Rollio ω = " & CStr(Math.Round(dRollio, 4)) & "rad/s")
            ' Lift speed is ΔD·Vmax/(3.6·L). The same numbers give 16000/288 ≈ 55.56, printed as
            ' 56 mm/s.
            Dim dVsollevamento As Double = dVarSopraelevazione * Vmax / (3.6 * lunghSpirale)
            oDati.progressive.Add("Velocità sollevamento", CStr(Math.Round(dVsollevamento, 0)) & "mm/s")
            writer.WriteLine("       > Velocità sollevamento = " & CStr(Math.Round(dVsollevamento, 0)) & "mm/s")
            ' This is the average cant gradient along the element. With the same numbers, 160/80 =
            ' 2 mm/m.
            Dim dPendenzaRaccordo As Double = dVarSopraelevazione / lunghSpirale
            oDati.progressive.Add("Pendenza del raccordo dD/dL", CStr(Math.Round(dPendenzaRaccordo, 0)) & "mm/m")

            writer.WriteLine("       > Pendenza del raccordo dD/dL = " & CStr(Math.Round(dPendenzaRaccordo, 0)) & "mm/m")
            ' This uses the same expression as dVsollevamento, so dD/dt always equals the lift
            ' speed above. There is no direct limit test on it; lennorma1 bounds it through the
            ' length instead.
            Dim dRapVarSopraelevazione As Double = dVarSopraelevazione * Vmax / (3.6 * lunghSpirale)
            oDati.progressive.Add("Rapporto di variazione di sopraelevazione dD/dt", CStr(Math.Round(dRapVarSopraelevazione, 0)) & "mm/s")
            writer.WriteLine("       > Rapporto di variazione di sopraelevazione dD/dt = " & CStr(Math.Round(dRapVarSopraelevazione, 0)) & "mm/s")

            ' dI/dt uses the same scaling as dD/dt. With ΔI=76, Vmax=100 and L=80, this gives
            ' 7600/288 ≈ 26.39, printed as 26 mm/s.
            Dim dRapVarInsufficienza As Double = dVarInsufficienzaSopraelevazione * Vmax / (3.6 * lunghSpirale)
            oDati.progressive.Add("Rapporto di variazione dell'insufficienza di sopraelevazione dI/dt", CStr(Math.Round(dRapVarInsufficienza, 0)) & "mm/s")
            writer.WriteLine("       > Rapporto di variazione dell'insufficienza di sopraelevazione dI/dt = " & CStr(Math.Round(dRapVarInsufficienza, 0)) & "mm/s")
            writer.WriteLine("Verifica Normativa")

            ' Up to and including 200 km/h reads the "v200" entry, and anything faster reads
            ' "v500". The same split is used for dI/dt, roll and jerk.
            Dim MaxRapVarSopraElevazione As Double = 0
            If Vmax <= 200 Then
                MaxRapVarSopraElevazione = leggeXML(NE, "VERIFICAFERROVIARIA", "Rapporto_variazione_sopraelevazione", "v200")
            Else
                MaxRapVarSopraElevazione = leggeXML(NE, "VERIFICAFERROVIARIA", "Rapporto_variazione_sopraelevazione", "v500")
            End If
            ' The limit gradient has no speed band (empty sub-key). It feeds both lennorma2 and
            ' the later gradient-limit check.
            Dim MaxPendenzaRaccordoLimite As Double = leggeXML(NE, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione", "")
            Dim Pendenzadelraccordomax As Double = 0

            ' The recommended gradient uses three bands. Select Case takes the first Case that
            ' matches, so 75 reads "v75", 90 reads "v100" and 120 reads "v500".
            Select Case Vmax
                Case Is <= 75
                    Pendenzadelraccordomax = leggeXML(NE, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione2", "v75")
                Case Is <= 100
                    Pendenzadelraccordomax = leggeXML(NE, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione2", "v100")
                Case Else
                    Pendenzadelraccordomax = leggeXML(NE, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione2", "v500")
            End Select
            Dim RapVarInsSopraElevazione As Double = 0
            If Vmax <= 200 Then
                RapVarInsSopraElevazione = leggeXML(NE, "VERIFICAFERROVIARIA", "Rapporto_variazione_insufficienza_sopraelevazione", "v200")
            Else
                RapVarInsSopraElevazione = leggeXML(NE, "VERIFICAFERROVIARIA", "Rapporto_variazione_insufficienza_sopraelevazione", "v500")
            End If

            ' Only the length is offered as editable. It is formatted with one decimal using the
            ' current culture.
            oDati.editabili.Add("Lunghezza", lunghSpirale.ToString("0.0"))


            ' This is the minimum length that keeps dD/dt within its limit. ^ binds tighter than *
            ' and /, so this is (Vmax·ΔD/3.6)/limit; for example, Vmax=100, ΔD=160 and a limit of
            ' 50 give 88.8889 m. A zero limit makes the power Infinity, so a positive ΔD fails,
            ' and ΔD=0 gives NaN, which fails as well.
            Dim lennorma1 = Vmax * dVarSopraelevazione / 3.6 * MaxRapVarSopraElevazione ^ -1
            If lunghSpirale >= lennorma1 Then
                writer.WriteLine("       > Lunghezza in funzione del rapporto di variazione della sopraelevazione OK (lunghezza maggiore di " & CStr(Math.Round(lennorma1, 4)) & "m)")
                ' Length-check lists hold three items in this order: status "OK"/"KO", the actual
                ' length, and the minimum length.
                oDati.verifiche.Add("Lunghezza in funzione del rapporto di variazione della sopraelevazione", New List(Of String) From {"OK", CStr(Math.Round(lunghSpirale, 4)) + "m", CStr(Math.Round(lennorma1, 4)) + "m"})
            Else
                writer.WriteLine("       > Lunghezza in funzione del rapporto di variazione della sopraelevazione NON verificato (lunghezza minore di " & CStr(Math.Round(lennorma1, 4)) & "m)")
                oDati.verifiche.Add("Lunghezza in funzione del rapporto di variazione della sopraelevazione", New List(Of String) From {"KO", CStr(Math.Round(lunghSpirale, 4)) + "m", CStr(Math.Round(lennorma1, 4)) + "m"})
                IconaNodoErrore(currentNode, "STOP")
            End If

            ' Minimum length for the limit gradient is ΔD/limit. For example, 160/2.25 = 71.1111
            ' m.
            Dim lennorma2 = dVarSopraelevazione * MaxPendenzaRaccordoLimite ^ -1
            If lunghSpirale >= lennorma2 Then
                writer.WriteLine("       > Lunghezza in funzione della pendenza del raccordo (valore limite) OK (lunghezza maggiore di " & CStr(Math.Round(lennorma2, 4)) & "m)")
                oDati.verifiche.Add("Lunghezza in funzione della pendenza del raccordo (valore limite)", New List(Of String) From {"OK", CStr(Math.Round(lunghSpirale, 4)) + "m", CStr(Math.Round(lennorma2, 4)) + "m"})
            Else
                writer.WriteLine("       > Lunghezza in funzione della pendenza del raccordo (valore limite) NON verificato (lunghezza minore di " & CStr(Math.Round(lennorma2, 4)) & "m)")
                oDati.verifiche.Add("Lunghezza in funzione della pendenza del raccordo (valore limite)", New List(Of String) From {"KO", CStr(Math.Round(lunghSpirale, 4)) + "m", CStr(Math.Round(lennorma2, 4)) + "m"})
                IconaNodoErrore(currentNode, "STOP")
            End If

            ' This is the same test using the recommended gradient, which was picked by the three
            ' speed bands above.
            Dim lennorma3 = dVarSopraelevazione * Pendenzadelraccordomax ^ -1
            If lunghSpirale >= lennorma3 Then
                writer.WriteLine("       > Lunghezza in funzione della pendenza del raccordo (valore raccomandato) OK (lunghezza maggiore di " & CStr(Math.Round(lennorma3, 4)) & "m)")
                oDati.verifiche.Add("Lunghezza in funzione della pendenza del raccordo (valore raccomandato)", New List(Of String) From {"OK", CStr(Math.Round(lunghSpirale, 4)) + "m", CStr(Math.Round(lennorma3, 4)) + "m"})
            Else
                writer.WriteLine("       > Lunghezza in funzione della pendenza del raccordo (valore raccomandato) NON verificato (lunghezza minore di " & CStr(Math.Round(lennorma3, 4)) & "m)")
                oDati.verifiche.Add("Lunghezza in funzione della pendenza del raccordo (valore raccomandato)", New List(Of String) From {"KO", CStr(Math.Round(lunghSpirale, 4)) + "m", CStr(Math.Round(lennorma3, 4)) + "m"})
                IconaNodoErrore(currentNode, "STOP")
            End If

            ' This is built like lennorma1, but from ΔI and the dI/dt limit. For example,
            ' 100·76/3.6 divided by the limit.
            Dim lennorma4 = Vmax * dVarInsufficienzaSopraelevazione / 3.6 * RapVarInsSopraElevazione ^ -1
            If lunghSpirale >= lennorma4 Then
                writer.WriteLine("       > Lunghezza in funzione del rapporto di variazione dell'insufficienza di sopraelevazione OK (lunghezza maggiore di " & CStr(Math.Round(lennorma4, 4)) & "m)")
                oDati.verifiche.Add("Lunghezza in funzione del rapporto di variazione dell'insufficienza di sopraelevazione", New List(Of String) From {"OK", CStr(Math.Round(lunghSpirale, 4)) + "m", CStr(Math.Round(lennorma4, 4)) + "m"})
            Else
                writer.WriteLine("       > Lunghezza in funzione del rapporto di variazione dell'insufficienza di sopraelevazione NON verificato (lunghezza minore di " & CStr(Math.Round(lennorma4, 4)) & "m)")
                oDati.verifiche.Add("Lunghezza in funzione del rapporto di variazione dell'insufficienza di sopraelevazione", New List(Of String) From {"KO", CStr(Math.Round(lunghSpirale, 4)) + "m", CStr(Math.Round(lennorma4, 4)) + "m"})
                IconaNodoErrore(currentNode, "STOP")
            End If


            Dim MaxRollio As Double = 0
            If Vmax <= 200 Then
                MaxRollio = leggeXML(NE, "VERIFICAFERROVIARIA", "Rollio", "v200")
            Else
                MaxRollio = leggeXML(NE, "VERIFICAFERROVIARIA", "Rollio", "v500")
            End If
            ' Limit checks pass on equality. Their lists hold four items: status, actual value, an
            ' empty third slot, and the limit, unlike the three-item length lists.
            If dRollio <= MaxRollio Then
                writer.WriteLine("       > Rollio OK (minore di " & CStr(Math.Round(MaxRollio, 4)) & "rad/s)")
                oDati.verifiche.Add("Rollio", New List(Of String) From {"OK", CStr(Math.Round(dRollio, 4)) + "rad/s", "", CStr(Math.Round(MaxRollio, 4)) + "rad/s"})
            Else
                writer.WriteLine("       > Rollio NON verificato (maggiore di " & CStr(Math.Round(MaxRollio, 4)) & "rad/s)")
                oDati.verifiche.Add("Rollio", New List(Of String) From {"KO", CStr(Math.Round(dRollio, 4)) + "rad/s", "", CStr(Math.Round(MaxRollio, 4)) + "rad/s"})
                IconaNodoErrore(currentNode, "STOP")
            End If

            ' The configured limit of the length check above. Math.Round(2.25, 0) prints 2, while
            ' the comparison still uses 2.25.
            Dim MaxPendenzadelraccordo As Double = MaxPendenzaRaccordoLimite
            ' For a positive length and limit, this test is algebraically the same as the
            ' lennorma2 length check, so the two normally pass or fail together.
            If dPendenzaRaccordo <= MaxPendenzadelraccordo Then
                writer.WriteLine("       > Pendenza del raccordo di sopraelevazione - valore limite OK (minore di " & CStr(Math.Round(MaxPendenzadelraccordo, 0)) & "mm/m)")
                oDati.verifiche.Add("Pendenza del raccordo di sopraelevazione - valore limite", New List(Of String) From {"OK", CStr(Math.Round(dPendenzaRaccordo, 0)) + "mm/m", "", CStr(Math.Round(MaxPendenzadelraccordo, 0)) + "mm/m"})
            Else
                writer.WriteLine("       > Pendenza del raccordo di sopraelevazione - valore limite NON verificato (maggiore di " & CStr(Math.Round(MaxPendenzadelraccordo, 0)) & "mm/m)")
                oDati.verifiche.Add("Pendenza del raccordo di sopraelevazione - valore limite", New List(Of String) From {"KO", CStr(Math.Round(dPendenzaRaccordo, 0)) + "mm/m", "", CStr(Math.Round(MaxPendenzadelraccordo, 0)) + "mm/m"})
                IconaNodoErrore(currentNode, "STOP")
            End If
            ' This lookup uses the same keys and bands as Pendenzadelraccordomax, so both
            ' variables hold the same value.
            Dim Pendenzadelraccordomax2 As Double = 0

            Select Case Vmax
                Case Is <= 75
                    Pendenzadelraccordomax2 = leggeXML(NE, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione2", "v75")
                Case Is <= 100
                    Pendenzadelraccordomax2 = leggeXML(NE, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione2", "v100")
                Case Else
                    Pendenzadelraccordomax2 = leggeXML(NE, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione2", "v500")
            End Select
            ' As with the limit gradient, this test matches the lennorma3 length check for a
            ' positive length and limit.
            If dPendenzaRaccordo <= Pendenzadelraccordomax2 Then
                writer.WriteLine("       > Pendenza del raccordo di sopraelevazione - valore raccomandato OK (minore di " & CStr(Math.Round(Pendenzadelraccordomax2, 0)) & "mm/m)")
                oDati.verifiche.Add("Pendenza del raccordo di sopraelevazione - valore raccomandato", New List(Of String) From {"OK", CStr(Math.Round(dPendenzaRaccordo, 0)) + "mm/m", "", CStr(Math.Round(Pendenzadelraccordomax2, 0)) + "mm/m"})
            Else
                writer.WriteLine("       > Pendenza del raccordo di sopraelevazione - valore raccomandato NON verificato (maggiore di " & CStr(Math.Round(Pendenzadelraccordomax2, 0)) & "mm/m)")
                oDati.verifiche.Add("Pendenza del raccordo di sopraelevazione - valore raccomandato", New List(Of String) From {"KO", CStr(Math.Round(dPendenzaRaccordo, 0)) + "mm/m", "", CStr(Math.Round(Pendenzadelraccordomax2, 0)) + "mm/m"})
                IconaNodoErrore(currentNode, "STOP")
            End If

            ' The jerk limit follows the same 200 km/h split as the other speed-banded limits.
            Dim MaxContraccolpo As Double = 0
            If Vmax <= 200 Then
                MaxContraccolpo = leggeXML(NE, "VERIFICAFERROVIARIA", "Contraccolpo", "v200")
            Else
                MaxContraccolpo = leggeXML(NE, "VERIFICAFERROVIARIA", "Contraccolpo", "v500")
            End If
            ' The comparison uses the unrounded jerk. The report and record show it rounded to
            ' four decimals, so a value that prints equal to the limit may still be KO.
            If dContraccolpo <= MaxContraccolpo Then
                writer.WriteLine("       > Contraccolpo Ψ OK (minore di " & CStr(Math.Round(MaxContraccolpo, 4)) & "m/s2)")
                oDati.verifiche.Add("Contraccolpo", New List(Of String) From {"OK", CStr(Math.Round(dContraccolpo, 4)) + "m/s2", "", CStr(Math.Round(MaxContraccolpo, 4)) + "m/s2"})
            Else
                writer.WriteLine("       > Contraccolpo Ψ NON verificato (maggiore di " & CStr(Math.Round(MaxContraccolpo, 4)) & "m/s2)")
                oDati.verifiche.Add("Contraccolpo", New List(Of String) From {"KO", CStr(Math.Round(dContraccolpo, 4)) + "m/s2", "", CStr(Math.Round(MaxContraccolpo, 4)) + "m/s2"})
                IconaNodoErrore(currentNode, "STOP")
            End If
            ' Each call that reaches this point appends exactly one datiEnt, so m_listaDati
            ' follows the order in which the elements were checked.
            m_listaDati.Add(oDati)

        Catch ex As System.Exception
            writer.WriteLine("       > Errore di sistema - " & ex.Message)
            ' An exception thrown before the node is added leaves no tree node for this element,
            ' only the error line in the report.
            If currentNode IsNot Nothing Then IconaNodoErrore(currentNode, "STOP")
        End Try
    End Sub
End Class
