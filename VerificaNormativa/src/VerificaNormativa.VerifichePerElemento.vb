' Runs per-element design-rule checks on a Civil 3D alignment: one routine for straights, one for
' spirals, and two overloads that report a spiral which is not a clothoid. Each routine writes a
' text block to the shared StreamWriter, adds a node to the palette's results tree, and fills the
' datiEnt record passed in with stations, speed, length and check outcomes keyed by check name.
' The straight routines read neighbouring entities of m_Alignment by order to find adjacent arc
' radii and spirals. The spiral routine runs the roll, jerk, simplified jerk and optical checks in
' that order. Each outcome list starts with "OK" or "KO" and is followed by the measured value and
' the limits, and a failed check sets the STOP icon on the element's node.
Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.Settings


Partial Public Class VerificaNormativa
    Implements IExtensionApplication


#Region "Verifiche per tipo di elemento"

    ''' <summary>
    ''' Checks one straight: its minimum length against the speed, its maximum length of 22·V, and
    ''' the ratio between its length and the smaller radius of the adjoining curves. A short
    ''' straight is passed to Verifica_Rettifilo_Output, which may still accept it as a flex between
    ''' two spirals. Any exception reaching the outer Catch is swallowed, so the entry in dati stays
    ''' as it was when the exception occurred.
    ''' </summary>
    Private Sub Verifica_Rettifilo(ByVal pos As String, ByVal subelement As String, ByVal oLine As AlignmentSubEntityLine, ByVal speed As Double, ByVal Tree As TreeNodeCollection, _
                                   ByVal writer As System.IO.StreamWriter, ByRef dati As datiEnt, ByVal num_elem As Integer, tipoCalcolo As String)
        Try
            ' The length is the difference between the stations. For example, a straight from
            ' station 100 to station 350 gives 250 m.
            Dim lunghezza As Double = (oLine.EndStation - oLine.StartStation)

            writer.WriteLine()
            writer.WriteLine("ID=" & (pos + 1) & " Rettifilo, da progressiva " & ScriviProgressiva(oLine.StartStation) & " a " & ScriviProgressiva(oLine.EndStation) & " [Lunghezza=" & Math.Round(lunghezza, 3) & "m" & "]")
            writer.WriteLine("       > Velocità = " & Math.Round(speed, 2))
            ' The node goes into myPalette.TreeViewRisultati.Nodes, not into the Tree argument.
            ' Its key, text and Tag all use the 1-based element ID pos + 1.
            Dim TreeRettifilo As TreeNode = myPalette.TreeViewRisultati.Nodes.Add(Convert.ToString(pos + 1), Convert.ToString(pos + 1) & " - Rettifilo")
            TreeRettifilo.Tag = (pos + 1).ToString

            ' When tipoCalcolo is "C", no initial OK icon is set, so the node gets an icon only if
            ' a later check fails.
            If tipoCalcolo <> "C" Then
                IconaNodo(TreeRettifilo, "OK")
            End If

            dati.pos = (pos + 1).ToString : dati.tipo = "Rettifilo"
            dati.progressive.Add("Iniziale", ScriviProgressiva(oLine.StartStation))
            dati.progressive.Add("Finale", ScriviProgressiva(oLine.EndStation))
            dati.progressive.Add("Velocità", Math.Round(speed, 2) & "Km/h")
            dati.progressive.Add("Lunghezza", Math.Round(lunghezza, 3) & "m")

            ' Receives the straight's start and end points, the same progressive dictionary and
            ' the report writer.
            ScriviPuntoInizialeFinale(oLine.StartPoint, oLine.EndPoint, dati.progressive, writer)

            'verifica che sia preceduto e seguito da curve / spirali
            Check_Adjacent_Entity(pos, m_Alignment.Entities, Entita_Succ, TreeRettifilo, writer, dati)

            'Verifica lunghezza minima in funzione della velocità
            Dim lMin As Double = calcolaLunMin(speed)
            ' The minimum length is judged only for design speeds from 40 to 140 km/h. Outside
            ' that range a KO entry is recorded, and it still shows lMin as computed by
            ' calcolaLunMin.
            If speed >= 40 And speed <= 140 Then          'indipendentemente dalla verifica, calcolo le verifiche successive che vanno a vedere la relazione tra raggetto e r1, r2

                If lunghezza >= lMin Then
                    writer.WriteLine("       > Lunghezza MIN del rettifilo OK" & " (maggiore di " & lMin & "m" & " a " & speed & "Km/h" & ")")
                    dati.verifiche.Add("Lunghezza minima rettifilo", New List(Of String)({"OK", Math.Round(lunghezza, 4) & "m", Math.Round(lMin, 4) & "m"}))
                Else
                    ' If the straight is too short, the other routine decides between an
                    ' acceptable reverse-curve flex and a minimum-length KO, and it writes the
                    ' corresponding report line and entry.
                    Verifica_Rettifilo_Output(pos, lunghezza, TreeRettifilo, lMin, speed, writer, dati)
                End If
            Else
                writer.WriteLine("**NO** > La velocità di progetto è " & speed & "Km/h e non compresa tra 40 e 140 Km/h")
                dati.verifiche.Add("Lunghezza minima rettifilo: velocità di progetto è " & speed & "Km/h e non compresa tra 40 e 140 Km/h", New List(Of String)({"KO", Math.Round(lunghezza, 4) & "m", Math.Round(lMin, 4) & "m"}))
                IconaNodoErrore(TreeRettifilo, "STOP")
            End If
            ' The maximum length is checked for every speed, including speeds outside 40–140. For
            ' example, V = 100 km/h gives lMax = 2200 m.
            Dim lMax As Double = 22 * speed
            If lunghezza <= lMax Then
                writer.WriteLine("       > Lunghezza MAX del rettifilo OK" & " (minore di 22*V=" & lMax & "m" & " con V=" & speed & "Km/h" & ")")
                ' The empty third slot keeps the maximum limit in the fourth column, while the
                ' minimum-length entries put their limit in the third.
                dati.verifiche.Add("Lunghezza massima rettifilo", New List(Of String)({"OK", Math.Round(lunghezza, 4) & "m", "", Math.Round(lMax, 4) & "m"}))
            Else
                writer.WriteLine("**NO** > Lunghezza MAX del rettifilo superata" & " (" & lMax & "m" & " MAX a " & speed & "Km/h" & ")")
                dati.verifiche.Add("Lunghezza massima rettifilo", New List(Of String)({"KO", Math.Round(lunghezza, 4) & "m", "", Math.Round(lMax, 4) & "m"}))
                IconaNodoErrore(TreeRettifilo, "STOP")
            End If

            'verifica e trova min (raggio1, raggio2)


            Dim r1 As Double = Double.PositiveInfinity         'se provo a prendere qualcosa di inesistente, essendo il raggio strettamente positivo, imposto un raggio di infinito (retta).
            Dim r2 As Double = Double.PositiveInfinity

            Try
                ' At pos 0 there is no predecessor, so r1 stays infinite. Otherwise an arc, or the
                ' central arc of an SCS or SpiralCurve entity, supplies r1. Failing that, only an
                ' arc two places back is used.
                If pos > 0 Then
                    Dim el As AlignmentEntity = m_Alignment.Entities.GetEntityByOrder(pos - 1)
                    If el.EntityType = AlignmentEntityType.Arc Then      'AlignmentArc
                        r1 = DirectCast(el, AlignmentArc).Radius
                    ElseIf el.EntityType = AlignmentEntityType.SpiralCurveSpiral Or el.EntityType = AlignmentEntityType.SpiralCurve Then  'AlignmentSCS o AlignmentSCC
                        Dim arco As AlignmentSubEntityArc = DirectCast(el, AlignmentSCS).Arc
                        r1 = arco.Radius
                    ElseIf pos - 1 > 0 Then       'Se non l'ho trovato e sono al secondo elemento, posso provare a vedere il precedente e vedere,se è presente, un rettilineo. Continuo quindi a togliere 1.
                        el = m_Alignment.Entities.GetEntityByOrder(pos - 2)
                        If el.EntityType = AlignmentEntityType.Arc Then      'AlignmentArc 
                            r1 = DirectCast(el, AlignmentArc).Radius
                        End If
                    End If
                Else
                    r1 = Double.PositiveInfinity
                End If

                'raggio successivo
                If pos < num_elem Then
                    Dim el As AlignmentEntity = m_Alignment.Entities.GetEntityByOrder(pos + 1)
                    If el.EntityType = AlignmentEntityType.Arc Then
                        r2 = DirectCast(el, AlignmentArc).Radius
                    ElseIf el.EntityType = AlignmentEntityType.SpiralCurveSpiral Or el.EntityType = AlignmentEntityType.SpiralCurve Then
                        Dim arco As AlignmentSubEntityArc = DirectCast(el, AlignmentSCS).Arc
                        r2 = arco.Radius
                    ElseIf pos + 1 < num_elem Then
                        el = m_Alignment.Entities.GetEntityByOrder(pos + 2)
                        If el.EntityType = AlignmentEntityType.Arc Then      'AlignmentArc
                            r2 = DirectCast(el, AlignmentArc).Radius
                        End If
                    End If
                Else
                    r2 = Double.PositiveInfinity
                End If

            Catch excM As Autodesk.Civil.EntityNotFoundException
                ' A missing entity here ends the whole routine after closing the writer. The
                ' remaining relation check is skipped, and nothing more can be written through
                ' this writer.
                MsgBox("ERRORE: il tracciato presenta interruzioni / non è continuo", MsgBoxStyle.Critical, "Verifica normativa")
                writer.Close()
                Exit Sub
            Catch ex As Exception
                If ex.HResult = -2147024809 Then
                    MsgBox("ERRORE: il tracciato presenta interruzioni / non è continuo", MsgBoxStyle.Critical, "Verifica normativa")
                Else
                    MsgBox("Errore di sistema - " & ex.Message, MsgBoxStyle.Critical, "Verifica normativa")
                End If
                writer.Close()
                Exit Sub
            End Try

            Dim rintermedio As Double
            ' rintermedio is the smaller of the two radii. For example, r1 = 500 and r2 = infinity
            ' give 500.
            If r1 > r2 Then rintermedio = r2 Else rintermedio = r1
            'verifico condizioni su rintermedio e lunghezza
            'Se lunghezza < 300: è sufficiente che rintermedio sia più grande della lunghezza (il rettilineo è di raccordo fra le due curve)
            'Se lunghezza >= 300: il raggio intermedio deve essere maggiore di 400
            If rintermedio < 1000000 Then
                ' The routine reaches this point only when at least one adjacent arc radius was
                ' found, since two infinite radii fail the 1,000,000 test. For L = 250 and R = 180
                ' the result is KO because 180 ≤ 250. For L = 400, R must be at least 400, so R =
                ' 450 passes.
                If lunghezza < 300 Then 'Rettif.<300
                    If rintermedio > lunghezza Then                      'se r > l (quindi anche < 1000000): il raggio è maggiore della lunghezza del rettifilo
                        writer.WriteLine("       > Raggio minore delle due curve collegate maggiore della lunghezza del rettifilo (R=" & Math.Round(rintermedio, 3) & " > L=" & Math.Round(lunghezza, 3) & ")")
                        dati.verifiche.Add("Relazione rettifilo <-> curve: raggio minimo", New List(Of String)({"OK", Math.Round(rintermedio, 4) & "m", Math.Round(lunghezza, 4) & "m"}))
                    Else                                                  'altrimenti il raggio è più piccolo
                        writer.WriteLine("**NO** > MIN(R1,R2) delle due curve collegate *NON* è maggiore della lunghezza del rettifilo (R=" & Math.Round(rintermedio, 3) & " <= L=" & Math.Round(lunghezza, 3) & ")")
                        dati.verifiche.Add("Relazione rettifilo <-> curve: raggio minimo", New List(Of String)({"KO", Math.Round(rintermedio, 3) & "m", Math.Round(lunghezza, 3) & "m"}))
                        IconaNodoErrore(TreeRettifilo, "STOP")
                    End If
                Else                  'rettifilo >= 300, gli raccordi devono essere maggiori/uguali a 400
                    If rintermedio >= 400 Then
                        writer.WriteLine("       > MIN(R1,R2) delle due curve collegate maggiore di 400m per rettilineo di lunghezza maggiore di 300m (R=" & Math.Round(rintermedio, 3) & ", L=" & Math.Round(lunghezza, 3) & ")")
                        dati.verifiche.Add("Relazione rettifilo <-> curve: raggio minimo", New List(Of String)({"OK", Math.Round(rintermedio, 4) & "m", "400m"}))
                    Else
                        writer.WriteLine("**NO** > MIN(R1,R2) delle due curve collegate minore di 400m per rettilineo di lunghezza maggiore di 300m  (R=" & Math.Round(rintermedio, 3) & ", L=" & Math.Round(lunghezza, 3) & ")")
                        dati.verifiche.Add("Relazione rettifilo <-> curve: raggio minimo", New List(Of String)({"KO", Math.Round(rintermedio, 3) & "m", "400m"}))
                        IconaNodoErrore(TreeRettifilo, "STOP")
                    End If
                End If
            Else
                ' This is reached when neither side yielded an arc radius, for example a straight
                ' between two straights. The result is recorded as KO.
                writer.WriteLine("**NO** > Impossibile verificare la relazione tra rettilineo e raggi curve collegate")
                dati.verifiche.Add("Relazione rettifilo <-> curve: impossibile verificare la relazione tra rettilineo e raggi curve collegate", New List(Of String)({"KO", ""}))
                IconaNodoErrore(TreeRettifilo, "STOP")
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Called only when a straight is shorter than its minimum length. It accepts the straight if
    ''' it lies between two spirals of opposite direction and is no longer than (A1+A2)/12.5.
    ''' Otherwise it records the minimum-length KO. The uscita flag tells the final block whether
    ''' the flex rule already accepted the straight.
    ''' </summary>
    Private Sub Verifica_Rettifilo_Output(ByVal i As Integer, ByVal l As Double, ByVal NodoCorrente As TreeNode, ByVal lMin As Integer, ByVal speed As Double, ByVal writer As System.IO.StreamWriter _
                                          , ByVal dati As datiEnt)
        Dim uscita As Boolean = False
        Try
            Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor


                'Controllo entita' su indice i
                If i > 0 And i < m_Alignment.Entities.Count - 1 Then            'se l'elemento corrette che sto analizzando è tra il secondo e il penultimo (quindi escluso primo e ultimo). Altrimenti, non avendo l'elemento h-1 (primo) o h+1(ultimo) non posso fare le verifiche seguenti
                    Dim spiralePrec As Boolean
                    Dim spiraleSucc As Boolean
                    ' Neighbours are read only when i is neither the first nor the last index in
                    ' m_Alignment.Entities, because both i - 1 and i + 1 must exist.
                    Dim entPrec As AlignmentEntity = m_Alignment.Entities.GetEntityByOrder(i - 1)
                    Dim entSucc As AlignmentEntity = m_Alignment.Entities.GetEntityByOrder(i + 1)
                    ' The preceding entity counts as a spiral if it is a standalone spiral or if
                    ' its last subentity is a spiral, the part adjoining the straight; the following
                    ' entity likewise by its first subentity.
                    spiralePrec = (entPrec.EntityType = AlignmentEntityType.Spiral Or (entPrec.SubEntityCount > 1 And entPrec(entPrec.SubEntityCount - 1).SubEntityType = AlignmentSubEntityType.Spiral))
                    spiraleSucc = (entSucc.EntityType = AlignmentEntityType.Spiral Or (entSucc.SubEntityCount > 1 And entSucc(0).SubEntityType = AlignmentSubEntityType.Spiral))
                    If spiralePrec And spiraleSucc Then                                     'Se gli elementi h+ 1 e h -1 sono delle spirali / reverse

                        Dim A1 As Double
                        Dim A2 As Double
                        Dim SpiralDirection1 As SpiralDirectionType
                        Dim SpiralDirection2 As SpiralDirectionType
                        ' A and the direction come either from the standalone spiral or from the
                        ' spiral subentity that touches the straight. That is the last subentity
                        ' of the preceding entity and the first subentity of the following one.
                        If entPrec.EntityType = AlignmentEntityType.Spiral Then
                            Dim t As AlignmentSpiral = entPrec
                            A1 = t.A
                            SpiralDirection1 = t.Direction
                        Else
                            Dim t As AlignmentSubEntitySpiral = entPrec(entPrec.SubEntityCount - 1)
                            A1 = t.A
                            SpiralDirection1 = t.Direction
                        End If

                        If entSucc.EntityType = AlignmentEntityType.Spiral Then
                            Dim t As AlignmentSpiral = entSucc
                            A2 = t.A
                            SpiralDirection2 = t.Direction
                        Else
                            Dim t As AlignmentSubEntitySpiral = entSucc(0)
                            A2 = t.A
                            SpiralDirection2 = t.Direction
                        End If

                        'se le direzioni sono diverse
                        If SpiralDirection1 <> SpiralDirection2 Then
                            ' For example, A1 = 150 and A2 = 100 give a maximum flex length of 20
                            ' m, so a 15 m straight passes.
                            Dim lMaxFlesso As Double = (A1 + A2) / 12.5
                            If l <= lMaxFlesso Then
                                writer.WriteLine("       > rettilineo di flesso massimo consentito ((A1+A2)/12,5)")
                                dati.verifiche.Add("Lunghezza massima rettifilo: flesso massimo consentito", New List(Of String)({"OK", Math.Round(l, 4) & "m", "", Math.Round(lMaxFlesso, 4) & "m"}))

                                ' Only a successful flex check sets uscita. After a failed flex
                                ' check, both the flex KO and the generic minimum-length KO below
                                ' are recorded.
                                uscita = True
                            Else
                                writer.WriteLine("**NO** > Lunghezza MIN del rettifilo non raggiunta" & " (" & lMin & "m" & " MIN a " & speed & "Km/h" & ") e rettilineo di flesso di lunghezza maggiore al massimo consentito ((A1+A2)/12,5)")
                                dati.verifiche.Add("Lunghezza massima rettifilo: flesso massimo consentito", New List(Of String)({"KO", Math.Round(l, 4) & "m", "", Math.Round(lMaxFlesso, 4) & "m"}))
                                IconaNodoErrore(NodoCorrente, "STOP")
                            End If
                        End If

                    End If

                End If


            ' This runs for a short straight at either end of the alignment, one not flanked by
            ' spirals on both sides, one whose spirals share a direction, or one that failed the
            ' flex check.
            If Not uscita Then
                'fuori dal solito caso
                writer.WriteLine("**NO** > Lunghezza MIN del rettifilo non raggiunta" & " (" & lMin & "m" & " MIN a " & speed & "Km/h" & ")")
                dati.verifiche.Add("Lunghezza minima rettifilo", New List(Of String)({"KO", Math.Round(l, 4) & "m", Math.Round(lMin, 4) & "m"}))
                IconaNodoErrore(NodoCorrente, "STOP")
            End If
        Catch ex As System.Exception
            ' Errors are written into the report and flagged on the node instead of being
            ' rethrown, so the caller goes on with the maximum-length and radius checks.
            writer.WriteLine("       > Errore di sistema - " & ex.Message)
            IconaNodoErrore(NodoCorrente, "STOP")
        End Try
    End Sub

    ''' <summary>
    ''' Reports one clothoid, fills dati, and runs four checks in order: roll, jerk, simplified jerk
    ''' and optical. It returns the node it created so the caller can keep a reference to it. The
    ''' display ID joins pos + 1 with subelement, which tells apart the spirals inside a compound
    ''' entity.
    ''' </summary>
    Private Function Verifica_Clotoide_Output(ByVal pos As Integer, ByVal subelement As String, ByVal StartStation As Double, ByVal EndStation As Double, ByVal A As Double,
                                              ByVal Rin As Double, ByVal Rout As Double, ByVal speed As Double, ByVal StartPoint As Point2d, ByVal EndPoint As Point2d, ByVal Tree As TreeNodeCollection, ByVal writer As System.IO.StreamWriter, ByVal dati As datiEnt) As TreeNode

        Dim lunghezza As Double = EndStation - StartStation
        writer.WriteLine()
        writer.WriteLine("ID=" & pos + 1 & subelement & " Curva a raggio variabile, da progressiva " & ScriviProgressiva(StartStation) &
                         " a " & ScriviProgressiva(EndStation) & " [Lunghezza=" & Math.Round(lunghezza, 3) & "m" & ", A=" & Math.Round(A, 3) & "]")

        ' The report prints the speed unrounded, while dati.progressive stores it rounded to two
        ' decimals.
        writer.WriteLine("       > Velocità impostata = " & speed & "Km/h)")

        Dim TreeClothoid As TreeNode = myPalette.TreeViewRisultati.Nodes.Add(Convert.ToString(pos + 1) & subelement, Convert.ToString(pos + 1) & subelement & " - Curva a raggio variabile")
        TreeClothoid.Tag = (pos + 1).ToString + subelement
        IconaNodo(TreeClothoid, "OK")

        dati.pos = (pos + 1).ToString + subelement : dati.tipo = "Curva a raggio variabile"
        dati.progressive.Add("Iniziale", ScriviProgressiva(StartStation))
        dati.progressive.Add("Finale", ScriviProgressiva(EndStation))
        dati.progressive.Add("Velocità", Math.Round(speed, 2) & "Km/h")
        dati.progressive.Add("Lunghezza", Math.Round(lunghezza, 3) & "m")
        dati.progressive.Add("A", Math.Round(A, 3))
        ScriviPuntoInizialeFinale(StartPoint, EndPoint, dati.progressive, writer)

        ' A is also recorded in dati.editabili, formatted with one decimal. For example, 123.456
        ' becomes "123.5".
        dati.editabili.Add("A", A.ToString("0.0"))

        ' The roll and jerk checks get the ID "pos+1.subelement", while the simplified jerk and
        ' optical checks get only pos + 1.
        Check_Criterio_Rollio(StartStation, EndStation, (pos + 1).ToString & "." & subelement, TreeClothoid, A, speed, Rin, Rout, writer, dati)
        Check_Limitazione_Contraccolpo(StartStation, EndStation, (pos + 1).ToString & "." & subelement, TreeClothoid, A, speed, Rin, Rout, writer, dati)
        Check_Limitazione_Contraccolpo_semplificata(StartStation, EndStation, (pos + 1).ToString, TreeClothoid, A, speed, Rin, Rout, writer, dati)
        Check_Criterio_Ottico((pos + 1).ToString, TreeClothoid, A, Rin, Rout, writer, dati) 'lo fa lui, A è solo informativo

        Return TreeClothoid
    End Function

    ''' <summary>
    ''' Reports a spiral subentity that is not a clothoid. No geometric check runs; the node gets
    ''' the STOP icon straight away. dati receives the stations and length, but no speed and no A
    ''' value.
    ''' </summary>
    Private Sub Not_A_Clothoid(ByVal pos As String, ByVal subelement As String, ByVal oSpiral As AlignmentSubEntitySpiral, ByVal Tree As TreeNodeCollection, _
                           ByVal writer As System.IO.StreamWriter, ByVal dati As datiEnt)
        Dim lunghezza As Double = (oSpiral.EndStation - oSpiral.StartStation)
        writer.WriteLine()
        writer.WriteLine("ID=" & (pos + 1) & subelement & " Curva a raggio variabile - NON è una clotoide, da progressiva " & ScriviProgressiva(oSpiral.StartStation) & " a " & ScriviProgressiva(oSpiral.EndStation) & " [Lunghezza=" & Math.Round(lunghezza, 3) & "]")
        writer.WriteLine("**NO** > La curva a raggio variabile non è una clotoide!!!")
        Dim TreeClothoid As TreeNode = myPalette.TreeViewRisultati.Nodes.Add(Convert.ToString(pos + 1) & subelement, Convert.ToString(pos + 1) & subelement & " - Curva a raggio variabile NON clotoide")
        TreeClothoid.Tag = (pos + 1).ToString + subelement
        IconaNodo(TreeClothoid, "STOP")

        dati.pos = (pos + 1).ToString + subelement : dati.tipo = "Curva a raggio variabile NON clotoide"
        dati.progressive.Add("Iniziale", ScriviProgressiva(oSpiral.StartStation))
        dati.progressive.Add("Finale", ScriviProgressiva(oSpiral.EndStation))
        dati.progressive.Add("Lunghezza", Math.Round(lunghezza, 3) & "m")

        ScriviPuntoInizialeFinale(oSpiral.StartPoint, oSpiral.EndPoint, dati.progressive, writer)
    End Sub

    ''' <summary>
    ''' Overload for a standalone AlignmentSpiral entity. It produces the same report lines, node
    ''' and dati entries as the subentity version.
    ''' </summary>
    Private Sub Not_A_Clothoid(ByVal pos As String, ByVal subelement As String, ByVal oSpiral As AlignmentSpiral, ByVal Tree As TreeNodeCollection, _
                           ByVal writer As System.IO.StreamWriter, ByVal dati As datiEnt)
        Dim lunghezza As Double = (oSpiral.EndStation - oSpiral.StartStation)
        writer.WriteLine()
        writer.WriteLine("ID=" & (pos + 1) & subelement & " Curva a raggio variabile - NON è una clotoide, da progressiva " & ScriviProgressiva(oSpiral.StartStation) & " a " & ScriviProgressiva(oSpiral.EndStation) & " [Lunghezza=" & Math.Round(lunghezza, 3) & "]")
        writer.WriteLine("**NO** > La curva a raggio variabile non è una clotoide!!!")
        Dim TreeClothoid As TreeNode = myPalette.TreeViewRisultati.Nodes.Add(Convert.ToString(pos + 1) & subelement, Convert.ToString(pos + 1) & subelement & " - Curva a raggio variabile NON clotoide")
        TreeClothoid.Tag = (pos + 1).ToString + subelement
        IconaNodo(TreeClothoid, "STOP")

        dati.pos = (pos + 1).ToString + subelement : dati.tipo = "Curva a raggio variabile NON clotoide"
        dati.progressive.Add("Iniziale", ScriviProgressiva(oSpiral.StartStation))
        dati.progressive.Add("Finale", ScriviProgressiva(oSpiral.EndStation))
        dati.progressive.Add("Lunghezza", Math.Round(lunghezza, 3) & "m")

        ScriviPuntoInizialeFinale(oSpiral.StartPoint, oSpiral.EndPoint, dati.progressive, writer)
    End Sub

#End Region

End Class
