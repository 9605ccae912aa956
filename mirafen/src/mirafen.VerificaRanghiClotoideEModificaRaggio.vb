' Checks one variable-radius curve (an AlignmentSpiral of m_Alignment) against the limits of a
' selected rank, and edits the radius of horizontal arcs and vertical curves.
' verificaRanghiClotoide reads the cant at the spiral's ends, the speeds in datiT and the limits
' read by leggeXML. It writes a text report to the StreamWriter, adds a tree node whose icon turns
' to STOP on any failed check, and appends one datiEnt to m_listaDati for the matching rank.
' modificaRaggio and modificaRaggioAltimetria locate an alignment or profile entity from a tag or
' id and set its radius inside a committed transaction. They share m_Alignment, m_Profile,
' m_listaDati and nomiRanghi with the rest of the class.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.DatabaseServices.Filters
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.Gis
Imports Autodesk.Aec.Geometry

Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Resources
Imports System.Runtime.InteropServices

Imports System.Windows
Imports System.Windows.Forms

Imports System.IO

Imports Autodesk.Civil
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.DatabaseServices.Styles
Imports Autodesk.AutoCAD.EditorInput

Imports Autodesk.Land


Imports Autodesk.AutoCAD.PlottingServices
Imports Autodesk.AutoCAD.Internal

Imports Autodesk.AutoCAD.DatabaseServices.TextHorizontalMode

Partial Public Class mirafen
    Implements IExtensionApplication

