' Checks vertical curves of a profile against fixed and configured limits, one curve per call. One
' method handles circular curves and the other asymmetric parabolas. Each call writes a text block
' to the shared report writer and adds a tree node, which starts with an OK icon and gets an error
' icon on any failed check. It also fills a datiEnt record with stations, speeds, measured values
' and OK/KO verdicts, then appends it to m_listaDati. Both methods read the horizontal alignment
' in m_Alignment for the plan-profile check, so it must be set before either is called.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Imports Autodesk.AutoCAD.Runtime
Imports System.Drawing
Imports System.Windows.Forms
Imports acApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports cvApp = Autodesk.Civil.ApplicationServices.CivilApplication
Imports Autodesk.AutoCAD.Internal.Utils
Imports System.IO
Imports Autodesk.Aec.ApplicationServices
Imports Autodesk.Aec.DatabaseServices

Imports Autodesk.AutoCAD.Colors

Partial Public Class mirafen
    Implements IExtensionApplication


#Region " PROCEDURE PER VERIFICARE LE CURVE ALTIMETRICHE "
    ''' <summary>
    ''' Verifies one circular vertical curve at zero-based index pos; pos + 1 becomes the displayed
    ''' ID, the tree node key and the node Tag. Vmax drives every computed value and limit, while
    ''' Vmin is only written to the report and the record.
    ''' </summary>
    Private Sub verificaAltimetricaCurva(pos As Integer, oC As ProfileCircular, nodi As TreeNodeCollection, writer As StreamWriter, Vmax As Double, Vmin As Double)
        ' Any exception drops the whole element: nothing reaches m_listaDati, and the error is
        ' written to the report and marks the tree node. CDbl on a missing or non-numeric setting,
        ' or a repeated dictionary key, ends up here.
        Dim node As TreeNode = Nothing
        Try

            'recupero le proprietà generali necessarie ai calcoli
            Dim lunghezza As Double = oC.EndStation - oC.StartStation
            ' The length above is the station span, not a distance measured along the curve. The
            ' radius comes straight from the entity and is the value every later check compares.
            Dim raggio As Double = oC.Radius
            ' NE is read once and passed as the first argument to every leggeXML lookup below.
            Dim NE As String = ReadObjectXDATA("NE")

            'provo a recuperare l'extra superelevazione
            For Each cant As CANTCurve In m_Alignment.CANTCurves
                ' A cant curve matches when its start station is within 0.1 of this curve's start.
                ' The Exit For means only the first match is examined.
                If Math.Abs(cant.StartStation - oC.StartStation) < 0.1 Then
                    ' FirstOrDefault yields Nothing when the cant curve has no BeginFullCant
                    ' station, which the next test guards against.
                    Dim crCan As CANTCriticalStation = cant.CANTCriticalStations.Where(Function(x) x.StationType = Autodesk.Civil.SuperelevationCriticalStationType.BeginFullCant).FirstOrDefault
                    If crCan IsNot Nothing Then
                        Dim extra As Double = crCan.AppliedCANT
                    End If
                    Exit For
                End If
            Next
            'Inizializzo
            Dim ent = New datiEnt
            ' Each dictionary is created before use, because Add on a Nothing field would throw
            ' into the Catch and drop the element.
            ent.progressive = New Dictionary(Of String, String)
            ent.verifiche = New Dictionary(Of String, List(Of String))
            ent.editabili = New Dictionary(Of String, String)

            'Stampo informazioni generali dell'elemento
            writer.WriteLine()
            ' Values are rounded only for display; the checks below compare the unrounded length
            ' and radius. Number formatting follows the current culture.
            writer.WriteLine("ID=" & CStr(pos + 1) & " Raccordo altimetrico circolare, da progressiva " & ScriviProgressiva(oC.StartStation) & " a " & ScriviProgressiva(oC.EndStation) & " [Lunghezza=" & Math.Round(lunghezza, 4) & "m, Raggio=" & Math.Round(raggio, 4) & "m]")
            writer.WriteLine("       > Vmax = " & Math.Round(Vmax, 2) & "Km/h")
            writer.WriteLine("       > Vmin = " & Math.Round(Vmin, 2) & "Km/h")
            'Scrivo sul treeview
            node = nodi.Add(Convert.ToString(pos + 1), Convert.ToString(pos + 1) & " - " & "Raccordo altimetrico circolare")
            node.Tag = pos + 1
            IconaNodo(node, "OK")
            'Scrivo dati generali
            ent.id = oC.EntityId
            ent.pos = CStr(pos + 1)
            ent.tipo = "Raccordo altimetrico circolare"
            ent.progressive.Add("Iniziale", ScriviProgressiva(oC.StartStation))
            ent.progressive.Add("Finale", ScriviProgressiva(oC.EndStation))
            ent.progressive.Add("Vmax", Math.Round(Vmax, 2) & "Km/h")
            ent.progressive.Add("VMin", Math.Round(Vmin, 2) & "Km/h")
            ent.progressive.Add("Lunghezza", Math.Round(lunghezza, 4) & "m")
            ent.progressive.Add("Raggio", Math.Round(raggio, 4) & "m")

            'Calcolo accelerazione verticale centrifuga Ac = V2 / (12,96 R) con V in Km/h e R in metri
            writer.WriteLine("Parametri Cinematici")
            ' 12.96 is 3.6 squared, converting km/h to m/s. Example: Vmax = 100 and raggio = 6000
            ' give 10000 / 77760 ≈ 0.1286 m/s2. A zero radius gives infinity rather than an
            ' exception, since this is Double division.
            Dim Ac As Double = (Vmax ^ 2) / (12.96 * raggio)
            ent.progressive.Add("Accelerazione verticale", Math.Round(Ac, 4) & "m/s2")
            writer.WriteLine("       > Accelerazione verticale = " & Math.Round(Ac, 4) & "m/s2")

            'verifico lunghezza minima (art.5.2.7 D.M. 05-11-2001 n.6792)
            writer.WriteLine("Verifica Normativa")
            ' The 20 m minimum length is fixed in code, unlike the radius limits, which come from
            ' configuration.
            Dim LMin As Double = 20

            ' Example: a span of 19.99 m fails, while exactly 20 m passes because the test is >=.
            If lunghezza >= LMin Then
                writer.WriteLine("       > Lunghezza MIN del raccordo altimetrico circolare OK (maggiore di " & LMin & "m)")
                ' Each verdict list holds, in order, the status (OK or KO), the measured value and
                ' the limit.
                ent.verifiche.Add("Lunghezza minima del raccordo altimetrico circolare", New List(Of String) From {"OK", Math.Round(lunghezza, 4) & "m", Math.Round(LMin, 4) & "m"})
            Else
                writer.WriteLine("       > Lunghezza MIN del raccordo altimetrico circolare NON verificata (minore di " & LMin & "m)")
                ent.verifiche.Add("Lunghezza minima del raccordo altimetrico circolare", New List(Of String) From {"KO", Math.Round(lunghezza, 4) & "m", Math.Round(LMin, 4) & "m"})
                IconaNodoErrore(node, "STOP")
            End If

            ' The radius is also stored as an editable value, to one decimal place and in the
            ' current culture's format.
            ent.editabili.Add("Raggio", raggio.ToString("0.0"))
            'verifico raggio minimo (art.5.2.7 D.M. 05-11-2001 n.6792)
            Dim RMin As Double = (Vmax ^ 2) * CDbl(leggeXML(NE, "VERIFICAALTIMETRICAFERR", "Raggio_minimo_curve_altimetriche_fattore", If(oC.CurveType = VerticalCurveType.Crest, "dossi", "sacche")))
            ' RMin is Vmax squared times the configured factor, raised to the configured floor
            ' when smaller; CurveType = Crest selects the "dossi" section, anything else "sacche".
            ' Example: with factor f and Vmax = 100, RMin = 10000·f unless the floor is larger.
            If RMin < CDbl(leggeXML(NE, "VERIFICAALTIMETRICAFERR", "Raggio_minimo_curve_altimetriche", If(oC.CurveType = VerticalCurveType.Crest, "dossi", "sacche"))) Then
                RMin = CDbl(leggeXML(NE, "VERIFICAALTIMETRICAFERR", "Raggio_minimo_curve_altimetriche", If(oC.CurveType = VerticalCurveType.Crest, "dossi", "sacche")))
            End If
            ' Equality passes. Example: a computed RMin of 3200 raised to a floor of 4000 makes a
            ' 3500 m curve fail.
            If raggio >= RMin Then
                writer.WriteLine("       > Raggio del raccordo altimetrico circolare OK (maggiore di " & Math.Round(RMin, 4) & "m)")
                ent.verifiche.Add("Raggio minimo del raccordo altimetrico circolare", New List(Of String) From {"OK", Math.Round(raggio, 4) & "m", Math.Round(RMin, 4) & "m"})
            Else
                writer.WriteLine("       > Raggio del raccordo altimetrico circolare NON verificato (minore di " & Math.Round(RMin, 4) & "m)")
                ent.verifiche.Add("Raggio minimo del raccordo altimetrico circolare", New List(Of String) From {"KO", Math.Round(raggio, 4) & "m", Math.Round(RMin, 4) & "m"})
                IconaNodoErrore(node, "STOP")
            End If

            'verifico accelerazione verticale massiva (art.5.2.7 D.M. 05-11-2001 n.6792)
            Dim acmax As Double = (Vmax ^ 2) / (12.96 * RMin)
            ' acmax is the acceleration the same Vmax gives at radius RMin. For positive Vmax and
            ' radii, Ac <= acmax therefore holds exactly when raggio >= RMin, so this verdict
            ' matches the radius verdict. Example: RMin = 5000 and Vmax = 100 give acmax ≈ 0.1543.
            If Ac <= acmax Then
                writer.WriteLine("       > Accelerazione verticale MAX del raccordo altimetrico circolare OK (minore di " & Math.Round(acmax, 4) & "m/s2)")
                ' This list has four slots: status, measured value, an empty third slot, then the
                ' limit.
                ent.verifiche.Add("Accelerazione verticale massima", New List(Of String) From {"OK", Math.Round(Ac, 4) & "m/s2", "", Math.Round(acmax, 4) & "m/s2"})
            Else
                writer.WriteLine("       > Accelerazione verticale MAX del raccordo altimetrico circolare NON verificata (maggiore di " & Math.Round(acmax, 4) & "m/s2)")
                ent.verifiche.Add("Accelerazione verticale massima", New List(Of String) From {"KO", Math.Round(Ac, 4) & "m/s2", "", Math.Round(acmax, 4) & "m/s2"})
                IconaNodoErrore(node, "STOP")
            End If

            'verifico compatibilità planoaltimetrica (art.5.4.3 D.M. 05-11-2001 n.6792)
            Dim compatibile As Boolean = True
            ' The plan alignment is sampled every 1 m of station from the start, the last step
            ' cut back to the end station, so a plan element shorter than 1 m can fall between
            ' samples.
            For k = oC.StartStation To oC.EndStation + 0.999 Step 1
                ' Example: start 100.0 and end 102.5 give k = 100, 101, 102 and 103, which clamp
                ' to stations 100, 101, 102 and 102.5, so the end station is sampled here.
                Dim i As Double = Math.Min(k, oC.EndStation)
                ' EntityAtStation returns the plan entity containing the sampled station. The
                ' check fails on the first sampled entity of a listed type.
                Dim en As AlignmentEntity = m_Alignment.Entities.EntityAtStation(i)
                'se l'elemento non è circolare
                If en.EntityType = AlignmentEntityType.Arc Or
                    en.EntityType = AlignmentEntityType.Spiral Or
                    en.EntityType = AlignmentEntityType.SpiralCurve Or
                    en.EntityType = AlignmentEntityType.SpiralCurveSpiral Or
                    en.EntityType = AlignmentEntityType.SpiralCurveSpiralCurveSpiral Or
                    en.EntityType = AlignmentEntityType.SpiralCurveSpiralReverseSpiral Or
                    en.EntityType = AlignmentEntityType.SpiralCurveSpiralSpiralCurveSpiral Or
                    en.EntityType = AlignmentEntityType.SpiralSpiral Or
                    en.EntityType = AlignmentEntityType.SpiralSpiralCurve Or
                    en.EntityType = AlignmentEntityType.SpiralSpiralCurveSpiralSpiral Or
                    en.EntityType = AlignmentEntityType.ReverseSpiralSpiralCurveSpiral Or
                    en.EntityType = AlignmentEntityType.CurveReverseCurve Then
                    ' Each listed type contains an arc or a spiral, so it fails at once. Any type
                    ' not listed, such as a plain line, passes.
                    compatibile = False
                    Exit For
                ElseIf en.EntityType = AlignmentEntityType.LineSpiral Then
                    ' Inside a LineSpiral entity, any Arc or Spiral sub-entity fails the check;
                    ' other sub-entity types pass.
                    For j = 0 To en.SubEntityCount - 1
                        Dim sb As AlignmentSubEntity = en(j)
                        If sb.SubEntityType = AlignmentSubEntityType.Arc Or
                            sb.SubEntityType = AlignmentSubEntityType.Spiral Then
                            compatibile = False
                            ' This Exit For leaves only the sub-entity loop, so sampling
                            ' continues. compatibile is never set back to True, however, so the
                            ' verdict stays KO.
                            Exit For
                        End If
                    Next
                End If
            Next

            If compatibile Then
                writer.WriteLine("       > Compatibilità planoaltimetrica OK")
                ' On a pass the status and value slots both read OK. On a failure they read KO and
                ' NO, with both limit slots left empty.
                ent.verifiche.Add("Compatibilità planoaltimetrica", New List(Of String) From {"OK", "OK", "", ""})
            Else
                writer.WriteLine("       > Compatibilità planoaltimetrica NON verificata")
                ent.verifiche.Add("Compatibilità planoaltimetrica", New List(Of String) From {"KO", "NO", "", ""})
                IconaNodoErrore(node, "STOP")
            End If

            'Aggiungo l'elemento alla lista dei dati
            m_listaDati.Add(ent)

        Catch ex As System.Exception
            ' Only the exception message is reported. Lines already written for this element stay
            ' in the report, but its record is not appended.
            writer.WriteLine("       > Errore di sistema - " & ex.Message)
            ' node is still Nothing when the exception came before the tree node was added, and
            ' then the error shows only in the report.
            If node IsNot Nothing Then IconaNodoErrore(node, "STOP")
        End Try

    End Sub
    ''' <summary>
    ''' Applies the same checks and record layout as the circular method to an asymmetric parabolic
    ''' vertical curve. Only the source of the radius and the labels differ.
    ''' </summary>
    Private Sub verificaAltimetricaParabolaAsimmetrica(pos As Integer, oC As ProfileParabolaAsymmetric, nodi As TreeNodeCollection, writer As StreamWriter, Vmax As Double, Vmin As Double)
        ' Declared outside the Try so the Catch can tell whether the node was created.
        Dim node As TreeNode = Nothing
        Try

            'recupero le proprietà generali necessarie ai calcoli
            Dim lunghezza As Double = oC.EndStation - oC.StartStation
            ' K is curve length per percent of grade change, so K · 100 is the equivalent radius
            ' in metres. Example: 120 m over a 2% change gives K = 60 and a radius of 6000 m. The
            ' parabola is then judged as a circle of that radius.
            Dim raggio As Double = oC.K * 100
            ' As in the circular method, NE selects the configuration passed to each leggeXML
            ' lookup.
            Dim NE As String = ReadObjectXDATA("NE")

            'provo a recuperare l'extra superelevazione
            For Each cant As CANTCurve In m_Alignment.CANTCurves
                ' The same 0.1 station tolerance and first-match rule apply as for circular
                ' curves.
                If Math.Abs(cant.StartStation - oC.StartStation) < 0.1 Then
                    Dim crCan As CANTCriticalStation = cant.CANTCriticalStations.Where(Function(x) x.StationType = Autodesk.Civil.SuperelevationCriticalStationType.BeginFullCant).FirstOrDefault
                    If crCan IsNot Nothing Then
                        Dim extra As Double = crCan.AppliedCANT
                    End If
                    Exit For
                End If
            Next
            'Inizializzo
            Dim ent = New datiEnt
            ent.progressive = New Dictionary(Of String, String)
            ent.verifiche = New Dictionary(Of String, List(Of String))
            ent.editabili = New Dictionary(Of String, String)

            'Stampo informazioni generali dell'elemento
            writer.WriteLine()
            ' Labels and the length and radius verdict keys say "parabolico". The acceleration and
            ' compatibility keys are identical in both methods.
            writer.WriteLine("ID=" & CStr(pos + 1) & " Raccordo altimetrico parabolico, da progressiva " & ScriviProgressiva(oC.StartStation) & " a " & ScriviProgressiva(oC.EndStation) & " [Lunghezza=" & Math.Round(lunghezza, 4) & "m, Raggio=" & Math.Round(raggio, 4) & "m]")
            writer.WriteLine("       > Vmax = " & Math.Round(Vmax, 2) & "Km/h")
            writer.WriteLine("       > Vmin = " & Math.Round(Vmin, 2) & "Km/h")
            'Scrivo sul treeview
            node = nodi.Add(Convert.ToString(pos + 1), Convert.ToString(pos + 1) & " - " & "Raccordo altimetrico parabolico")
            node.Tag = pos + 1
            IconaNodo(node, "OK")
            'Scrivo dati generali
            ent.id = oC.EntityId
            ent.pos = CStr(pos + 1)
            ent.tipo = "Raccordo altimetrico parabolico"
            ent.progressive.Add("Iniziale", ScriviProgressiva(oC.StartStation))
            ent.progressive.Add("Finale", ScriviProgressiva(oC.EndStation))
            ent.progressive.Add("Vmax", Math.Round(Vmax, 2) & "Km/h")
            ent.progressive.Add("VMin", Math.Round(Vmin, 2) & "Km/h")
            ent.progressive.Add("Lunghezza", Math.Round(lunghezza, 4) & "m")
            ent.progressive.Add("Raggio", Math.Round(raggio, 4) & "m")

            'Calcolo accelerazione verticale centrifuga Ac = V2 / (12,96 R) con V in Km/h e R in metri
            writer.WriteLine("Parametri Cinematici")
            ' Example: K = 60 gives raggio = 6000, and at Vmax = 120, Ac = 14400 / 77760 ≈ 0.1852
            ' m/s2.
            Dim Ac As Double = (Vmax ^ 2) / (12.96 * raggio)
            ent.progressive.Add("Accelerazione verticale", Math.Round(Ac, 4) & "m/s2")
            writer.WriteLine("       > Accelerazione verticale = " & Math.Round(Ac, 4) & "m/s2")

            'verifico lunghezza minima (art.5.2.7 D.M. 05-11-2001 n.6792)
            writer.WriteLine("Verifica Normativa")
            Dim LMin As Double = 20

            ' The fixed 20 m minimum is compared with the station span, not with K.
            If lunghezza >= LMin Then
                writer.WriteLine("       > Lunghezza MIN del raccordo altimetrico parabolico OK (maggiore di " & LMin & "m)")
                ent.verifiche.Add("Lunghezza minima del raccordo altimetrico parabolico", New List(Of String) From {"OK", Math.Round(lunghezza, 4) & "m", Math.Round(LMin, 4) & "m"})
            Else
                writer.WriteLine("       > Lunghezza MIN del raccordo altimetrico parabolico NON verificata (minore di " & LMin & "m)")
                ent.verifiche.Add("Lunghezza minima del raccordo altimetrico parabolico", New List(Of String) From {"KO", Math.Round(lunghezza, 4) & "m", Math.Round(LMin, 4) & "m"})
                IconaNodoErrore(node, "STOP")
            End If

            ' The editable value is the equivalent radius, not K, so an edited value is on the
            ' radius scale.
            ent.editabili.Add("Raggio", raggio.ToString("0.0"))
            'verifico raggio minimo (art.5.2.7 D.M. 05-11-2001 n.6792)
            Dim RMin As Double = (Vmax ^ 2) * CDbl(leggeXML(NE, "VERIFICAALTIMETRICAFERR", "Raggio_minimo_curve_altimetriche_fattore", If(oC.CurveType = VerticalCurveType.Crest, "dossi", "sacche")))
            ' The limit is the larger of Vmax squared times the factor and the configured floor.
            ' Crest selects the "dossi" settings and every other curve type "sacche". Example:
            ' factor 0.5, floor 4000 and Vmax = 80 give 3200, raised to 4000.
            If RMin < CDbl(leggeXML(NE, "VERIFICAALTIMETRICAFERR", "Raggio_minimo_curve_altimetriche", If(oC.CurveType = VerticalCurveType.Crest, "dossi", "sacche"))) Then
                RMin = CDbl(leggeXML(NE, "VERIFICAALTIMETRICAFERR", "Raggio_minimo_curve_altimetriche", If(oC.CurveType = VerticalCurveType.Crest, "dossi", "sacche")))
            End If
            ' Example: K = 35 gives raggio = 3500, which fails against a 4000 m limit.
            If raggio >= RMin Then
                writer.WriteLine("       > Raggio del raccordo altimetrico parabolico OK (maggiore di " & Math.Round(RMin, 4) & "m)")
                ent.verifiche.Add("Raggio minimo del raccordo altimetrico parabolico", New List(Of String) From {"OK", Math.Round(raggio, 4) & "m", Math.Round(RMin, 4) & "m"})
            Else
                writer.WriteLine("       > Raggio del raccordo altimetrico parabolico NON verificato (minore di " & Math.Round(RMin, 4) & "m)")
                ent.verifiche.Add("Raggio minimo del raccordo altimetrico parabolico", New List(Of String) From {"KO", Math.Round(raggio, 4) & "m", Math.Round(RMin, 4) & "m"})
                IconaNodoErrore(node, "STOP")
            End If

            'verifico accelerazione verticale massiva (art.5.2.7 D.M. 05-11-2001 n.6792)
            Dim acmax As Double = (Vmax ^ 2) / (12.96 * RMin)
            ' As for circular curves, this verdict agrees with the radius verdict whenever Vmax
            ' and both radii are positive.
            If Ac <= acmax Then
                writer.WriteLine("       > Accelerazione verticale MAX del raccordo altimetrico parabolico OK (minore di " & Math.Round(acmax, 4) & "m/s2)")
                ent.verifiche.Add("Accelerazione verticale massima", New List(Of String) From {"OK", Math.Round(Ac, 4) & "m/s2", "", Math.Round(acmax, 4) & "m/s2"})
            Else
                writer.WriteLine("       > Accelerazione verticale MAX del raccordo altimetrico parabolico NON verificata (maggiore di " & Math.Round(acmax, 4) & "m/s2)")
                ent.verifiche.Add("Accelerazione verticale massima", New List(Of String) From {"KO", Math.Round(Ac, 4) & "m/s2", "", Math.Round(acmax, 4) & "m/s2"})
                IconaNodoErrore(node, "STOP")
            End If

            'verifico compatibilità planoaltimetrica (art.5.4.3 D.M. 05-11-2001 n.6792)
            Dim compatibile As Boolean = True
            ' Sampling mirrors the circular check: one station per metre from the start, with the
            ' last station clamped to EndStation.
            For k = oC.StartStation To oC.EndStation + 0.999 Step 1
                Dim i As Double = Math.Min(k, oC.EndStation)
                Dim en As AlignmentEntity = m_Alignment.Entities.EntityAtStation(i)
                'se l'elemento non è circolare
                If en.EntityType = AlignmentEntityType.Arc Or
                    en.EntityType = AlignmentEntityType.Spiral Or
                    en.EntityType = AlignmentEntityType.SpiralCurve Or
                    en.EntityType = AlignmentEntityType.SpiralCurveSpiral Or
                    en.EntityType = AlignmentEntityType.SpiralCurveSpiralCurveSpiral Or
                    en.EntityType = AlignmentEntityType.SpiralCurveSpiralReverseSpiral Or
                    en.EntityType = AlignmentEntityType.SpiralCurveSpiralSpiralCurveSpiral Or
                    en.EntityType = AlignmentEntityType.SpiralSpiral Or
                    en.EntityType = AlignmentEntityType.SpiralSpiralCurve Or
                    en.EntityType = AlignmentEntityType.SpiralSpiralCurveSpiralSpiral Or
                    en.EntityType = AlignmentEntityType.ReverseSpiralSpiralCurveSpiral Or
                    en.EntityType = AlignmentEntityType.CurveReverseCurve Then
                    ' Any sampled station on an arc or spiral-bearing entity makes the whole
                    ' parabola fail.
                    compatibile = False
                    Exit For
                ElseIf en.EntityType = AlignmentEntityType.LineSpiral Then
                    For j = 0 To en.SubEntityCount - 1
                        Dim sb As AlignmentSubEntity = en(j)
                        If sb.SubEntityType = AlignmentSubEntityType.Arc Or
                            sb.SubEntityType = AlignmentSubEntityType.Spiral Then
                            ' Only the sub-entity loop is left here, but the KO result stays for
                            ' the rest of the sampling.
                            compatibile = False
                            Exit For
                        End If
                    Next
                End If
            Next

            If compatibile Then
                writer.WriteLine("       > Compatibilità planoaltimetrica OK")
                ent.verifiche.Add("Compatibilità planoaltimetrica", New List(Of String) From {"OK", "OK", "", ""})
            Else
                writer.WriteLine("       > Compatibilità planoaltimetrica NON verificata")
                ent.verifiche.Add("Compatibilità planoaltimetrica", New List(Of String) From {"KO", "NO", "", ""})
                ' A failed compatibility check downgrades the icon even if every earlier check
                ' passed.
                IconaNodoErrore(node, "STOP")
            End If

            'Aggiungo l'elemento alla lista dei dati
            m_listaDati.Add(ent)

        Catch ex As System.Exception
            ' As in the circular method, the record is dropped and only the message is reported.
            writer.WriteLine("       > Errore di sistema - " & ex.Message)
            ' A node created before the exception is marked, so the tree shows the failure next to
            ' the ID.
            If node IsNot Nothing Then IconaNodoErrore(node, "STOP")
        End Try

    End Sub

#End Region
End Class
