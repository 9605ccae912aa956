' Checks one tangent (straight) element of the Civil 3D alignment held in m_Alignment against
' road-design rules: a minimum length tied to the design speed, a maximum of 22 times the speed,
' and how its length relates to the radii of the curves on either side. Each result goes to three
' places at once: the text report through the StreamWriter, a node in the palette's TreeView, and
' the dati record later used for the Word report. Verifica_Rettifilo does the main checks and
' reads neighbouring elements by their order index. When a tangent is shorter than the minimum, it
' hands off to Verifica_Rettifilo_Output, which tests whether the tangent is an admissible
' inflection tangent between two opposite spirals before reporting the failure.
Imports System.IO
Imports System.Math
Imports System.Net.Mime.MediaTypeNames
Imports System.Runtime
Imports System.Windows.Forms.ComponentModel.Com2Interop
Imports Autodesk.Aec
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.DatabaseServices.Filters
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.UI
Imports Autodesk.Civil
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.DatabaseServices.Styles
Imports Autodesk.Civil.DynamicsSupport
Imports Autodesk.Civil.DynamicsSupport.Data
Imports Autodesk.Civil.Settings
Imports YamlDotNet.Serialization
Imports YamlDotNet.Serialization.NamingConventions
Imports Autodesk.AutoCAD.DatabaseServices.TextHorizontalMode
Imports Autodesk.AutoCAD.DatabaseServices.TextVerticalMode


