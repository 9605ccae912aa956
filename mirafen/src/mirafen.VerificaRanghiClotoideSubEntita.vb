' Checks one variable-radius spiral of the current alignment against the limits for one selected
' rank, writing a text report, adding a tree node and storing the results. The cant at the
' spiral's start and end critical stations, together with the rank's speed from a comma-separated
' list, gives ΔD, ΔI, jerk, roll, lift rate and slope. Each value is compared with limits read
' through leggeXML under the key returned by ReadObjectXDATA("NE"). The node is added with an OK
' icon and switched to STOP by each failed check. The filled datiEnt record is appended to the
' shared m_listaDati after all checks have run. m_Alignment and nomiRanghi are only read here, and
' nomiRanghi must list ranks in the same order as the speeds in datiT.
Imports System.IO
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Alignment = Autodesk.Civil.DatabaseServices.Alignment
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.DatabaseServices.Styles
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.Civil

Partial Public Class mirafen
    Implements IExtensionApplication

    ''' <summary>
    ''' pos is zero-based and printed as pos + 1, so pos 2 with subentity 3 gives the label "3.3".
    ''' posIF "i" picks RadiusOut as the reported radius; any other value picks RadiusIn. datiT must
    ''' hold at least four comma-separated speeds in km/h, and rangoSel names the one rank whose
    ''' checks are run.
    ''' </summary>
    Private Sub verificaRanghiClotoide(pos As Integer, subentity As Integer, ByVal posIF As String, ByVal oC As Autodesk.Civil.DatabaseServices.AlignmentSubEntitySpiral, ByVal nodi As TreeNodeCollection, ByVal writer As StreamWriter, ByVal datiT As String, ByVal rangoSel As String)
        ' Any exception is written to the report and marks the node STOP, once it exists; no
        ' entry is stored for the rank being checked. A speed or configuration value that CDbl
        ' cannot convert ends the check this way.
        Dim newNode1 As TreeNode = Nothing
        Try
            ' Ottengo il valore della sopraelevazione nelle 2 sezioni : iniziale e finale

            Dim lunghezza As Double = oC.EndStation - oC.StartStation
            Dim rC1 As Double = oC.RadiusIn
            Dim rC2 As Double = oC.RadiusOut
            ' StringSplitOptions.None keeps empty fields, so "80,,90,70" yields an empty second
            ' field, and CDbl rejects it when that speed is read.
            Dim vel() As String = datiT.Split({","c}, StringSplitOptions.None)
            ' This value is the first argument of every leggeXML lookup below, so all limits come
            ' from the configuration it selects.
            Dim NE As String = ReadObjectXDATA("NE")

            ' These stay 0 when either critical station is missing, so the header then prints
            ' Raggio=0m and a cant change of 0mm.
            Dim varSopra As Double = 0
            Dim varInsSopra As Double = 0
            Dim raggio As Double = 0

            ' Critical stations are matched to the spiral's start and end stations within a
            ' tolerance of 0.1. The radius and cant change of the header are taken from them here;
            ' the rank's check below computes the same values again.
            Dim sezioneIniz As CANTCriticalStation = m_Alignment.CANTCriticalStaitons.GetCriticalStationAt(oC.StartStation, 0.1)
            Dim sezioneFin As CANTCriticalStation = m_Alignment.CANTCriticalStaitons.GetCriticalStationAt(oC.EndStation, 0.1)
            ' AppliedCANT is scaled by 1000 into the mm the report prints. For example, cants of 0
            ' and 0.1 give |0 - 0.1| * 1000 = 100 mm.
            If Not sezioneIniz Is Nothing And Not sezioneFin Is Nothing Then varSopra = Math.Abs((sezioneIniz.AppliedCANT - sezioneFin.AppliedCANT)) * 1000 : raggio = If(posIF = "i", oC.RadiusOut, oC.RadiusIn)

            ' The empty line separates this entry from the previous one in the report.
            writer.WriteLine()

            Dim stPt As String
            Dim endPt As String

            writer.WriteLine("ID=" + (pos + 1).ToString + "." + subentity.ToString + " Curva a raggio variabile, da progressiva " + ScriviProgressiva(oC.StartStation) + " a " + ScriviProgressiva(oC.EndStation) + " [Lunghezza=" + Math.Round(lunghezza, 4).ToString + "m, " + "Raggio=" + Math.Round(raggio, 4).ToString + "m, " + "Variazione sopraelevazione=" + Math.Round(varSopra).ToString + "mm]")
            ' The four speeds are printed before the node is created. If datiT has fewer than four
            ' fields, the exception raised here leaves newNode1 Nothing, so the tree gets no node
            ' for this spiral.
            writer.WriteLine("       > A = " + Math.Round(CDbl(vel(0)), 2).ToString + "Km/h")
            writer.WriteLine("       > B = " + Math.Round(CDbl(vel(1)), 2).ToString + "Km/h")
            writer.WriteLine("       > C = " + Math.Round(CDbl(vel(2)), 2).ToString + "Km/h")
            writer.WriteLine("       > P = " + Math.Round(CDbl(vel(3)), 2).ToString + "Km/h")
            ' The key and the Tag are both "pos+1.subentity", while the visible text adds the
            ' element type after " - ".
            newNode1 = nodi.Add(Convert.ToString(pos + 1) + "." + subentity.ToString, Convert.ToString(pos + 1) + "." + subentity.ToString + " - " + "Curva a raggio variabile")
            newNode1.Tag = (pos + 1).ToString + "." + subentity.ToString
            ' The node starts as OK. Nothing later in this method sets OK again, so a single
            ' failed check leaves it at STOP.
            IconaNodo(newNode1, "OK")

            ' Coordinates are rounded to 3 decimals for the report line, and the stored entry
            ' rounds them the same way.
            stPt = "Punto Iniziale = ("
            stPt = stPt + Math.Round(oC.StartPoint.X, 3).ToString + "," + Math.Round(oC.StartPoint.Y, 3).ToString
            stPt = stPt + ")"
            endPt = "Punto Finale = ("
            endPt = endPt + Math.Round(oC.EndPoint.X, 3).ToString + "," + Math.Round(oC.EndPoint.Y, 3).ToString
            endPt = endPt + ")"
            writer.WriteLine("       > " & stPt & ", " & endPt)

            ' index is the position in nomiRanghi and selects the matching speed in vel.
            Dim index As Integer = 0

            ' Only the rank equal to rangoSel is checked, but index advances on every name. So the
            ' speed read from vel(index) is the field at the rank's position in nomiRanghi, and the
            ' two lists must keep the same order.
            For Each sel As String In nomiRanghi
                If sel = rangoSel Then
                    ' A new record is built for each match. If rangoSel appears twice in
                    ' nomiRanghi, two records with the same pos are stored, each using the speed
                    ' at its own position.
                    Dim datoEnt As New datiEnt
                    datoEnt.progressive = New Dictionary(Of String, String)
                    datoEnt.verifiche = New Dictionary(Of String, List(Of String))
                    datoEnt.editabili = New Dictionary(Of String, String)
                    ' The rank name is appended with no separator: pos 2, subentity 3 and rank "A"
                    ' give "3.3A".
                    datoEnt.pos = (pos + 1).ToString + "." + subentity.ToString + sel
                    datoEnt.tipo = "Curva a raggio variabile"
                    datoEnt.progressive.Add("Iniziale", ScriviProgressiva(oC.StartStation))
                    datoEnt.progressive.Add("Finale", ScriviProgressiva(oC.EndStation))
                    ' The rank name is used as a dictionary key beside fixed keys such as
                    ' "Iniziale" and "Lunghezza". A rank with one of those names makes Add throw,
                    ' and the catch below ends the check.
                    datoEnt.progressive.Add(sel, Math.Round(CDbl(vel(index)), 2).ToString + "Km/h")
                    datoEnt.progressive.Add("Lunghezza", Math.Round(lunghezza, 4).ToString + "m")
                    datoEnt.progressive.Add("Raggio", Math.Round(raggio, 4).ToString + "m")

                    datoEnt.progressive.Add("Punto Iniziale", Math.Round(oC.StartPoint.X, 3).ToString + "," + Math.Round(oC.StartPoint.Y, 3).ToString)
                    datoEnt.progressive.Add("Punto Finale", Math.Round(oC.EndPoint.X, 3).ToString + "," + Math.Round(oC.EndPoint.Y, 3).ToString)

                    writer.WriteLine("Rango " + sel)
                    ' The same speed is used in every formula below, either as velModello or by
                    ' reading vel(index) again.
                    Dim velModello As Double = CDbl(vel(index))

                    Dim somInsSopra As Double
                    Dim insufSopra As Double

                    ' Both branches compute ΔD and ΔI the same way and differ only in which radius
                    ' is assigned to raggio. They repeat the header's choice, and raggio has
                    ' already been stored above.
                    If posIF = "i" Then

                        If Not sezioneIniz Is Nothing And Not sezioneFin Is Nothing Then
                            varSopra = Math.Abs((sezioneIniz.AppliedCANT - sezioneFin.AppliedCANT)) * 1000
                            raggio = oC.RadiusOut
                            Dim sopra As Double = sezioneIniz.AppliedCANT
                            Dim r As Double = oC.RadiusIn

                            Dim is1 As Double = 0
                            ' An infinite radius (a spiral leaving a straight) leaves is1 at 0.
                            ' The cant at that end is then not subtracted.
                            If Not Double.IsInfinity(r) Then
                                somInsSopra = sezioneIniz.AppliedCANT * 1000
                                ' The insufficiency at the start is 11.8·v²/r minus the start cant
                                ' in mm. For v = 100 and r = 500, 11.8 * 10000 / 500 = 236, and a
                                ' cant of 100 mm leaves 136.
                                is1 = 11.8 * ((velModello ^ 2) / r) - somInsSopra
                            End If

                            Dim is2 As Double = 0
                            Dim r2 As Double = oC.RadiusOut
                            If Not Double.IsInfinity(r2) Then
                                insufSopra = sezioneFin.AppliedCANT * 1000
                                ' This is the same formula at the end radius. With r = ∞ at the
                                ' start and 136 mm here, ΔI is |0 - 136| = 136 mm.
                                is2 = 11.8 * ((velModello ^ 2) / r2) - insufSopra
                            End If

                            ' Only the magnitude is kept, so a spiral run in either direction
                            ' yields the same ΔI.
                            varInsSopra = Math.Abs(is1 - is2)
                        End If
                    Else

                        ' This branch repeats the computation above. Only raggio is set to
                        ' RadiusIn instead of RadiusOut.
                        If Not sezioneIniz Is Nothing And Not sezioneFin Is Nothing Then
                            varSopra = Math.Abs((sezioneIniz.AppliedCANT - sezioneFin.AppliedCANT)) * 1000


                            raggio = oC.RadiusIn
                            Dim sopra As Double = sezioneIniz.AppliedCANT
                            Dim r As Double = oC.RadiusIn
                            Dim is1 As Double = 0
                            If Not Double.IsInfinity(r) Then
                                somInsSopra = sezioneIniz.AppliedCANT * 1000
                                is1 = 11.8 * ((velModello ^ 2) / r) - somInsSopra
                            End If

                            Dim is2 As Double = 0
                            Dim r2 As Double = oC.RadiusOut
                            If Not Double.IsInfinity(r2) Then
                                insufSopra = sezioneFin.AppliedCANT * 1000
                                is2 = 11.8 * ((velModello ^ 2) / r2) - insufSopra
                            End If
                            varInsSopra = Math.Abs(is1 - is2)
                        End If
                    End If


                    ' Each value is added to the record and printed with the same rounding, so the
                    ' report and the stored entry agree.
                    writer.WriteLine("Parametri Cinematici")
                    datoEnt.progressive.Add("Variazione sopraelevazione ΔD", Math.Round(varSopra, 0).ToString + "mm")
                    writer.WriteLine("       > Variazione sopraelevazione ΔD = " + Math.Round(varSopra, 0).ToString + "mm")
                    datoEnt.progressive.Add("Variazione dell'insufficienza di sopraelevazione ΔI", Math.Round(varInsSopra, 0).ToString + "mm")
                    writer.WriteLine("       > Variazione dell'insufficienza di sopraelevazione ΔI = " + Math.Round(varInsSopra, 0).ToString + "mm")
                    ' Jerk is ΔI/153 times v, divided by 3.6·L. For ΔI = 136, v = 100 and L = 60:
                    ' 136/153 = 0.8889, * 100 = 88.89, / 216 = 0.4115 m/s2.
                    Dim contraccolpo As Double = (varInsSopra / 153) * CDbl(vel(index)) / (3.6 * lunghezza)
                    datoEnt.progressive.Add("Contraccolpo Ψ", Math.Round(contraccolpo, 4).ToString + "m/s2")
                    writer.WriteLine("       > Contraccolpo Ψ = " + Math.Round(contraccolpo, 4).ToString + "m/s2")

                    ' Roll is ΔD·v divided by 5400·L. For ΔD = 100, v = 100 and L = 60: 10000 /
                    ' 324000 = 0.0309 rad/s.
                    Dim rollio As Double = (varSopra * CDbl(vel(index))) / (5400 * lunghezza)
                    datoEnt.progressive.Add("Rollio ω", Math.Round(rollio, 4).ToString + "rad/s")
                    writer.WriteLine("       > Rollio ω = " + Math.Round(rollio, 4).ToString + "rad/s")

                    ' Dividing by 3.6 turns km/h into m/s, so mm times m/s over m gives mm/s. For
                    ' the same numbers: 10000 / 216 = 46.3, printed as 46.
                    Dim velocitaSollev As Double = (varSopra * CDbl(vel(index))) / (3.6 * lunghezza)
                    datoEnt.progressive.Add("Velocità sollevamento", Math.Round(velocitaSollev, 0).ToString + "mm/s")
                    writer.WriteLine("       > Velocità sollevamento = " + Math.Round(velocitaSollev, 0).ToString + "mm/s")

                    ' This is the cant slope in mm per metre. For 100 mm over 60 m it is 1.667,
                    ' which is printed as 2 but compared unrounded below.
                    Dim pendRacc As Double = varSopra / lunghezza
                    datoEnt.progressive.Add("Pendenza del raccordo dD/dL", Math.Round(pendRacc, 0).ToString + "mm/m")
                    writer.WriteLine("       > Pendenza del raccordo dD/dL = " + Math.Round(pendRacc, 0).ToString + "mm/m")

                    ' This uses the same formula as the lift rate above, so the two entries always
                    ' hold equal values.
                    Dim ratioSopra As Double = (varSopra * CDbl(vel(index))) / (3.6 * lunghezza)
                    datoEnt.progressive.Add("Rapporto di variazione di sopraelevazione dD/dt", Math.Round(ratioSopra, 0).ToString + "mm/s")
                    writer.WriteLine("       > Rapporto di variazione di sopraelevazione dD/dt = " + Math.Round(ratioSopra, 0).ToString + "mm/s")

                    ' This uses the lift-rate formula with ΔI in place of ΔD: 136 * 100 / 216 =
                    ' 62.96, printed as 63.
                    Dim ratioInsufSopra As Double = (varInsSopra * CDbl(vel(index))) / (3.6 * lunghezza)
                    datoEnt.progressive.Add("Rapporto di variazione dell'insufficienza di sopraelevazione dI/dt", Math.Round(ratioInsufSopra, 0).ToString + "mm/s")
                    writer.WriteLine("       > Rapporto di variazione dell'insufficienza di sopraelevazione dI/dt = " + Math.Round(ratioInsufSopra, 0).ToString + "mm/s")

                    writer.WriteLine("Verifica Normativa")

                    ' Rank-specific limits are looked up with the rank name. The general slope
                    ' limit uses an empty key, and the recommended slope uses a speed-band key.
                    Dim pendRaccSopr_cambRampLong As Double = CDbl(leggeXML(NE, "VERIFICARANGHI", "Rapporto_variazione_sopraelevazione_ranghi", sel))
                    Dim pendRaccSopr_Limite As Double = CDbl(leggeXML(NE, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione", ""))
                    Dim pendRaccSopr_Raccom As Double = 0

                    ' Speed bands are chosen by upper bound: 75 uses "v75", 75.01 to 100 use
                    ' "v100", and anything above 100 uses "v500".
                    Select Case velModello
                        Case Is <= 75
                            pendRaccSopr_Raccom = CDbl(leggeXML(NE, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione2", "v75"))
                        Case Is <= 100
                            pendRaccSopr_Raccom = CDbl(leggeXML(NE, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione2", "v100"))
                        Case Else
                            pendRaccSopr_Raccom = CDbl(leggeXML(NE, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione2", "v500"))
                    End Select

                    Dim pendRaccIn_cambRampLong As Double = CDbl(leggeXML(NE, "VERIFICARANGHI", "Rapporto_variazione_insufficienza_sopraelevazione_ranghi", sel))

                    ' The editable length is kept with one decimal, so 60.27 is stored as "60.3".
                    datoEnt.editabili.Add("Lunghezza", lunghezza.ToString("0.0"))

                    ' This is the shortest length whose dD/dt stays within the rank's limit. For v
                    ' = 100, ΔD = 100 and a limit of 50: 100 * 100 / 3.6 = 2777.8, / 50 = 55.56 m.
                    ' A limit of 0 makes the threshold Infinity, or NaN when ΔD is also 0, and the
                    ' check fails.
                    Dim lunghezza_cambRampLong As Double = ((velModello * varSopra) / 3.6) * Math.Pow(pendRaccSopr_cambRampLong, -1)
                    ' Length checks pass on equality. The stored list holds the status, the actual
                    ' length and the required length.
                    If lunghezza >= lunghezza_cambRampLong Then
                        writer.WriteLine("       > Lunghezza in funzione del rapporto di variazione della sopraelevazione OK (lunghezza maggiore di " + Math.Round(lunghezza_cambRampLong, 4).ToString + "m)")
                        datoEnt.verifiche.Add("Rapporto di variazione della sopraelevazione (lunghezza)", New List(Of String)({"OK", Math.Round(lunghezza, 4).ToString + "m", Math.Round(lunghezza_cambRampLong, 4).ToString + "m"}))
                    Else
                        writer.WriteLine("       > Lunghezza in funzione del rapporto di variazione della sopraelevazione NON verificato (lunghezza minore di " + Math.Round(lunghezza_cambRampLong, 4).ToString + "m)")
                        datoEnt.verifiche.Add("Rapporto di variazione della sopraelevazione (lunghezza)", New List(Of String)({"KO", Math.Round(lunghezza, 4).ToString + "m", Math.Round(lunghezza_cambRampLong, 4).ToString + "m"}))
                        ' The record still collects this KO, and every later check still runs.
                        IconaNodoErrore(newNode1, "STOP")

                    End If

                    ' The minimum length here is the cant change divided by the slope limit. For
                    ' example, 100 mm over a limit of 2.25 mm/m needs 44.44 m.
                    Dim lunghezza_pendRaccSopr_Limite As Double = (varSopra) * Math.Pow(pendRaccSopr_Limite, -1)
                    If lunghezza >= lunghezza_pendRaccSopr_Limite Then
                        writer.WriteLine("       > Lunghezza in funzione della pendenza del raccordo (valore limite) OK (lunghezza maggiore di " + Math.Round(lunghezza_pendRaccSopr_Limite, 4).ToString + "m)")
                        datoEnt.verifiche.Add("Pendenza del raccordo - valore limite (lunghezza)", New List(Of String)({"OK", Math.Round(lunghezza, 4).ToString + "m", Math.Round(lunghezza_pendRaccSopr_Limite, 4).ToString + "m"}))

                    Else
                        writer.WriteLine("       > Lunghezza in funzione della pendenza del raccordo (valore limite) NON verificato (lunghezza minore di " + Math.Round(lunghezza_pendRaccSopr_Limite, 4).ToString + "m)")
                        datoEnt.verifiche.Add("Pendenza del raccordo - valore limite (lunghezza)", New List(Of String)({"KO", Math.Round(lunghezza, 4).ToString + "m", Math.Round(lunghezza_pendRaccSopr_Limite, 4).ToString + "m"}))
                        IconaNodoErrore(newNode1, "STOP")
                    End If

                    ' This works like the previous check, but the divisor is the recommended slope
                    ' for the speed band chosen above.
                    Dim lunghezza_pendRaccSopr_Raccom As Double = (varSopra) * Math.Pow(pendRaccSopr_Raccom, -1)
                    If lunghezza >= lunghezza_pendRaccSopr_Raccom Then
                        writer.WriteLine("       > Lunghezza in funzione della pendenza del raccordo (valore raccomandato) OK (lunghezza maggiore di " + Math.Round(lunghezza_pendRaccSopr_Raccom, 4).ToString + "m)")
                        datoEnt.verifiche.Add("Pendenza del raccordo - valore raccomandato (lunghezza)", New List(Of String)({"OK", Math.Round(lunghezza, 4).ToString + "m", Math.Round(lunghezza_pendRaccSopr_Raccom, 4).ToString + "m"}))

                    Else
                        writer.WriteLine("       > Lunghezza in funzione della pendenza del raccordo (valore raccomandato) NON verificato (lunghezza minore di " + Math.Round(lunghezza_pendRaccSopr_Raccom, 4).ToString + "m)")
                        datoEnt.verifiche.Add("Pendenza del raccordo - valore raccomandato (lunghezza)", New List(Of String)({"KO", Math.Round(lunghezza, 4).ToString + "m", Math.Round(lunghezza_pendRaccSopr_Raccom, 4).ToString + "m"}))
                        IconaNodoErrore(newNode1, "STOP")
                    End If

                    ' This mirrors the dD/dt length check with ΔI and the rank's insufficiency
                    ' limit. For 136 mm at 100 km/h and a limit of 50: 3777.8 / 50 = 75.56 m.
                    Dim lunghezza_cambRampLongIns As Double = ((velModello * varInsSopra) / 3.6) * Math.Pow(pendRaccIn_cambRampLong, -1)
                    If lunghezza >= lunghezza_cambRampLongIns Then
                        writer.WriteLine("       > Lunghezza in funzione del rapporto di variazione dell'insufficienza di sopraelevazione OK (lunghezza maggiore di " + Math.Round(lunghezza_cambRampLongIns, 4).ToString + "m)")
                        datoEnt.verifiche.Add("Rapporto di variazione dell'insufficienza di sopraelevazione (lunghezza)", New List(Of String)({"OK", Math.Round(lunghezza, 4).ToString + "m", Math.Round(lunghezza_cambRampLongIns, 4).ToString + "m"}))

                    Else
                        writer.WriteLine("       > Lunghezza in funzione del rapporto di variazione dell'insufficienza di sopraelevazione NON verificato (lunghezza minore di " + Math.Round(lunghezza_cambRampLongIns, 4).ToString + "m)")
                        datoEnt.verifiche.Add("Rapporto di variazione dell'insufficienza di sopraelevazione (lunghezza)", New List(Of String)({"KO", Math.Round(lunghezza, 4).ToString + "m", Math.Round(lunghezza_cambRampLongIns, 4).ToString + "m"}))
                        IconaNodoErrore(newNode1, "STOP")
                    End If

                    ' Limit checks pass on equality. Their stored list has four items, with an
                    ' empty third item where the length checks hold the actual length.
                    Dim rollRoad As Double = CDbl(leggeXML(NE, "VERIFICARANGHI", "Rollio_ranghi", sel))
                    If rollio <= rollRoad Then
                        writer.WriteLine("       > Rollio OK (minore di " + Math.Round(rollRoad, 4).ToString + "rad/s)")
                        datoEnt.verifiche.Add("Rollio", New List(Of String)({"OK", Math.Round(rollio, 4).ToString + "rad/s", "", Math.Round(rollRoad, 4).ToString + "rad/s"}))
                    Else
                        writer.WriteLine("       > Rollio NON verificato (maggiore di " + Math.Round(rollRoad, 4).ToString + "rad/s)")
                        datoEnt.verifiche.Add("Rollio", New List(Of String)({"KO", Math.Round(rollio, 4).ToString + "rad/s", "", Math.Round(rollRoad, 4).ToString + "rad/s"}))
                        IconaNodoErrore(newNode1, "STOP")
                    End If

                    ' The configured limit of the length check above. The report rounds it to 0
                    ' decimals and prints 2 for 2.25, while the comparison uses 2.25.
                    Dim pendRaccSopr_LimSolle As Double = pendRaccSopr_Limite
                    ' This compares the unrounded slope: 1.667 passes a limit of 2.25.
                    If pendRacc <= pendRaccSopr_LimSolle Then
                        writer.WriteLine("       > Pendenza del raccordo di sopraelevazione - valore limite OK (minore di " + Math.Round(pendRaccSopr_LimSolle, 0).ToString + "mm/m)")
                        datoEnt.verifiche.Add("Pendenza del raccordo di sopraelevazione - valore limite", New List(Of String)({"OK", Math.Round(pendRacc, 0).ToString + "mm/m", "", Math.Round(pendRaccSopr_LimSolle, 0).ToString + "mm/m"}))

                    Else
                        writer.WriteLine("       > Pendenza del raccordo di sopraelevazione - valore limite NON verificato (maggiore di " + Math.Round(pendRaccSopr_LimSolle, 0).ToString + "mm/m)")
                        datoEnt.verifiche.Add("Pendenza del raccordo di sopraelevazione - valore limite", New List(Of String)({"KO", Math.Round(pendRacc, 0).ToString + "mm/m", "", Math.Round(pendRaccSopr_LimSolle, 0).ToString + "mm/m"}))
                        IconaNodoErrore(newNode1, "STOP")
                    End If


                    Dim valoreRacc As Double = 0


                    ' This repeats the lookup used for pendRaccSopr_Raccom with the same keys and
                    ' bands, so the two recommended values are equal.
                    Select Case velModello
                        Case Is <= 75
                            valoreRacc = CDbl(leggeXML(NE, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione2", "v75"))
                        Case Is <= 100
                            valoreRacc = CDbl(leggeXML(NE, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione2", "v100"))
                        Case Else
                            valoreRacc = CDbl(leggeXML(NE, "VERIFICAFERROVIARIA", "Pendenza_max_raccordo_sopraelevazione2", "v500"))
                    End Select


                    ' The slope is compared directly with the recommended value. The earlier check
                    ' applies the same value as a minimum length.
                    If pendRacc <= valoreRacc Then
                        writer.WriteLine("       > Pendenza del raccordo di sopraelevazione - valore raccomandato OK (minore di " + Math.Round(valoreRacc, 0).ToString + "mm/m)")
                        datoEnt.verifiche.Add("Pendenza del raccordo di sopraelevazione - valore raccomandato", New List(Of String)({"OK", Math.Round(pendRacc, 0).ToString + "mm/m", "", Math.Round(valoreRacc, 0).ToString + "mm/m"}))

                    Else
                        writer.WriteLine("       > Pendenza del raccordo di sopraelevazione - valore raccomandato NON verificato (maggiore di " + Math.Round(valoreRacc, 0).ToString + "mm/m)")
                        datoEnt.verifiche.Add("Pendenza del raccordo di sopraelevazione - valore raccomandato", New List(Of String)({"KO", Math.Round(pendRacc, 0).ToString + "mm/m", "", Math.Round(valoreRacc, 0).ToString + "mm/m"}))
                        IconaNodoErrore(newNode1, "STOP")
                    End If

                    ' The jerk limit is read per rank, like the roll limit. For example, 0.4115
                    ' m/s2 passes a limit of 0.5.
                    Dim contraccoloImpostato As Double = CDbl(leggeXML(NE, "VERIFICARANGHI", "Contraccolpo_ranghi", sel))
                    If contraccolpo <= contraccoloImpostato Then
                        writer.WriteLine("       > Contraccolpo Ψ OK (minore di " + Math.Round(contraccoloImpostato, 4).ToString + "m/s2)")
                        datoEnt.verifiche.Add("Contraccolpo", New List(Of String)({"OK", Math.Round(contraccolpo, 4).ToString + "m/s2", "", Math.Round(contraccoloImpostato, 4).ToString + "m/s2"}))

                    Else
                        writer.WriteLine("       > Contraccolpo Ψ NON verificato (maggiore di " + Math.Round(contraccoloImpostato, 4).ToString + "m/s2)")
                        datoEnt.verifiche.Add("Contraccolpo", New List(Of String)({"KO", Math.Round(contraccolpo, 4).ToString + "m/s2", "", Math.Round(contraccoloImpostato, 4).ToString + "m/s2"}))
                        IconaNodoErrore(newNode1, "STOP")
                    End If

                    ' The record is appended only after every check has run, so an exception
                    ' part-way through discards it.
                    m_listaDati.Add(datoEnt)

                End If
                index = index + 1
            Next

        Catch ex As System.Exception
            ' The message is written as its own report line under the current entry.
            writer.WriteLine("       > Errore di sistema - " & ex.Message)
            If newNode1 IsNot Nothing Then IconaNodoErrore(newNode1, "STOP")
        End Try
    End Sub


End Class