#Region "verificaRanghiCurve"

    ''' <summary>
    ''' Writes the spiral's header to the report and adds a node under nodi. For the one rank of
    ''' nomiRanghi equal to rangoSel, it computes the kinematic values, runs seven pass/fail checks
    ''' and stores the results in m_listaDati. pos is the zero-based entity index and is shown
    ''' one-based. posIF = "i" reports RadiusOut as the radius; any other value reports RadiusIn.
    ''' Every exception is caught and written to the report, so the caller never sees it.
    ''' </summary>
    Private Sub verificaRanghiClotoide(pos As Integer, posIF As String, oC As AlignmentSpiral, nodi As System.Windows.Forms.TreeNodeCollection,
                                       writer As StreamWriter, datiT As String, rangoSel As String)
        ' Declared outside the Try so the Catch can mark the node; it stays Nothing if the failure
        ' happens before the node is created.
        Dim nodo1 As System.Windows.Forms.TreeNode = Nothing
        Try
            ' Spiral length from its stations; it divides every kinematic value below. A zero
            ' length gives Infinity or NaN rather than an exception, and the checks on such values
            ' fail.
            Dim lP As Double = oC.EndStation - oC.StartStation

            Dim Rin As Double = oC.RadiusIn
            Dim Rout As Double = oC.RadiusOut
            ' datiT must hold at least four comma-separated numbers. With fewer, or with
            ' non-numeric text, the exception ends the method in the Catch, which writes it to the
            ' report.
            Dim vel() As String = datiT.Split({","c}, StringSplitOptions.None)

            ' Selects the section (nuovi or esistenti) whose limits leggeXML reads below.
            Dim NE As String = ReadObjectXDATA("NE")

            Dim DeltaD As Double = 0
            Dim Deltai As Double = 0
            Dim Rad As Double = 0

            ' The radius and cant change of the header come from the cant critical stations at the
            ' spiral's ends; the rank's check below computes the same values again.
            Dim CC1 As CANTCriticalStation = m_Alignment.CANTCriticalStaitons.GetCriticalStationAt(oC.StartStation, 0.1)
            Dim CC2 As CANTCriticalStation = m_Alignment.CANTCriticalStaitons.GetCriticalStationAt(oC.EndStation, 0.1)
            ' Example: with posIF = "i", RadiusIn = Infinity and RadiusOut = 1000, the header
            ' shows Raggio = 1000. With no station found at either end, the header shows 0 m and 0
            ' mm.
            If CC1 IsNot Nothing And CC2 IsNot Nothing Then DeltaD = Math.Abs(CC1.AppliedCANT - CC2.AppliedCANT) * 1000 : Rad = If(posIF = "i", oC.RadiusOut, oC.RadiusIn)

            writer.WriteLine()
            ' The ID is one-based: pos = 2 prints ID=3.
            writer.WriteLine("ID=" & (pos + 1).ToString &
                             " Curva a raggio variabile, da progressiva " & ScriviProgressiva(oC.StartStation) & " a " & ScriviProgressiva(oC.EndStation) &
                             " [Lunghezza=" & Math.Round(lP, 4).ToString & "m, Raggio=" & Math.Round(Rad, 4).ToString &
                             "m, Variazione sopraelevazione=" & Math.Round(DeltaD, 0).ToString & "mm]")
            ' The header always prints the first four speeds with fixed labels, whatever rangoSel
            ' is. CDbl parses with the current culture, so the decimal separator in datiT must
            ' match it.
            writer.WriteLine("       > A = " & Math.Round(CDbl(vel(0)), 2).ToString & "Km/h")
            writer.WriteLine("       > B = " & Math.Round(CDbl(vel(1)), 2).ToString & "Km/h")
            writer.WriteLine("       > C = " & Math.Round(CDbl(vel(2)), 2).ToString & "Km/h")
            writer.WriteLine("       > P = " & Math.Round(CDbl(vel(3)), 2).ToString & "Km/h")

            ' The node's key, text prefix and Tag all use the same one-based ID.
            nodo1 = nodi.Add((pos + 1).ToString, (pos + 1).ToString & " - Curva a raggio variabile")
            nodo1.Tag = (pos + 1).ToString
            ' The node starts as OK. Each failed check below sets STOP, and nothing in this method
            ' sets it back to OK.
            IconaNodo(nodo1, "OK")

            Dim stPt, endPt As String
            ' Coordinates are rounded to three decimals for the report only. The datiEnt entries
            ' below round them again separately.
            stPt = "Punto Iniziale = (" & Math.Round(oC.StartPoint.X, 3).ToString & "," & Math.Round(oC.StartPoint.Y, 3).ToString & ")"
            endPt = "Punto Finale = (" & Math.Round(oC.EndPoint.X, 3).ToString & "," & Math.Round(oC.EndPoint.Y, 3).ToString & ")"
            writer.WriteLine("       > " & stPt & ", " & endPt)


            Dim indice As Integer = 0
            ' indice counts every rank, not only the matching one, so vel(indice) is the
            ' speed at the same position as the rank in nomiRanghi. The order of datiT must match
            ' the order of nomiRanghi.
            For Each nomerango In nomiRanghi
                ' Only the matching rank is computed; the others only advance indice. If rangoSel
                ' matches no name, only the header and the node are produced and nothing is added
                ' to m_listaDati.
                If nomerango = rangoSel Then

                    ' Each rank result gets fresh dictionaries. progressive holds the displayed
                    ' values, verifiche the checks and editabili the values the user may change.
                    Dim SingoloEL As New datiEnt With {
                        .progressive = New Dictionary(Of String, String),
                        .verifiche = New Dictionary(Of String, List(Of String)),
                        .editabili = New Dictionary(Of String, String)
                    }

                    ' The key joins the ID and the rank name, e.g. ID 3 and rank "B" give "3B".
                    SingoloEL.pos = (pos + 1).ToString & nomerango
                    SingoloEL.tipo = "Curva a raggio variabile"

                    SingoloEL.progressive.Add("Iniziale", ScriviProgressiva(oC.StartStation))
                    SingoloEL.progressive.Add("Finale", ScriviProgressiva(oC.EndStation))
                    ' The rank's speed is stored under the rank's own name as its key.
                    SingoloEL.progressive.Add(nomerango, Math.Round(CDbl(vel(indice)), 2).ToString & "Km/h")
                    SingoloEL.progressive.Add("Lunghezza", Math.Round(lP, 4).ToString & "m")
                    SingoloEL.progressive.Add("Raggio", Math.Round(Rad, 4).ToString & "m")
                    SingoloEL.progressive.Add("Punto Iniziale", Math.Round(oC.StartPoint.X, 3).ToString & "," & Math.Round(oC.StartPoint.Y, 3).ToString)
                    SingoloEL.progressive.Add("Punto Finale", Math.Round(oC.EndPoint.X, 3).ToString & "," & Math.Round(oC.EndPoint.Y, 3).ToString)

                    writer.WriteLine("Rango " & nomerango)
                    'PARAMETRI CINEMATICI
                    Dim V As Double = CDbl(vel(indice))
                    ' If either end has no cant critical station within 0.1, DeltaD and Deltai
                    ' stay 0, every required length below is 0 and the length checks pass.
                    ' Both branches compute Deltai the same way, with RadiusIn at the start and
                    ' RadiusOut at the end. posIF only picks which radius is reported as Rad.
                    If posIF = "i" Then
                        If CC1 IsNot Nothing And CC2 IsNot Nothing Then
                            DeltaD = Math.Abs(CC1.AppliedCANT - CC2.AppliedCANT) * 1000
                            Rad = oC.RadiusOut
                            Dim newC As Double = CC1.AppliedCANT
                            Dim odR As Double = oC.RadiusIn
                            Dim odI As Double = 0
                            ' An infinite radius (a straight end) leaves this end's value at 0,
                            ' and its cant is not subtracted.
                            If Not Double.IsInfinity(odR) Then
                                Dim valorejC As Double = CC1.AppliedCANT * 1000
                                ' Example: V = 100, R = 1000 and AppliedCANT = 0.1 give 11.8 ×
                                ' 10000 / 1000 − 100 = 118 − 100 = 18 mm.
                                odI = 11.8 * (V ^ 2 / odR) - valorejC
                            End If

                            Dim nwR As Double = oC.RadiusOut
                            Dim ndI As Double = 0
                            If Not Double.IsInfinity(nwR) Then
                                Dim valore2jC As Double = CC2.AppliedCANT * 1000
                                ndI = 11.8 * (V ^ 2 / nwR) - valore2jC
                            End If

                            ' Example: a straight start (0) and an end value of 18 give ΔI = 18
                            ' mm. Only the size of the change counts, not its sign.
                            Deltai = Math.Abs(odI - ndI)
                        End If
                    Else
                        If CC1 IsNot Nothing And CC2 IsNot Nothing Then
                            DeltaD = Math.Abs(CC1.AppliedCANT - CC2.AppliedCANT) * 1000
                            Rad = oC.RadiusIn
                            Dim newC As Double = CC1.AppliedCANT
                            Dim odR As Double = oC.RadiusIn
                            Dim odI As Double = 0
                            If Not Double.IsInfinity(odR) Then
                                Dim valorejC As Double = CC1.AppliedCANT * 1000
                                odI = 11.8 * (V ^ 2 / odR) - valorejC
                            End If

                            Dim nwR As Double = oC.RadiusOut
                            Dim ndI As Double = 0
                            If Not Double.IsInfinity(nwR) Then
                                Dim valore2jC As Double = CC2.AppliedCANT * 1000
                                ndI = 11.8 * (V ^ 2 / nwR) - valore2jC
                            End If

                            Deltai = Math.Abs(odI - ndI)
                        End If
                    End If
                    writer.WriteLine("Parametri Cinematici")

                    SingoloEL.progressive.Add("Variazione sopraelevazione ΔD", Math.Round(DeltaD, 0).ToString & "mm")
                    writer.WriteLine("       > Variazione sopraelevazione ΔD = " & Math.Round(DeltaD, 0).ToString & "mm")
                    SingoloEL.progressive.Add("Variazione dell'insufficienza di sopraelevazione ΔI", Math.Round(Deltai, 0).ToString & "mm")
                    writer.WriteLine("       > Variazione dell'insufficienza di sopraelevazione ΔI = " & Math.Round(Deltai, 0).ToString & "mm")

                    ' Example: ΔI = 18, V = 100, lP = 50 give (18 / 153) × 100 / 180 ≈ 0.0654
                    ' m/s2.
                    Dim contraccolpo As Double = (Deltai / 153) * V / (3.6 * lP)
                    SingoloEL.progressive.Add("Contraccolpo Ψ", Math.Round(contraccolpo, 4).ToString & "m/s2")
                    writer.WriteLine("       > Contraccolpo Ψ = " & Math.Round(contraccolpo, 4).ToString & "m/s2")

                    ' Example: ΔD = 100, V = 100, lP = 50 give 10000 / 270000 ≈ 0.037 rad/s.
                    Dim Rollio As Double = (DeltaD * V) / (5400 * lP)
                    SingoloEL.progressive.Add("Rollio ω", Math.Round(Rollio, 4).ToString & "rad/s")
                    writer.WriteLine("       > Rollio ω = " & Math.Round(Rollio, 4).ToString & "rad/s")

                    ' V / 3.6 turns km/h into m/s. Example: ΔD = 100, V = 100, lP = 50 give 10000
                    ' / 180 ≈ 56 mm/s.
                    Dim velSoll As Double = (DeltaD * V) / (3.6 * lP)
                    SingoloEL.progressive.Add("Velocità sollevamento", Math.Round(velSoll, 0).ToString & "mm/s")
                    writer.WriteLine("       > Velocità sollevamento = " & Math.Round(velSoll, 0).ToString & "mm/s")

                    ' Example: ΔD = 100 over lP = 50 gives 2 mm/m, reported rounded to whole mm/m.
                    Dim Pendenza As Double = DeltaD / lP
                    SingoloEL.progressive.Add("Pendenza del raccordo dD/dL", Math.Round(Pendenza, 0).ToString & "mm/m")
                    writer.WriteLine("       > Pendenza del raccordo dD/dL = " & Math.Round(Pendenza, 0).ToString & "mm/m")

                    ' Same formula as velSoll, so both rows always show the same number.
                    Dim rapVS As Double = (DeltaD * V) / (3.6 * lP)
                    SingoloEL.progressive.Add("Rapporto di variazione di sopraelevazione dD/dt", Math.Round(rapVS, 0).ToString & "mm/s")
                    writer.WriteLine("       > Rapporto di variazione di sopraelevazione dD/dt = " & Math.Round(rapVS, 0).ToString & "mm/s")

                    ' Example: ΔI = 18, V = 100, lP = 50 give 1800 / 180 = 10 mm/s.
                    Dim rapVIS As Double = (Deltai * V) / (3.6 * lP)
                    SingoloEL.progressive.Add("Rapporto di variazione dell'insufficienza di sopraelevazione dI/dt", Math.Round(rapVIS, 0).ToString & "mm/s")
                    writer.WriteLine("       > Rapporto di variazione dell'insufficienza di sopraelevazione dI/dt = " & Math.Round(rapVIS, 0).ToString & "mm/s")

                    'VERIFICHE NORMATIVE
                    writer.WriteLine("Verifica Normativa")

                    ' Per-rank limit from the settings. A missing or non-numeric value makes CDbl
                    ' throw, which ends the method in the Catch before this rank's datiEnt is
                    ' stored.
                    Dim rapVarLunDD As Double = CDbl(leggeXML(NE, "VERIFICARANGHI", "Rapporto_variazione_sopraelevazione_ranghi", nomerango))
                    ' This limit is a single value for all ranks and speeds.
                    Dim pendenzaMaxSoprRacc As Double = CDbl(leggeXML(NE, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione", ""))
                    Dim pendenzaMaxSoprRacc2 As Double = 0
                    ' Speed bands: V ≤ 75 reads key v75, 75 < V ≤ 100 reads v100, and anything
                    ' faster reads v500. Example: V = 90 uses v100.
                    Select Case V
                        Case <= 75 : pendenzaMaxSoprRacc2 = CDbl(leggeXML(NE, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione2", "v75"))
                        Case <= 100 : pendenzaMaxSoprRacc2 = CDbl(leggeXML(NE, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione2", "v100"))
                        Case Else : pendenzaMaxSoprRacc2 = CDbl(leggeXML(NE, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione2", "v500"))
                    End Select

                    Dim RapVarInsufSop As Double = CDbl(leggeXML(NE, "VERIFICARANGHI", "Rapporto_variazione_insufficienza_sopraelevazione_ranghi", nomerango))
                    ' The length is offered for editing with one decimal, e.g. 50.04 becomes
                    ' "50.0" (the separator follows the current culture).
                    SingoloEL.editabili.Add("Lunghezza", lP.ToString("0.0"))

                    ' ^ binds tighter than * and /, so this is (V × ΔD / 3.6) / limit. Example: V
                    ' = 100, ΔD = 100, limit 50 give 2777.8 / 50 ≈ 55.56 m, so lP = 50 fails.
                    Dim lunghRapVar As Double = V * DeltaD / 3.6 * rapVarLunDD ^ (-1)
                    If lP >= lunghRapVar Then
                        writer.WriteLine("       > Lunghezza in funzione del rapporto di variazione della sopraelevazione OK (lunghezza maggiore di " & Math.Round(lunghRapVar, 4).ToString & "m)")
                        ' Length checks store three entries: status, actual length and required
                        ' length.
                        SingoloEL.verifiche.Add("Rapporto di variazione della sopraelevazione (lunghezza)", New List(Of String) From {"OK", Math.Round(lP, 4).ToString & "m", Math.Round(lunghRapVar, 4).ToString & "m"})
                    Else
                        writer.WriteLine("       > Lunghezza in funzione del rapporto di variazione della sopraelevazione NON verificato (lunghezza minore di " & Math.Round(lunghRapVar, 4).ToString & "m)")
                        SingoloEL.verifiche.Add("Rapporto di variazione della sopraelevazione (lunghezza)", New List(Of String) From {"KO", Math.Round(lP, 4).ToString & "m", Math.Round(lunghRapVar, 4).ToString & "m"})
                        ' A failure marks the node, but the remaining checks still run, so every
                        ' check gets its row in verifiche.
                        IconaNodoErrore(nodo1, "STOP")
                    End If

                    ' Example: ΔD = 100 with a limit of 2.25 mm/m requires 44.44 m. A zero limit
                    ' makes the required length infinite, so the check fails.
                    Dim lunghRacc1 As Double = DeltaD * pendenzaMaxSoprRacc ^ (-1)
                    If lP >= lunghRacc1 Then
                        writer.WriteLine("       > Lunghezza in funzione della pendenza del raccordo (valore limite) OK (lunghezza maggiore di " & Math.Round(lunghRacc1, 4).ToString & "m)")
                        SingoloEL.verifiche.Add("Pendenza del raccordo - valore limite (lunghezza)", New List(Of String) From {"OK", Math.Round(lP, 4).ToString & "m", Math.Round(lunghRacc1, 4).ToString & "m"})
                    Else
                        writer.WriteLine("       > Lunghezza in funzione della pendenza del raccordo (valore limite) NON verificato (lunghezza minore di " & Math.Round(lunghRacc1, 4).ToString & "m)")
                        SingoloEL.verifiche.Add("Pendenza del raccordo - valore limite (lunghezza)", New List(Of String) From {"KO", Math.Round(lP, 4).ToString & "m", Math.Round(lunghRacc1, 4).ToString & "m"})
                        IconaNodoErrore(nodo1, "STOP")
                    End If

                    ' Same rule as above, but with the speed-band limit chosen by the Select Case.
                    Dim lunghRacc2 As Double = DeltaD * pendenzaMaxSoprRacc2 ^ (-1)
                    If lP >= lunghRacc2 Then
                        writer.WriteLine("       > Lunghezza in funzione della pendenza del raccordo (valore raccomandato) OK (lunghezza maggiore di " & Math.Round(lunghRacc2, 4).ToString & "m)")
                        SingoloEL.verifiche.Add("Pendenza del raccordo - valore raccomandato (lunghezza)", New List(Of String) From {"OK", Math.Round(lP, 4).ToString & "m", Math.Round(lunghRacc2, 4).ToString & "m"})
                    Else
                        writer.WriteLine("       > Lunghezza in funzione della pendenza del raccordo (valore raccomandato) NON verificato (lunghezza minore di " & Math.Round(lunghRacc2, 4).ToString & "m)")
                        SingoloEL.verifiche.Add("Pendenza del raccordo - valore raccomandato (lunghezza)", New List(Of String) From {"KO", Math.Round(lP, 4).ToString & "m", Math.Round(lunghRacc2, 4).ToString & "m"})
                        IconaNodoErrore(nodo1, "STOP")
                    End If

                    ' Example: V = 100, ΔI = 18 and a limit of 30 require (1800 / 3.6) / 30 ≈
                    ' 16.67 m.
                    Dim lunghRapVarInsSop As Double = V * Deltai / 3.6 * RapVarInsufSop ^ (-1)
                    If lP >= lunghRapVarInsSop Then
                        writer.WriteLine("       > Lunghezza in funzione del rapporto di variazione dell'insufficienza di sopraelevazione OK (lunghezza maggiore di " & Math.Round(lunghRapVarInsSop, 4).ToString & "m)")
                        SingoloEL.verifiche.Add("Rapporto di variazione dell'insufficienza di sopraelevazione (lunghezza)", New List(Of String) From {"OK", Math.Round(lP, 4).ToString & "m", Math.Round(lunghRapVarInsSop, 4).ToString & "m"})
                    Else
                        writer.WriteLine("       > Lunghezza in funzione del rapporto di variazione dell'insufficienza di sopraelevazione NON verificato (lunghezza minore di " & Math.Round(lunghRapVarInsSop, 4).ToString & "m)")
                        SingoloEL.verifiche.Add("Rapporto di variazione dell'insufficienza di sopraelevazione (lunghezza)", New List(Of String) From {"KO", Math.Round(lP, 4).ToString & "m", Math.Round(lunghRapVarInsSop, 4).ToString & "m"})
                        IconaNodoErrore(nodo1, "STOP")
                    End If

                    Dim rollVerif As Double = CDbl(leggeXML(NE, "VERIFICARANGHI", "Rollio_ranghi", nomerango))
                    ' Every limit comparison in this method is inclusive: a value equal to the
                    ' limit passes.
                    If Rollio <= rollVerif Then
                        writer.WriteLine("       > Rollio OK (minore di " & Math.Round(rollVerif, 4).ToString & "rad/s)")
                        ' Value checks store four entries: status, computed value, an empty slot
                        ' and the limit.
                        SingoloEL.verifiche.Add("Rollio", New List(Of String) From {"OK", Math.Round(Rollio, 4).ToString & "rad/s", "", Math.Round(rollVerif, 4).ToString & "rad/s"})
                    Else
                        writer.WriteLine("       > Rollio NON verificato (maggiore di " & Math.Round(rollVerif, 4).ToString & "rad/s)")
                        SingoloEL.verifiche.Add("Rollio", New List(Of String) From {"KO", Math.Round(Rollio, 4).ToString & "rad/s", "", Math.Round(rollVerif, 4).ToString & "rad/s"})
                        IconaNodoErrore(nodo1, "STOP")
                    End If

                    ' The settings' limit of the length check above. It is printed rounded to
                    ' whole mm/m, so the report shows 2 for 2.25 while the test uses 2.25.
                    Dim pendRaccVerif As Double = pendenzaMaxSoprRacc
                    If Pendenza <= pendRaccVerif Then
                        writer.WriteLine("       > Pendenza del raccordo di sopraelevazione - valore limite OK (minore di " & Math.Round(pendRaccVerif, 0).ToString & "mm/m)")
                        SingoloEL.verifiche.Add("Pendenza del raccordo di sopraelevazione - valore limite", New List(Of String) From {"OK", Math.Round(Pendenza, 0).ToString & "mm/m", "", Math.Round(pendRaccVerif, 0).ToString & "mm/m"})
                    Else
                        writer.WriteLine("       > Pendenza del raccordo di sopraelevazione - valore limite NON verificato (maggiore di " & Math.Round(pendRaccVerif, 0).ToString & "mm/m)")
                        SingoloEL.verifiche.Add("Pendenza del raccordo di sopraelevazione - valore limite", New List(Of String) From {"KO", Math.Round(Pendenza, 0).ToString & "mm/m", "", Math.Round(pendRaccVerif, 0).ToString & "mm/m"})
                        IconaNodoErrore(nodo1, "STOP")
                    End If

                    ' Reads the same band key as pendenzaMaxSoprRacc2 again, so both
                    ' recommended-value checks use the same limit.
                    Dim pendRaccVerif2 As Double = 0
                    Select Case V
                        Case <= 75 : pendRaccVerif2 = CDbl(leggeXML(NE, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione2", "v75"))
                        Case <= 100 : pendRaccVerif2 = CDbl(leggeXML(NE, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione2", "v100"))
                        Case Else : pendRaccVerif2 = CDbl(leggeXML(NE, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione2", "v500"))
                    End Select

                    If Pendenza <= pendRaccVerif2 Then
                        writer.WriteLine("       > Pendenza del raccordo di sopraelevazione - valore raccomandato OK (minore di " & Math.Round(pendRaccVerif2, 0).ToString & "mm/m)")
                        SingoloEL.verifiche.Add("Pendenza del raccordo di sopraelevazione - valore raccomandato", New List(Of String) From {"OK", Math.Round(Pendenza, 0).ToString & "mm/m", "", Math.Round(pendRaccVerif2, 0).ToString & "mm/m"})
                    Else
                        writer.WriteLine("       > Pendenza del raccordo di sopraelevazione - valore raccomandato NON verificato (maggiore di " & Math.Round(pendRaccVerif2, 0).ToString & "mm/m)")
                        SingoloEL.verifiche.Add("Pendenza del raccordo di sopraelevazione - valore raccomandato", New List(Of String) From {"KO", Math.Round(Pendenza, 0).ToString & "mm/m", "", Math.Round(pendRaccVerif2, 0).ToString & "mm/m"})
                        IconaNodoErrore(nodo1, "STOP")
                    End If

                    ' Per-rank jerk limit; it is compared with the unrounded contraccolpo.
                    Dim contVerif As Double = CDbl(leggeXML(NE, "VERIFICARANGHI", "Contraccolpo_ranghi", nomerango))
                    If contraccolpo <= contVerif Then
                        writer.WriteLine("       > Contraccolpo Ψ OK (minore di " & Math.Round(contVerif, 4).ToString & "m/s2)")
                        SingoloEL.verifiche.Add("Contraccolpo", New List(Of String) From {"OK", Math.Round(contraccolpo, 4).ToString & "m/s2", "", Math.Round(contVerif, 4).ToString & "m/s2"})
                    Else
                        writer.WriteLine("       > Contraccolpo Ψ NON verificato (maggiore di " & Math.Round(contVerif, 4).ToString & "m/s2)")
                        SingoloEL.verifiche.Add("Contraccolpo", New List(Of String) From {"KO", Math.Round(contraccolpo, 4).ToString & "m/s2", "", Math.Round(contVerif, 4).ToString & "m/s2"})
                        IconaNodoErrore(nodo1, "STOP")
                    End If

                    ' The result is stored only after every check has run. An exception earlier in
                    ' this rank leaves m_listaDati unchanged.
                    m_listaDati.Add(SingoloEL)
                End If

                ' Advances for every name, matched or not, so the speed index stays aligned.
                indice += 1
            Next

        Catch ex As System.Exception
            ' Only the message goes to the report. Report lines written before the failure remain,
            ' so a rank section may be left incomplete.
            writer.WriteLine("       > Errore di sistema - " & ex.Message)
            ' The node is marked only if it was already created.
            If nodo1 IsNot Nothing Then IconaNodoErrore(nodo1, "STOP")
        End Try
    End Sub

#End Region

#Region "Modifica raggio"

    ''' <summary>
    ''' Sets a new radius on a horizontal arc found from a tree tag. The tag is either "N" (the N-th
    ''' alignment entity, one-based) or "N.M" (its M-th sub-entity), where M may carry the letters
    ''' A, B, C or P. An empty, zero or negative nRaggio changes nothing. Every failure shows the
    ''' same message box.
    ''' </summary>
    Public Sub modificaRaggio(oTag As String, nRaggio As String)

        Try
            Dim FirstTag As String
            ' Only a dot after the first character counts as a separator. Example: "3.2B" gives
            ' FirstTag "3". "3" has no dot, so FirstTag is "3" and SecondTag is empty.
            If oTag.IndexOf(".") > 0 Then FirstTag = oTag.Split({"."c}, StringSplitOptions.None).First Else FirstTag = oTag
            Dim SecondTag As String
            If oTag.IndexOf(".") > 0 Then SecondTag = oTag.Split({"."c}, StringSplitOptions.None).Last Else SecondTag = ""
            ' Removes those letters so only the sub-entity number is left, e.g. "2B" becomes "2".
            SecondTag = SecondTag.Replace("A", "").Replace("B", "").Replace("C", "").Replace("P", "")

            ' GetEntityByOrder is zero-based, so tag "3" selects the third entity. A non-numeric
            ' FirstTag makes CInt throw, which leads to the message box.
            Dim entita As Autodesk.Civil.DatabaseServices.AlignmentEntity = m_Alignment.Entities.GetEntityByOrder(CInt(FirstTag) - 1)
            Dim subArco As AlignmentSubEntityArc = Nothing
            Dim arco As AlignmentArc = Nothing
            ' The conversion to an arc type happens at run time. An entity or sub-entity that is
            ' not an arc throws before anything is edited.
            If SecondTag <> "" Then subArco = entita.Item(CInt(SecondTag) - 1) Else arco = entita


            ' AndAlso keeps CDbl from parsing an empty string. Text that is not a number still
            ' throws and shows the message.
            If nRaggio <> "" AndAlso CDbl(nRaggio) > 0 Then
                Dim docEd = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
                ' The edit runs inside a transaction of the active document's database, which is
                ' committed right after the assignment.
                Using oT = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction
                    ' Which object is edited follows the same SecondTag test that chose it above,
                    ' so the other variable, still Nothing, is never used.
                    If SecondTag <> "" Then subArco.Radius = CDbl(nRaggio) Else arco.Radius = CDbl(nRaggio)
                    oT.Commit()
                End Using
            End If

        Catch ex As System.Exception
            ' The exception text is discarded; the user sees only this fixed message.
            MsgBox("Soluzione impossibile", MsgBoxStyle.Exclamation, "Verifica normativa")
        End Try


    End Sub

    ''' <summary>
    ''' Sets the curvature of a vertical curve in m_Profile, found by its entity id. The value is
    ''' applied as a radius for circular and symmetric-parabola curves, and as K = nRaggio / 100 for
    ''' asymmetric parabolas. An empty, zero or negative nRaggio changes nothing.
    ''' </summary>
    Public Sub modificaRaggioAltimetria(eTag As UInt32, nRaggio As String)

        Try
            ' An id with no matching entity, or a failing lookup, ends in the Catch and its
            ' message box.
            Dim entita As Autodesk.Civil.DatabaseServices.ProfileEntity = m_Profile.Entities.EntityAtId(eTag)

            If nRaggio <> "" AndAlso CDbl(nRaggio) > 0 Then
                Dim docEd = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
                Using oT = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction

                    ' Any other entity type is left unchanged, but the transaction is still
                    ' committed.
                    If entita.EntityType = ProfileEntityType.Circular Then
                        CType(entita, ProfileCircular).Radius = CDbl(nRaggio)
                    ElseIf entita.EntityType = ProfileEntityType.ParabolaAsymmetric Then
                        ' Example: nRaggio = "5000" sets K = 50.
                        CType(entita, ProfileParabolaAsymmetric).K = CDbl(nRaggio) / 100
                    ElseIf entita.EntityType = ProfileEntityType.ParabolaSymmetric Then
                        CType(entita, ProfileParabolaSymmetric).Radius = CDbl(nRaggio)
                    End If
                    ' Commits whichever branch ran; the Using block then disposes the transaction.
                    oT.Commit()
                End Using
            End If

        Catch ex As System.Exception
            ' As in modificaRaggio, every failure, including a non-numeric nRaggio, shows only
            ' this message.
            MsgBox("Soluzione impossibile", MsgBoxStyle.Exclamation, "Verifica normativa")
        End Try

    End Sub


#End Region

End Class
