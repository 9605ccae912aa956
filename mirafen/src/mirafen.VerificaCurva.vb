' Checks one circular arc of a Civil 3D alignment against rail design limits and reports the
' outcome in three places: lines written to a StreamWriter report, a TreeNode added to the given
' collection, and a datiEnt record appended to m_listaDati. Limits come from ReadObjectXDATA and
' from leggeXML keyed by the NE value. The cant comes from the CANT critical station of
' m_Alignment at the arc start. Each check writes an OK or KO line, adds an entry to the record's
' verifiche dictionary and, on failure, passes the node to IconaNodoErrore with "STOP", so a
' single failed check is enough to flag the node.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Civil.DatabaseServices
Imports acApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.Geometry
Imports System.IO

Imports Autodesk.Civil.Runtime
Imports Autodesk.Civil.ApplicationServices

Imports System.Math
Imports Autodesk.AutoCAD.EditorInput

Partial Public Class mirafen
    Implements IExtensionApplication


    ''' <summary>
    ''' pos is zero-based: the ID in the report, the node key, the node Tag and the record's pos all
    ''' use pos + 1. Vmax and Vmin are in km/h and drive every kinematic formula below.
    ''' </summary>
    Private Sub verificaCurva(pos As Integer, oC As AlignmentArc, nodi As TreeNodeCollection, writer As StreamWriter, Vmax As Double, Vmin As Double)
        Dim nodoCurva As TreeNode = Nothing
        Try
            ' The length is measured along the alignment as the difference between the end and
            ' start stations, not as a chord.
            Dim lunghezza As Double = oC.EndStation - oC.StartStation

            Dim raggio As Double = oC.Radius
            ' The NE value and the Imax, Emax and Dmax limits come from the drawing's
            ' XDATA. Imax, Emax and Dmax are converted from String to Double when assigned, so a
            ' non-numeric value throws and ends this curve's check.
            Dim NE As String = ReadObjectXDATA("NE")
            Dim Imax As Double = ReadObjectXDATA("Imax")
            Dim Emax As Double = ReadObjectXDATA("Emax")
            Dim Dmax As Double = ReadObjectXDATA("Dmax")
            Dim nuovaCurva As New datiEnt
            nuovaCurva.progressive = New Dictionary(Of String, String)
            nuovaCurva.verifiche = New Dictionary(Of String, List(Of String))
            nuovaCurva.editabili = New Dictionary(Of String, String)
            Dim sopraeleveazioneCurva As Double = 0
            Dim oCriticalStation As CANTCriticalStation
            ' The lookup matches a critical station within 0.1 of the arc start. If none is found
            ' the cant stays 0. A found value is scaled by 1000 so it is in the mm used by every
            ' cant figure below.
            oCriticalStation = m_Alignment.CANTCriticalStaitons.GetCriticalStationAt(oC.StartStation, 0.1)
            If oCriticalStation IsNot Nothing Then
                sopraeleveazioneCurva = oCriticalStation.AppliedCANT * 1000
            End If


            writer.WriteLine("")
            writer.WriteLine("ID=" & pos + 1 & " Curva circolare, da progressiva " & ScriviProgressiva(oC.StartStation) & " a " & ScriviProgressiva(oC.EndStation) & " [Lunghezza=" & Math.Round(lunghezza, 4) & "m, Raggio=" & Math.Round(oC.Radius, 4) & "m, Sopraelevazione=" & Math.Round(sopraeleveazioneCurva, 0) & "mm]")
            writer.WriteLine("       > Vmax = " & Math.Round(Vmax, 2) & "Km/h")
            writer.WriteLine("       > VMin = " & Math.Round(Vmin, 2) & "Km/h")
            ' The same pos + 1 string is the node key, the start of its text and its Tag, which
            ' keeps the tree, the report ID and the record's pos in step.
            nodoCurva = nodi.Add(Convert.ToString(pos + 1), Convert.ToString(pos + 1) & " - Curva circolare")
            nodoCurva.Tag = (pos + 1).ToString
            ' The node starts with the "OK" icon. Only the failure branches and the exception
            ' handler change it afterwards.
            IconaNodo(nodoCurva, "OK")
            nuovaCurva.pos = (pos + 1).ToString
            nuovaCurva.tipo = "Curva circolare"
            nuovaCurva.progressive.Add("Iniziale", ScriviProgressiva(oC.StartStation))
            nuovaCurva.progressive.Add("Finale", ScriviProgressiva(oC.EndStation))

            ' Dictionary.Add throws on a duplicate key, which would jump to the handler and drop
            ' the record, so each key must be added to progressive only once.
            nuovaCurva.progressive.Add("Vmax", Math.Round(Vmax, 2) & "Km/h")
            nuovaCurva.progressive.Add("VMin", Math.Round(Vmin, 2) & "Km/h")
            nuovaCurva.progressive.Add("Lunghezza", Math.Round(lunghezza, 4) & "m")
            nuovaCurva.progressive.Add("Raggio", Math.Round(oC.Radius, 4) & "m")

            ScriviPuntoInizialeFinale(oC.StartPoint, oC.EndPoint, nuovaCurva.progressive, writer)
            writer.WriteLine("Parametri Cinematici")
            nuovaCurva.progressive.Add("Sopraelevazione", Math.Round(sopraeleveazioneCurva, 0) & "mm")
            ' Cant deficiency in mm is 11.8·Vmax²/R minus the applied cant. Example: Vmax = 100, R
            ' = 1000, cant = 100 gives 118 − 100 = 18 mm.
            Dim InsufficienzaDiSopraelevazio As Double = 11.8 * (Vmax ^ 2) / raggio - sopraeleveazioneCurva
            nuovaCurva.progressive.Add("Insufficienza di sopraelevazione", Math.Round(InsufficienzaDiSopraelevazio, 0) & "mm")
            writer.WriteLine("       > Insufficienza di sopraelevazione = " & Math.Round(InsufficienzaDiSopraelevazio, 0) & "mm")
            ' The deficiency is converted to an acceleration by dividing by 153. The example gives
            ' 18 / 153 ≈ 0.1176 m/s².
            Dim accNonCompensata = InsufficienzaDiSopraelevazio / 153
            nuovaCurva.progressive.Add("Accelerazione non compensata", Math.Round(accNonCompensata, 4) & "m/s2")
            writer.WriteLine("       > Accelerazione non compensata = " & Math.Round(accNonCompensata, 4) & "m/s2")
            ' Cant excess uses the slow speed instead. With Vmin = 60 in the same example: 100 −
            ' 11.8·3600/1000 = 100 − 42.48 = 57.52, reported as 58 mm.
            Dim excessoDiSopraelevazio As Double = sopraeleveazioneCurva - 11.8 * (Vmin ^ 2) / raggio
            nuovaCurva.progressive.Add("Eccesso di sopraelevazione", Math.Round(excessoDiSopraelevazio, 0) & "mm")
            writer.WriteLine("       > Eccesso di sopraelevazione = " & Math.Round(excessoDiSopraelevazio, 0) & "mm")

            ' 12.96 is 3.6², which turns km/h squared into m/s squared. The example gives
            ' 100·9.81/1500 − 3600/12960 ≈ 0.654 − 0.278 = 0.3762 m/s².
            Dim acc_ipercompensata = (sopraeleveazioneCurva * 9.81 / 1500) - ((Vmin ^ 2) / (12.96 * raggio))
            nuovaCurva.progressive.Add("Accelerazione ipercompensata", Math.Round(acc_ipercompensata, 4) & "m/s2")
            writer.WriteLine("Verifica Normativa")
            ' The radius is also stored with one decimal as an editable value, separate from the
            ' four-decimal display value in progressive.
            nuovaCurva.editabili.Add("Raggio", raggio.ToString("0.0"))
            Dim a_vmax = (Vmax ^ 2) / raggio
            Dim a_vmin = (Vmin ^ 2) / raggio
            ' The lower radius bound is 11.8·Vmax²/(Dmax + Imax). These are Double divisions, so a
            ' zero denominator gives Infinity or NaN instead of throwing.
            Dim raggioMin As Double = 11.8 / (Dmax + Imax) * (Vmax ^ 2)
            Dim raggioMaxOMIN_VMAX_VMIN As Double = 11.8 / (Dmax - Emax) * (Vmin ^ 2)
            Dim raggioMaxOMIN_VMAX_GT_VMIN As Double = (11.8 * (Vmax ^ 2 - Vmin ^ 2)) / (Emax + Imax)
            ' When Vmax equals Vmin the denominator is zero. A positive numerator then yields
            ' Infinity, which takes the bounded-range branch.
            Dim controlloVvalue = (Imax * (Vmin ^ 2) + Emax * (Vmax ^ 2)) / (Vmax ^ 2 - Vmin ^ 2)
            ' Above 160 the radius must lie between raggioMin and raggioMaxOMIN_VMAX_VMIN.
            ' Otherwise only the single lower limit raggioMaxOMIN_VMAX_GT_VMIN applies.
            If controlloVvalue > 160 Then
                If (raggio >= raggioMin And raggio <= raggioMaxOMIN_VMAX_VMIN) Then
                    writer.WriteLine("       > Raggio della curva OK (compreso tra " & Math.Round(raggioMin, 4) & "m e " & Math.Round(raggioMaxOMIN_VMAX_VMIN, 4) & "m)")
                    ' The verifiche list for this branch holds status, actual radius, minimum and
                    ' maximum. The later upper-limit checks keep that layout with an empty string
                    ' in the minimum slot.
                    nuovaCurva.verifiche.Add("Raggio della curva", New List(Of String) From {"OK", Math.Round(raggio, 4) & "m", Math.Round(raggioMin, 4) & "m", Math.Round(raggioMaxOMIN_VMAX_VMIN, 4) & "m"})
                Else
                    writer.WriteLine("       > Raggio della curva NON verificato (non compreso tra " & Math.Round(raggioMin, 4) & "m e " & Math.Round(raggioMaxOMIN_VMAX_VMIN, 4) & "m)")
                    nuovaCurva.verifiche.Add("Raggio della curva", New List(Of String) From {"KO", Math.Round(raggio, 4) & "m", Math.Round(raggioMin, 4) & "m", Math.Round(raggioMaxOMIN_VMAX_VMIN, 4) & "m"})
                    IconaNodoErrore(nodoCurva, "STOP")
                End If
            Else
                If raggio >= raggioMaxOMIN_VMAX_GT_VMIN Then
                    writer.WriteLine("       > Raggio della curva OK (maggiore di " & Math.Round(raggioMaxOMIN_VMAX_GT_VMIN, 4) & "m)")
                    ' In this branch the list has only three items: status, actual radius and the
                    ' single limit.
                    nuovaCurva.verifiche.Add("Raggio della curva", New List(Of String) From {"OK", Math.Round(raggio, 4) & "m", Math.Round(raggioMaxOMIN_VMAX_GT_VMIN, 4) & "m"})
                Else
                    writer.WriteLine("       > Raggio della curva NON verificato (minore di " & Math.Round(raggioMaxOMIN_VMAX_GT_VMIN, 4) & "m)")
                    nuovaCurva.verifiche.Add("Raggio della curva", New List(Of String) From {"KO", Math.Round(raggio, 4) & "m", Math.Round(raggioMaxOMIN_VMAX_GT_VMIN, 4) & "m"})
                    IconaNodoErrore(nodoCurva, "STOP")
                End If
            End If

            ' The minimum length is Vmax divided by a speed-band divisor read from the XML for the
            ' NE value: up to 70, above 70 up to 200, or above 200 km/h.
            Dim lunghezzaMinCurva As Double = 0
            If Vmax <= 70 Then
                lunghezzaMinCurva = Vmax / leggeXML(NE, "VERIFICAFERROVIARIA", "Lunghezza_minima_curve", "v70")
                ' The 20 m floor applies only in the lowest speed band.
                If lunghezzaMinCurva < 20 Then
                    lunghezzaMinCurva = 20
                End If
            ElseIf Vmax > 70 And Vmax <= 200 Then
                lunghezzaMinCurva = Vmax / leggeXML(NE, "VERIFICAFERROVIARIA", "Lunghezza_minima_curve", "v200")
            ElseIf Vmax > 200 Then
                lunghezzaMinCurva = Vmax / leggeXML(NE, "VERIFICAFERROVIARIA", "Lunghezza_minima_curve", "v500")
            End If

            If (lunghezza >= lunghezzaMinCurva) Then
                ' The report line prints the minimum length and Vmax unrounded, while the
                ' verifiche entry rounds them to four decimals.
                writer.WriteLine("       > Lunghezza MIN della curva OK (maggiore di " & lunghezzaMinCurva & "m a " & Vmax & "Km/h)")
                nuovaCurva.verifiche.Add("Lunghezza minima della curva", New List(Of String) From {"OK", Math.Round(lunghezza, 4) & "m", Math.Round(lunghezzaMinCurva, 4) & "m"})
            Else
                writer.WriteLine("       > Lunghezza MIN della curva NON verificata (minore di " & lunghezzaMinCurva & "m a " & Vmax & "Km/h)")
                nuovaCurva.verifiche.Add("Lunghezza minima della curva", New List(Of String) From {"KO", Math.Round(lunghezza, 4) & "m", Math.Round(lunghezzaMinCurva, 4) & "m"})
                IconaNodoErrore(nodoCurva, "STOP")
            End If

            ' The 160 mm cant ceiling is fixed here, unlike Imax, Emax and Dmax, which come from
            ' XDATA.
            Dim sopraeleveazioniCurvaMaxValue As Double = 160
            If sopraeleveazioneCurva <= sopraeleveazioniCurvaMaxValue Then
                writer.WriteLine("       > Sopraeleveazione massima OK (minore di " & sopraeleveazioniCurvaMaxValue & "mm)")
                nuovaCurva.verifiche.Add("Sopraeleveazione massima", New List(Of String) From {"OK", Math.Round(sopraeleveazioneCurva, 0) & "mm", "", Math.Round(sopraeleveazioniCurvaMaxValue, 0) & "mm"})
            Else
                writer.WriteLine("       > Sopraeleveazione massima NON verificata (maggiore di " & sopraeleveazioniCurvaMaxValue & "mm)")
                nuovaCurva.verifiche.Add("Sopraeleveazione massima", New List(Of String) From {"KO", Math.Round(sopraeleveazioneCurva, 0) & "mm", "", Math.Round(sopraeleveazioniCurvaMaxValue, 0) & "mm"})
                IconaNodoErrore(nodoCurva, "STOP")
            End If

            ' The deficiency computed above is compared with the Imax read from XDATA. Both are in
            ' mm.
            If InsufficienzaDiSopraelevazio <= Imax Then
                writer.WriteLine("       > Insufficienza di sopraelevazione OK (minore di " & Imax & "mm)")
                nuovaCurva.verifiche.Add("Insufficienza di sopraelevazione massima", New List(Of String) From {"OK", Math.Round(InsufficienzaDiSopraelevazio, 0) & "mm", "", Math.Round(Imax, 0) & "mm"})
            Else
                writer.WriteLine("       > Insufficienza di sopraelevazione NON verificata (maggiore di " & Imax & "mm)")
                nuovaCurva.verifiche.Add("Insufficienza di sopraelevazione massima", New List(Of String) From {"KO", Math.Round(InsufficienzaDiSopraelevazio, 0) & "mm", "", Math.Round(Imax, 0) & "mm"})
                IconaNodoErrore(nodoCurva, "STOP")
            End If

            Dim AccMAXNoncompVMAX As Double = 0
            ' The allowed uncompensated acceleration depends on Vmax: 0.6 up to 200 km/h, 0.65
            ' above 200 up to 250, and 0.52 above that.
            If Vmax <= 200 Then
                AccMAXNoncompVMAX = 0.6
            ElseIf Vmax <= 250 Then
                AccMAXNoncompVMAX = 0.65
            Else
                AccMAXNoncompVMAX = 0.52
            End If
            If accNonCompensata <= AccMAXNoncompVMAX Then
                writer.WriteLine("       > Accelerazione massima non compensata OK (minore di " & AccMAXNoncompVMAX & "m/s2)")
                nuovaCurva.verifiche.Add("Accelerazione massima non compensata", New List(Of String) From {"OK", Math.Round(accNonCompensata, 4) & "m/s2", "", Math.Round(AccMAXNoncompVMAX, 4) & "m/s2"})
            Else
                writer.WriteLine("       > Accelerazione massima non compensata NON verificata (maggiore di " & AccMAXNoncompVMAX & "m/s2)")
                nuovaCurva.verifiche.Add("Accelerazione massima non compensata", New List(Of String) From {"KO", Math.Round(accNonCompensata, 4) & "m/s2", "", Math.Round(AccMAXNoncompVMAX, 4) & "m/s2"})
                IconaNodoErrore(nodoCurva, "STOP")
            End If

            ' The excess is compared with the same Emax that feeds the radius bounds above.
            Dim excessoDiSopraelevazioneMAX As Double = Emax
            If excessoDiSopraelevazio <= excessoDiSopraelevazioneMAX Then
                writer.WriteLine("       > Eccesso sopraeleveazione massimo OK (minore di " & excessoDiSopraelevazioneMAX & "mm)")
                nuovaCurva.verifiche.Add("Eccesso sopraeleveazione massimo", New List(Of String) From {"OK", Math.Round(excessoDiSopraelevazio, 0) & "mm", "", Math.Round(excessoDiSopraelevazioneMAX, 0) & "mm"})
            Else
                writer.WriteLine("       > Eccesso sopraeleveazione massimo NON verificata (maggiore di " & excessoDiSopraelevazioneMAX & "mm)")
                nuovaCurva.verifiche.Add("Eccesso sopraeleveazione massimo", New List(Of String) From {"KO", Math.Round(excessoDiSopraelevazio, 0) & "mm", "", Math.Round(excessoDiSopraelevazioneMAX, 0) & "mm"})
                IconaNodoErrore(nodoCurva, "STOP")
            End If

            ' The limit for acc_ipercompensata is a fixed 0.7194 m/s², not read from XDATA or XML.
            Dim acc_ipercompensataMAX = 0.7194
            If acc_ipercompensata <= acc_ipercompensataMAX Then
                writer.WriteLine("       > Accelerazione ipercompensata massima OK (minore di " & acc_ipercompensataMAX & "m/s2)")
                nuovaCurva.verifiche.Add("Accelerazione ipercompensata massima", New List(Of String) From {"OK", Math.Round(acc_ipercompensata, 4) & "m/s2", "", Math.Round(acc_ipercompensataMAX, 4) & "m/s2"})
            Else
                writer.WriteLine("       > Accelerazione ipercompensata massima NON verificata (maggiore di " & acc_ipercompensataMAX & "m/s2)")
                nuovaCurva.verifiche.Add("Accelerazione ipercompensata massima", New List(Of String) From {"KO", Math.Round(acc_ipercompensata, 4) & "m/s2", "", Math.Round(acc_ipercompensataMAX, 4) & "m/s2"})
                IconaNodoErrore(nodoCurva, "STOP")
            End If
            ' The curve is only added after every check has run. An exception anywhere above
            ' leaves it out of m_listaDati; the error is written to the report and marks the tree
            ' node.
            m_listaDati.Add(nuovaCurva)


        Catch ex As System.Exception
            ' Only the exception message goes into the report. The node is marked only if the
            ' failure came after it was created, so an error in reading XDATA or the cant leaves
            ' no tree entry for this arc.
            writer.WriteLine("       > Errore di sistema - " & ex.Message)
            If nodoCurva IsNot Nothing Then IconaNodoErrore(nodoCurva, "STOP")
        End Try

    End Sub
End Class