Partial Public Class VerificaNormativa
    Implements IExtensionApplication

    'ALCUNE DICHIARAZIONI GLOBALI:

    'TRACCIATO considerato
    'UNITA MISURA
    Private Shared unita As String
    'Palette globale


    Private Sub Verifica_Rettifilo_Output(i As Integer, l As Double, NodoCorrente As TreeNode, l_min As Integer, speed As Double, writer As StreamWriter)
        ' uscita becomes True only once the inflection-tangent case has been judged, pass or fail;
        ' while it stays False the generic minimum-length failure below is written instead.
        Dim uscita = False
        Try
            Dim ed1 As Editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor
            Dim db As Database = HostApplicationServices.WorkingDatabase
                ' Only an interior element has both a previous and a next element, so the first
                ' and last elements of the alignment always fall through to the generic failure.
                If i > 0 And i < m_Alignment.Entities.Count - 1 Then
                    Dim prev_entity As AlignmentEntity = m_Alignment.Entities.GetEntityByOrder(i - 1)
                    Dim succ_entity As AlignmentEntity = m_Alignment.Entities.GetEntityByOrder(i + 1)
                    ' The previous neighbour qualifies if it is a spiral or a composite whose last
                    ' sub-entity is a spiral. The next neighbour qualifies if it is a spiral or a
                    ' composite whose first sub-entity is a spiral. These are the spiral ends that
                    ' actually touch this tangent.
                    If ((prev_entity.EntityType = AlignmentEntityType.Spiral Or (prev_entity.SubEntityCount > 1 And prev_entity(prev_entity.SubEntityCount - 1).SubEntityType = AlignmentSubEntityType.Spiral)) And
                        (succ_entity.EntityType = AlignmentEntityType.Spiral Or (succ_entity.SubEntityCount > 1 And succ_entity(0).SubEntityType = AlignmentSubEntityType.Spiral))) Then
                        Dim A1 As Double
                        Dim A2 As Double
                        Dim SpiralDirection1 As SpiralDirectionType
                        Dim SpiralDirection2 As SpiralDirectionType
                        ' The previous element counts as a spiral when it is a standalone spiral
                        ' or a composite whose last sub-entity is a spiral. A is read from
                        ' whichever of the two it is.
                        If prev_entity.EntityType = AlignmentEntityType.Spiral Then
                            Dim subEnt As AlignmentSpiral = CType(prev_entity, AlignmentSpiral)
                            ' A1 and A2 receive the clothoid parameter A of each spiral, so the
                            ' limit below is (A1+A2)/12.5. For example, A1=250 and A2=375 allow an
                            ' inflection tangent of up to 50 m.
                            A1 = subEnt.A
                            SpiralDirection1 = subEnt.Direction
                        Else
                            ' For a composite previous element, the spiral touching the tangent is
                            ' its last sub-entity, hence the index SubEntityCount - 1.
                            Dim subEnt As AlignmentSubEntitySpiral = CType(prev_entity(prev_entity.SubEntityCount - 1), AlignmentSubEntitySpiral)
                            A1 = subEnt.A
                            SpiralDirection1 = subEnt.Direction
                        End If
                        If succ_entity.EntityType = AlignmentEntityType.Spiral Then
                            Dim subEnt As AlignmentSpiral = CType(succ_entity, AlignmentSpiral)
                            A2 = subEnt.A
                            SpiralDirection2 = subEnt.Direction
                        Else
                            ' For a composite next element, the spiral touching the tangent is its
                            ' first sub-entity, index 0.
                            Dim subEnt As AlignmentSubEntitySpiral = CType(succ_entity(0), AlignmentSubEntitySpiral)
                            A2 = subEnt.A
                            SpiralDirection2 = subEnt.Direction
                        End If
                        'Se R1 e R2 sono rettorotorarie, sono curve di transizione e non vanno verificate
                        If SpiralDirection1 <> SpiralDirection2 Then

                            'PAG 586: Se R1 e R2 ≥ 1000m Rettifilo di flesso può = l max di Rettifilo
                            'Siano R1 e R2 i raggi delle curve collegate e L la lunghezza del rettilineo. Se: R1 ≥ 1000 m e R2 ≥ 1000 m allora è ammesso L ≤ (A1+A2)/12.5, con A1,A2 parametri delle clotoidi
                            Dim L_rettifilo_flesso_max = (A1 + A2) / 12.5
                            ' Passing here overrides the minimum-length failure. With the limit of
                            ' 50 m from the example above, a 45 m tangent is reported OK even
                            ' though it is below l_min.
                            If l <= L_rettifilo_flesso_max Then
                                writer.WriteLine("       > rettilineo di flesso massimo consentito ((A1+A2)/12,5)")
                                IconaNodo(NodoCorrente, "OK")
                            Else
                                writer.WriteLine("**NO** > Lunghezza MIN del rettifilo non raggiunta (" & l_min & "m MIN a " & speed & "Km/h) e rettilineo di flesso di lunghezza maggiore al massimo consentito ((A1+A2)/12,5)")
                                ' The tangent's own node gets WARNING, a child node carrying the
                                ' message gets STOP, and the two ancestor levels are raised to
                                ' WARNING so the problem is visible when the tree is collapsed.
                                NodoCorrente.ImageKey = "WARNING"
                                NodoCorrente.SelectedImageKey = "WARNING"
                                Dim nodo As TreeNode = NodoCorrente.Nodes.Add("Lunghezza MIN del rettifilo non raggiunta (" & l_min & "m MIN a " & speed & "Km/h) e rettilineo di flesso di lunghezza maggiore al massimo consentito ((A1+A2)/12,5)")
                                IconaNodo(nodo, "STOP")
                                IconaNodo(NodoCorrente.Parent, "WARNING")
                                IconaNodo(NodoCorrente.Parent.Parent, "WARNING")
                            End If
                            ' Set whether the length passed or failed, so the generic message
                            ' below is not written a second time for the same tangent.
                            uscita = True
                        End If
                    End If
                End If
            ' Reached for the first and last elements, for neighbours that are not spirals, and
            ' for two spirals turning the same way.
            If uscita = False Then
                writer.WriteLine("**NO** > Lunghezza MIN del rettifilo non raggiunta (" & l_min & "m MIN a " & speed & "Km/h)")
                NodoCorrente.ImageKey = "WARNING"
                NodoCorrente.SelectedImageKey = "WARNING"
                Dim nodo As TreeNode = NodoCorrente.Nodes.Add("Lunghezza MIN del rettifilo non raggiunta (" & l_min & "m MIN a " & speed & "Km/h)")
                IconaNodo(nodo, "STOP")
                IconaNodo(NodoCorrente.Parent, "WARNING")
                IconaNodo(NodoCorrente.Parent.Parent, "WARNING")
            End If
        Catch ex As System.Exception
        End Try
    End Sub


    Private Sub Verifica_Rettifilo(pos As String, subelement As String, oLine As AlignmentLine, speed As Double, Tree As TreeNodeCollection, writer As StreamWriter, ByRef dati As datiEnt, num_elem As Integer, tipoCalcolo As String)
        Try
            ' Length is the station difference. For example, a start of 1250.0 and an end of
            ' 1480.5 give l = 230.5 m.
            Dim l As Double = oLine.EndStation - oLine.StartStation

            'WRITE RESULTS

            'SCRIVO SUL FILE:
            writer.WriteLine()
            ' pos is zero-based, so the element is shown as pos + 1 in the file, the tree key, the
            ' node Tag and dati.pos alike.
            writer.WriteLine("ID=" & pos + 1 & " Rettifilo, da progressiva " & ScriviProgressiva(oLine.StartStation) & " a " & ScriviProgressiva(oLine.EndStation) & " [Lunghezza=" & Math.Round(l, 3) & "m]")
            writer.WriteLine("       > Velocità = " & Math.Round(speed, 2) & ", Velocità massima = " & oLine.HighestDesignSpeed & "Km/h")
            Dim nodoRettifilo As TreeNode

            'SCRIVO SU TREEVIEW:
            nodoRettifilo = myPalette.TreeViewRisultati.Nodes.Add(Convert.ToString(pos + 1), Convert.ToString(pos + 1) & " - Rettifilo")
            nodoRettifilo.Tag = (pos + 1).ToString
            'SISTEMO ICONA (INIZIALMENTE IMPOSTO OK, POI CAMBIERO' SE C'E' UN WARNING O UN ERRORE) 
            If tipoCalcolo <> "C" Then
                IconaNodo(nodoRettifilo, "OK")
            End If

            'SCRIVO PER REPORT WORD:
            dati.pos = (pos + 1).ToString()
            dati.tipo = "Rettifilo"
            ' These four entries, plus the start and end points that ScriviPuntoInizialeFinale
            ' adds, make up the element's description in the report.
            dati.progressive.Add("Iniziale", ScriviProgressiva(oLine.StartStation))
            dati.progressive.Add("Finale", ScriviProgressiva(oLine.EndStation))
            dati.progressive.Add("Velocità", Math.Round(speed, 2) & "Km/h")
            dati.progressive.Add("Lunghezza", Math.Round(l, 3) & "m")

            ScriviPuntoInizialeFinale(oLine.StartPoint, oLine.EndPoint, dati.progressive, writer)

            If tipoCalcolo <> "C" Then

                'VERIFICO CHE L'ALLINEAMENTO SUCCESSIVO SIA O UN RAGGIO DI FLESSO OPPURE UN RAGGIO TALE DA POTER PERMETTERE RETTIFILO MINIMO
                Check_Adjacent_Entity(pos, m_Alignment.Entities, Entita_Succ, nodoRettifilo, writer, dati)

                'INSERISCO IL RISULTATO DELLE VERIFICHE
                Dim lMin As Double = calcolaLunMin(speed)
                ' Outside 40–140 km/h the minimum-length check reports KO whatever the length. lMin
                ' is still recorded in the report data for reference.
                If (speed >= 40 And speed <= 140) Then
                    ' On a pass, the measured and required lengths are stored rounded to 4
                    ' decimals. On a fail, the work is delegated, and lMin is passed through CInt,
                    ' which rounds it to the nearest integer, so the failure messages show whole
                    ' metres.
                    If (l >= lMin) Then
                        writer.WriteLine("       > Lunghezza MIN del rettifilo OK (maggiore di " & lMin & "m a " & speed & "Km/h)")
                        dati.verifiche.Add("Lunghezza minima rettifilo", New List(Of String) From {"OK", Math.Round(l, 4) & "m", Math.Round(lMin, 4) & "m"})
                    Else
                        Verifica_Rettifilo_Output(pos, l, nodoRettifilo, CInt(lMin), speed, writer, dati)
                    End If
                Else
                    writer.WriteLine("**NO** > La velocità di progetto è " & speed & "Km/h e non compresa tra 40 e 140 Km/h")
                    dati.verifiche.Add("Lunghezza minima rettifilo: velocità di progetto è " & speed & "Km/h e non compresa tra 40 e 140 Km/h", New List(Of String) From {"KO", Math.Round(l, 4) & "m", Math.Round(lMin, 4) & "m"})
                    IconaNodoErrore(nodoRettifilo, "STOP")
                End If
                ' The maximum is 22 times the speed in km/h. For example, 100 km/h gives 2200 m.
                ' This check runs for any speed, including speeds outside 40–140.
                Dim lMax As Double = 22 * speed
                If (l <= lMax) Then
                    writer.WriteLine("       > Lunghezza MAX del rettifilo OK (minore di 22*V=" & lMax & "m con V=" & speed & "Km/h)")
                    ' The third slot is left empty so the maximum lands in the fourth column,
                    ' while the minimum-length and radius checks put their reference value in the
                    ' third.
                    dati.verifiche.Add("Lunghezza massima rettifilo", New List(Of String) From {"OK", Math.Round(l, 4) & "m", "", Math.Round(lMax, 4) & "m"})
                Else
                    writer.WriteLine("**NO** > Lunghezza MAX del rettifilo superata (" & lMax & "m MAX a " & speed & "Km/h)")
                    dati.verifiche.Add("Lunghezza massima rettifilo", New List(Of String) From {"KO", Math.Round(l, 4) & "m", "", Math.Round(lMax, 4) & "m"})
                    IconaNodoErrore(nodoRettifilo, "STOP")
                End If


                'CERCO LE CURVE PRECEDENTE E SUCCESSIVA E LE CONFRONTO COL RETTIFILO:
                Dim raggio_min_prev = Double.PositiveInfinity
                Dim raggio_min_succ = Double.PositiveInfinity
                Dim raggio_min As Double
                Try
                    ' The first element (pos = 0) has no previous element.
                    If (pos > 0) Then

                        Dim prev_entity As AlignmentEntity = m_Alignment.Entities.GetEntityByOrder(pos - 1)
                        ' Arc means a simple arc. For SpiralCurveSpiral and SpiralCurve the entity is read as AlignmentSCS
                        ' and the radius of its central arc is used.
                        If (prev_entity.EntityType = AlignmentEntityType.Arc) Then
                            Dim arco As AlignmentArc = CType(prev_entity, AlignmentArc)
                            raggio_min_prev = arco.Radius
                        ElseIf (prev_entity.EntityType = AlignmentEntityType.SpiralCurveSpiral Or prev_entity.EntityType = AlignmentEntityType.SpiralCurve) Then
                            Dim scs As AlignmentSCS = CType(prev_entity, AlignmentSCS)
                            raggio_min_prev = scs.Arc.Radius
                        Else
                            ' If the adjacent element is neither an arc nor a
                            ' spiral-curve(-spiral), one more element is looked at. Only a simple
                            ' Arc is accepted there; anything else leaves the radius at infinity.
                            If (pos - 1 > 0) Then
                                prev_entity = m_Alignment.Entities.GetEntityByOrder(pos - 2)
                                If (prev_entity.EntityType = AlignmentEntityType.Arc) Then
                                    Dim arco As AlignmentArc = CType(prev_entity, AlignmentArc)
                                    raggio_min_prev = arco.Radius
                                End If
                            End If
                        End If
                    Else
                        raggio_min_prev = Double.PositiveInfinity
                    End If

                    ' num_elem bounds the forward look-up in the same way pos > 0 bounds the
                    ' backward one.
                    If (pos < num_elem) Then
                        Dim succ_entity As AlignmentEntity = m_Alignment.Entities.GetEntityByOrder(pos + 1)
                        If (succ_entity.EntityType = AlignmentEntityType.Arc) Then
                            Dim arco As AlignmentArc = CType(succ_entity, AlignmentArc)
                            raggio_min_succ = arco.Radius
                        ElseIf (succ_entity.EntityType = AlignmentEntityType.SpiralCurveSpiral Or succ_entity.EntityType = AlignmentEntityType.SpiralCurve) Then
                            Dim scs As AlignmentSCS = CType(succ_entity, AlignmentSCS)
                            raggio_min_succ = scs.Arc.Radius
                        Else
                            ' Mirrors the backward case: when the next element is something else,
                            ' the element after it is tried, and only a simple Arc counts.
                            If (pos + 1 < num_elem) Then
                                succ_entity = m_Alignment.Entities.GetEntityByOrder(pos + 2)
                                If (succ_entity.EntityType = AlignmentEntityType.Arc) Then
                                    Dim arco As AlignmentArc = CType(succ_entity, AlignmentArc)
                                    raggio_min_succ = arco.Radius
                                End If
                            End If
                        End If
                    Else
                        raggio_min_succ = Double.PositiveInfinity
                    End If
                Catch ex As Autodesk.Civil.EntityNotFoundException
                    MsgBox("ERRORE: il tracciato presenta interruzioni / non è continuo", MsgBoxStyle.Critical, "Verifica normativa")
                    writer.Close()
                    Exit Sub
                Catch ex As System.Exception
                    ' This specific HResult gets the same discontinuity message as a missing
                    ' entity. Any other exception shows its own message. Both paths close the
                    ' writer and return.
                    If ex.HResult = -2147024809 Then
                        MsgBox("ERRORE: il tracciato presenta interruzioni / non è continuo", MsgBoxStyle.Critical, "Verifica normativa")
                    Else
                        MsgBox("Errore di sistema - " & ex.Message, MsgBoxStyle.Critical, "Verifica normativa")
                    End If
                    writer.Close()
                    Exit Sub
                End Try
                ' Takes the smaller radius. For example, 500 m before and infinity after gives
                ' raggio_min = 500.
                If (raggio_min_succ < raggio_min_prev) Then
                    raggio_min = raggio_min_succ
                Else
                    raggio_min = raggio_min_prev
                End If


                'AGGIUNGO CHECK: il raggio delle curve adiacenti (se non flessi) DEVE essere superiore alla lunghezza del rettifilo CHE LI COLLEGA
                If (raggio_min < 1000000) Then
                    ' Below 300 m the smaller radius must exceed the tangent length: l = 250 with
                    ' R = 240 is KO. From 300 m upward it must instead be at least 400 m.
                    If (l < 300) Then
                        If (raggio_min > l) Then
                            writer.WriteLine("       > Raggio minore delle due curve collegate maggiore della lunghezza del rettifilo (R=" & Math.Round(raggio_min, 3) & " > L=" & Math.Round(l, 3) & ")")
                            dati.verifiche.Add("Relazione rettifilo <-> curve: raggio minimo", New List(Of String) From {"OK", Math.Round(raggio_min, 4) & "m", Math.Round(l, 4) & "m"})
                        Else
                            writer.WriteLine("**NO** > MIN(R1,R2) delle due curve collegate *NON* è maggiore della lunghezza del rettifilo (R=" & Math.Round(raggio_min, 3) & " <= L=" & Math.Round(l, 3) & ")")
                            dati.verifiche.Add("Relazione rettifilo <-> curve: raggio minimo", New List(Of String) From {"KO", Math.Round(raggio_min, 3) & "m", Math.Round(l, 3) & "m"})
                            IconaNodoErrore(nodoRettifilo, "STOP")
                        End If
                    ElseIf raggio_min >= 400 Then
                        writer.WriteLine("       > MIN(R1,R2) delle due curve collegate maggiore di 400m per rettilineo di lunghezza maggiore di 300m (R=" & Math.Round(raggio_min, 3) & ", L=" & Math.Round(l, 3) & ")")
                        dati.verifiche.Add("Relazione rettifilo <-> curve: raggio minimo", New List(Of String) From {"OK", Math.Round(raggio_min, 4) & "m", "400m"})
                    Else
                        writer.WriteLine("**NO** > MIN(R1,R2) delle due curve collegate minore di 400m per rettilineo di lunghezza maggiore di 300m  (R=" & Math.Round(raggio_min, 3) & ", L=" & Math.Round(l, 3) & ")")
                        dati.verifiche.Add("Relazione rettifilo <-> curve: raggio minimo", New List(Of String) From {"KO", Math.Round(raggio_min, 3) & "m", "400m"})
                        IconaNodoErrore(nodoRettifilo, "STOP")
                    End If
                Else
                    writer.WriteLine("**NO** > Impossibile verificare la relazione tra rettilineo e raggi curve collegate")
                    ' Unlike the other checks, this entry carries only the status and one empty
                    ' value, because there is no radius or length to compare.
                    dati.verifiche.Add("Relazione rettifilo <-> curve: impossibile verificare la relazione tra rettilineo e raggi curve collegate", New List(Of String) From {"KO", ""})
                    IconaNodoErrore(nodoRettifilo, "STOP")
                End If
            End If


        Catch
        End Try
    End Sub

End Class
