' Checks single alignment and profile elements against design limits and records the results:
' symmetric parabolic vertical curves, profile tangents (livellette), alignment straights, and
' entries for element types without checks. Each routine receives a position, the element, a
' tree-node collection, an open report writer and the Vmax/Vmin speeds. It writes a header and
' measured values to the report and adds a node keyed pos+1. Verified elements start that node as
' OK and downgrade it with IconaNodoErrore on any failing check. Measured values go into a
' datiEnt's progressive dictionary and pass/fail lists into its verifiche dictionary, and the
' datiEnt is appended to the shared m_listaDati. Limits come from leggeXML, keyed by the standard
' name that ReadObjectXDATA("NE") returns.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.ApplicationServices
Imports System.Globalization.CultureInfo
Imports System.Data.SqlTypes

Partial Public Class mirafen
    Implements IExtensionApplication

    'Verifica raccordo Altimetrico Parabolico
    Private Sub verificaAltimetricaParabolaSimmetrica(ByVal pos As Integer, ByVal oC As ProfileParabolaSymmetric, ByVal nodi As TreeNodeCollection, ByVal writer As IO.StreamWriter, ByVal Vmax As Double, ByVal Vmin As Double)
        ' Any exception is written to the report and marks the tree node, but the datiEnt is never
        ' added to m_listaDati.
        Dim n As TreeNode = Nothing
        Try

            'recupera pk iniziale e finale parabola
            Dim Lunghezza As Double = oC.EndStation - oC.StartStation
            ' The radius feeds the acceleration, minimum-radius and acceleration-limit checks
            ' below. With a zero radius, Vmax²/(12.96·0) is infinite for a positive Vmax, so both
            ' the radius check and the acceleration check report KO.
            Dim RaggioRC As Double = oC.Radius

            Dim dati As datiEnt
            ' The standard name stored under XDATA key "NE" chooses the rule set that every
            ' leggeXML lookup below reads from. Each verifica routine reads it again rather than
            ' receiving it as a parameter.
            Dim normativa As String = ReadObjectXDATA("NE")

            For Each cant As CANTCurve In m_Alignment.CANTCurves
                'cerco se c'è una trasizione che agisce sul cant
                If Math.Abs(cant.StartStation - oC.StartStation) < 0.1 Then
                    Dim station = cant.CANTCriticalStations.Where(Function(x) x.StationType = Autodesk.Civil.SuperelevationCriticalStationType.BeginFullCant).FirstOrDefault
                    If station Is Nothing Then Exit For
                    Dim CantSX = station.AppliedCANT
                    Exit For
                End If
            Next

            dati = New datiEnt

            ' The dictionaries must exist before any Add below. Because the keys are fixed
            ' strings, adding the same key twice would throw and send control to the Catch.
            dati.progressive = New Dictionary(Of String, String)
            dati.verifiche = New Dictionary(Of String, List(Of String))
            dati.editabili = New Dictionary(Of String, String)

            'Scrive i dati nel file txt degli errori
            writer.WriteLine()
            ' The report header carries the 1-based id pos+1, which is also the tree-node key and
            ' dati.pos, so the report line, the node and the stored entry can be matched to each
            ' other.
            writer.WriteLine("ID=" & pos + 1 & " Raccordo altimetrico parabolico, da progressiva " & ScriviProgressiva(oC.StartStation) & " a " & ScriviProgressiva(oC.EndStation) & " [Lunghezza=" & Math.Round(Lunghezza, 4) & "m" & ", Raggio=" & Math.Round(RaggioRC, 4) & "m]")
            writer.WriteLine("       > Vmax = " & Math.Round(Vmax, 2) & "Km/h")
            writer.WriteLine("       > Vmin = " & Math.Round(Vmin, 2) & "Km/h")

            'Aggiunge il nodo nell'ActiveXTreeView
            n = nodi.Add(Convert.ToString(pos + 1), Convert.ToString(pos + 1) & " - Raccordo altimetrico parabolico")
            ' Tag holds pos+1 as an Integer here, while verificaRettifilo stores it as a String
            ' and the unsupported-element routines store the entity id text. Code that reads Tag
            ' must accept each of these forms.
            n.Tag = pos + 1 'Conterrà il ritorno progressiva iniziale dello sviluppo
            ' The node starts as OK. Each failing check below calls IconaNodoErrore on this same
            ' node, and so does the Catch if an exception occurs after this point.
            IconaNodo(n, "OK")

            'Scrive i parametri negli archivi
            dati.id = oC.EntityId
            dati.pos = pos + 1 'Numerazione parametri progressiva
            dati.tipo = "Raccordo altimetrico parabolico" 'Tipo di raccordo
            dati.progressive.Add("Iniziale", ScriviProgressiva(oC.StartStation))
            dati.progressive.Add("Finale", ScriviProgressiva(oC.EndStation))
            dati.progressive.Add("Vmax", Math.Round(Vmax, 2) & "Km/h")
            dati.progressive.Add("VMin", Math.Round(Vmin, 2) & "Km/h")
            dati.progressive.Add("Lunghezza", Math.Round(Lunghezza, 4) & "m")
            dati.progressive.Add("Raggio", Math.Round(RaggioRC, 4) & "m")

            '----------PARAMETRI CINEMATICI------------
            'Scrive parametri cinematici dell'elemento verifica altimetrica
            writer.WriteLine("Parametri Cinematici")

            'CALCOLO ACCELERAZIONE verticale
            '---------------------------------------------------------------------------------------------------------
            ' Calcola anche l'accelerazione verticale al cambio pendenza e dato che è legata direttamente al raggio lo calcola una volta sola
            Dim _av As Double = (Math.Pow(Vmax, 2) / (12.96 * RaggioRC)) 'calcola av 1 al km/h
            '---------------------------------------------------------------------------------------------------------
            dati.progressive.Add("Accelerazione verticale", Math.Round(_av, 4) & "m/s2") 'accelerazione espressa in m/s2 al cambio pendenza
            ' 12.96 is 3.6 squared, which turns km/h into m/s. For example, Vmax 120 km/h on a
            ' 10000 m radius gives 14400/(12.96·10000) ≈ 0.1111 m/s2.
            writer.WriteLine("       > Accelerazione verticale = " & Math.Round(_av, 4) & "m/s2")

            '----------------VERIFICA NORMATIVA-----------------
            writer.WriteLine("Verifica Normativa")

            'VERIFICA 1 LUNGHEZZA MINIMA RACCORDO ALTIMETRICO PARABOLICO
            '-----------------------------------------------------------------------------
            Dim LMINPARAB As Double = 20 ' 20m lunghezza rettifilo normativa
            '-----------------------------------------------------------------------------
            If Lunghezza >= LMINPARAB Then
                ' This 20 m minimum is fixed in code, not read through leggeXML, so it is the same
                ' for every standard. A curve exactly 20 m long passes.
                writer.WriteLine("       > Lunghezza MIN del raccordo altimetrico parabolico OK (maggiore di " & LMINPARAB & "m)")
                ' Minimum-type entries are lists of {status, measured, limit}. Maximum-type
                ' entries further down insert an empty third item and put the limit fourth, so a
                ' reader must take the limit from the position that matches the kind of check.
                dati.verifiche.Add("Lunghezza minima del raccordo altimetrico parabolico", New List(Of String) From {"OK", Math.Round(Lunghezza, 4) & "m", Math.Round(LMINPARAB, 4) & "m"})
            Else
                writer.WriteLine("       > Lunghezza MIN del raccordo altimetrico parabolico NON verificata (minore di " & LMINPARAB & "m)")
                dati.verifiche.Add("Lunghezza minima del raccordo altimetrico parabolico", New List(Of String) From {"KO", Math.Round(Lunghezza, 4) & "m", Math.Round(LMINPARAB, 4) & "m"})
                IconaNodoErrore(n, "STOP") 'Segnala errore sulla treeview
            End If

            ' Among the routines here only this one fills editabili, with the radius at one
            ' decimal in the current culture. For example, 9999.96 becomes 10000.0 with the
            ' culture's decimal separator.
            dati.editabili.Add("Raggio", RaggioRC.ToString("0.0"))
            'VERIFICA 2 RAGGIO MINIMO RC PARABOLICO
            '-----------------------------------------------------------------------------
            Dim ver2 As Double
            '---------------------------------------------------------------------------------------------------------
            '
            ' Raggio minimo raccordo altimetrico parabolico
            ' Rmin_raccordo = avmax * V^2
            '
            '---------------------------------------------------------------------------------------------------------
            ver2 = Math.Pow(Vmax, 2) * CDbl(leggeXML(normativa, "VERIFICAALTIMETRICAFERR", "Raggio_minimo_curve_altimetriche_fattore", If(oC.CurveType = VerticalCurveType.Crest, "dossi", "sacche")))
            ' The speed-based radius, Vmax² times the "fattore" value, is raised to the fixed
            ' "Raggio_minimo_curve_altimetriche" floor when it is smaller. Both lookups use
            ' "dossi" for crest curves and "sacche" for every other curve type. For example, a
            ' product of 4000 m against a 5000 m floor gives ver2 = 5000.
            If ver2 < CDbl(leggeXML(normativa, "VERIFICAALTIMETRICAFERR", "Raggio_minimo_curve_altimetriche", If(oC.CurveType = VerticalCurveType.Crest, "dossi", "sacche"))) Then ver2 = CDbl(leggeXML(normativa, "VERIFICAALTIMETRICAFERR", "Raggio_minimo_curve_altimetriche", If(oC.CurveType = VerticalCurveType.Crest, "dossi", "sacche")))
            '---------------------------------------------------------------------------------------------------------
            If RaggioRC >= ver2 Then
                writer.WriteLine("       > Raggio del raccordo altimetrico parabolico OK (maggiore di " & Math.Round(ver2, 4) & "m)")
                dati.verifiche.Add("Raggio minimo del raccordo altimetrico parabolico", New List(Of String) From {"OK", Math.Round(RaggioRC, 4) & "m", Math.Round(ver2, 4) & "m"})
            Else
                writer.WriteLine("       > Raggio del raccordo altimetrico parabolico NON verificato (minore di " & Math.Round(ver2, 4) & "m)")
                dati.verifiche.Add("Raggio minimo del raccordo altimetrico parabolico", New List(Of String) From {"KO", Math.Round(RaggioRC, 4) & "m", Math.Round(ver2, 4) & "m"})
                IconaNodoErrore(n, "STOP") 'Segnala errore sulla treeview
            End If

            'VERIFICA 3 VERIFICA DELL'ACCELERAZIONE VERTICALE DEL RACCORDO
            '-----------------------------------------------------------------------------
            Dim Amax As Double
            '---------------------------------------------------------------------------------------------------------
            '
            ' accelerazione verticale massima
            ' Amax = (VMAX / 3,6)^2 / Rmin_raccordo = V^2 / (12.96 * Rmin_raccordo)
            '
            '---------------------------------------------------------------------------------------------------------
            Amax = (Math.Pow(Vmax, 2) / (12.96 * ver2))
            '---------------------------------------------------------------------------------------------------------
            If _av <= Amax Then
                ' Amax uses the same Vmax²/12.96 numerator as _av but divides by ver2. So, for
                ' positive radii, _av <= Amax holds exactly when RaggioRC >= ver2, and this check
                ' gives the same outcome as the radius check.
                writer.WriteLine("       > Accelerazione verticale MAX del raccordo altimetrico parabolico OK (minore di " & Math.Round(Amax, 4) & "m/s2)")
                dati.verifiche.Add("Accelerazione verticale massima", New List(Of String) From {"OK", Math.Round(_av, 4) & "m/s2", "", Math.Round(Amax, 4) & "m/s2"})
            Else
                writer.WriteLine("       > Accelerazione verticale MAX del raccordo altimetrico parabolico NON verificata (maggiore di " & Math.Round(Amax, 4) & "m/s2)")
                dati.verifiche.Add("Accelerazione verticale massima", New List(Of String) From {"KO", Math.Round(_av, 4) & "m/s2", "", Math.Round(Amax, 4) & "m/s2"})
                IconaNodoErrore(n, "STOP") 'Segnala errore sulla treeview
            End If

            'VERIFICA 4 COMPATIBILITA' RACCORDI PLANOALTIMETRICI
            '-----------------------------------------------------------------------------
            Dim ver4 As Boolean = True 'Flag confronto planoaltimetrico
            'Confrontarza raccordo parabola con sviluppi planimetrici
            For k = oC.StartStation To oC.EndStation + 0.999
                ' The loop steps one station unit from StartStation, and the last step is cut back
                ' to EndStation. For example, 100.5 to 103.2 checks 100.5, 101.5, 102.5 and 103.2;
                ' a plan change shorter than a unit between samples is not seen.
                Dim i As Double = Math.Min(k, oC.EndStation)
                ' EntityAtStation returns the whole horizontal entity that contains the sample
                ' station. If it throws, the Catch ends the routine after the earlier checks have
                ' already been written to the report.
                Dim ent As AlignmentEntity = m_Alignment.Entities.EntityAtStation(i)
                ' Simple arcs, spirals and the listed compound types fail compatibility as soon as
                ' any sample lands in them. Plain line entities match neither this test nor the
                ' next one, so they pass.
                If ent.EntityType = AlignmentEntityType.Arc Or ent.EntityType = AlignmentEntityType.Spiral Or ent.EntityType = AlignmentEntityType.SpiralCurve Or ent.EntityType = AlignmentEntityType.SpiralCurveSpiral Or ent.EntityType = AlignmentEntityType.SpiralCurveSpiralCurveSpiral Or ent.EntityType = CType(277, AlignmentEntityType) Or ent.EntityType = AlignmentEntityType.SpiralCurveSpiralSpiralCurveSpiral Or ent.EntityType = AlignmentEntityType.SpiralSpiral Or ent.EntityType = AlignmentEntityType.SpiralSpiralCurve Or ent.EntityType = AlignmentEntityType.SpiralSpiralCurveSpiralSpiral Or ent.EntityType = CType(276, AlignmentEntityType) Or ent.EntityType = AlignmentEntityType.CurveReverseCurve Then
                    ' A single curved sample is enough: ver4 becomes False and the station loop
                    ' stops.
                    ver4 = False
                    Exit For
                End If
                ' Compound types that contain a line are checked sub-entity by sub-entity. The
                ' vertical curve may overlap their straight part but not their arc or spiral part.
                If ent.EntityType = AlignmentEntityType.LineSpiral Or ent.EntityType = AlignmentEntityType.CurveLineCurve Or ent.EntityType = AlignmentEntityType.SpiralLine Or ent.EntityType = AlignmentEntityType.SpiralLineSpiral Then
                    For j = 0 To ent.SubEntityCount - 1
                        Dim _sub As AlignmentSubEntity = ent(j)
                        ' Both ends of the range are inclusive, so a sample exactly on a line/arc
                        ' junction matches both sub-entities and fails if either one is curved.
                        If i >= _sub.StartStation And i <= _sub.EndStation Then
                            If _sub.SubEntityType = AlignmentSubEntityType.Arc Or _sub.SubEntityType = AlignmentSubEntityType.Spiral Then
                                ver4 = False
                                ' This Exit For leaves only the sub-entity loop. The station loop
                                ' keeps sampling, but nothing resets ver4 to True, so the result
                                ' stays KO.
                                Exit For
                            End If
                        End If
                    Next
                End If
            Next
            '-----------------------------------------------------------------------------
            If ver4 = True Then
                writer.WriteLine("       > Compatibilità planoaltimetrica OK")
                ' This check stores OK/NO in place of a measured value and keeps the four-item
                ' layout with empty slots for the limit.
                dati.verifiche.Add("Compatibilità planoaltimetrica", New List(Of String) From {"OK", "OK", "", ""})
            Else
                writer.WriteLine("       > Compatibilità planoaltimetrica NON verificata")
                dati.verifiche.Add("Compatibilità planoaltimetrica", New List(Of String) From {"KO", "NO", "", ""})
                IconaNodoErrore(n, "STOP") 'Segnala errore sulla treeview
            End If

            ' The entry is stored only after all four checks have run without an exception.
            m_listaDati.Add(dati)

        Catch ex As System.Exception
            writer.WriteLine("       > Errore di sistema - " & ex.Message)
            If n IsNot Nothing Then IconaNodoErrore(n, "STOP")
        End Try
    End Sub

    'contrassegna il rettifilo dei tangenti su treview e txt degli errori
    Private Sub verificaAltimetricaRettifilo(ByVal pos As Integer, ByVal oLine As ProfileTangent, ByVal nodi As TreeNodeCollection, ByVal writer As IO.StreamWriter, ByVal Vmax As Double, ByVal Vmin As Double)
        ' As in the parabolic check, n stays Nothing until the node is added. A failure before
        ' that point leaves only the report message, with no node marked.
        Dim n As TreeNode = Nothing
        Try

            'recupera pk iniziale e finale elemento
            Dim Lunghezza As Double = oLine.EndStation - oLine.StartStation

            Dim dati As datiEnt
            Dim normativa As String = ReadObjectXDATA("NE")
            ' The traffic type read from XDATA key "Traffico" decides which maximum-grade
            ' attribute is looked up further down.
            Dim tipoTraffico As String = ReadObjectXDATA("Traffico")

            'Setta la pendenza del tangente
            Dim pendenza As Double = oLine.Grade * 1000

            dati = New datiEnt

            dati.progressive = New Dictionary(Of String, String)
            dati.verifiche = New Dictionary(Of String, List(Of String))

            'Scrive i dati nel file txt degli errori
            writer.WriteLine()
            writer.WriteLine("ID=" & pos + 1 & " Livelletta, da progressiva " & ScriviProgressiva(oLine.StartStation) & " a " & ScriviProgressiva(oLine.EndStation) & " [Lunghezza=" & Math.Round(Lunghezza, 4) & "m]")
            writer.WriteLine("       > Vmax = " & Math.Round(Vmax, 2) & "Km/h")
            writer.WriteLine("       > Vmin = " & Math.Round(Vmin, 2) & "Km/h")
            ' Grade is a ratio, so multiplying by 1000 gives per mille: a grade of 0.012 prints as
            ' 12‰, and a falling grade stays negative.
            writer.WriteLine("       > Pendenza = " & Math.Round(pendenza, 2) & "‰")

            'Aggiunge il nodo nell'ActiveXTreeView
            n = nodi.Add(Convert.ToString(pos + 1), Convert.ToString(pos + 1) & " - Livelletta")
            n.Tag = pos + 1 'Conterrà il ritorno progressiva iniziale dello sviluppo
            IconaNodo(n, "OK")

            'Scrive i parametri negli archivi
            dati.id = oLine.EntityId
            dati.pos = pos + 1 'Numerazione parametri progressiva
            dati.tipo = "Livelletta" 'Tipo di raccordo
            dati.progressive.Add("Iniziale", ScriviProgressiva(oLine.StartStation))
            dati.progressive.Add("Finale", ScriviProgressiva(oLine.EndStation))
            dati.progressive.Add("Vmax", Math.Round(Vmax, 2) & "Km/h")
            dati.progressive.Add("VMin", Math.Round(Vmin, 2) & "Km/h")
            dati.progressive.Add("Pendenza", Math.Round(pendenza, 2) & "‰")
            dati.progressive.Add("Lunghezza", Math.Round(Lunghezza, 4) & "m")

            '----------------VERIFICA NORMATIVA-----------------
            writer.WriteLine("Verifica Normativa")

            '1 VERIFICA LUNGHEZZA MINIMA LIVELLETTA (20m)
            Dim ver1 As Double
            ' The first minimum length is read from the standard's "Lunghezza_minima_livellette"
            ' entry with an empty attribute. CDbl turns the returned text into a number, and text
            ' that does not convert raises an exception that lands in the Catch.
            ver1 = CDbl(leggeXML(normativa, "VERIFICAALTIMETRICAFERR", "Lunghezza_minima_livellette", ""))
            If Lunghezza >= ver1 Then
                writer.WriteLine("       > Lunghezza MIN della livelletta (20m) OK  (maggiore di " & ver1 & "m)")
                dati.verifiche.Add("Lunghezza minima livelletta (20m)", New List(Of String) From {"OK", Math.Round(Lunghezza, 4) & "m", Math.Round(ver1, 4) & "m"})
            Else
                writer.WriteLine("       > Lunghezza MIN della livelletta NON verificata (minore di " & ver1 & "m)")
                dati.verifiche.Add("Lunghezza minima livelletta (20m)", New List(Of String) From {"KO", Math.Round(Lunghezza, 4) & "m", Math.Round(ver1, 4) & "m"})
                IconaNodoErrore(n, "STOP")
            End If

            '2 VERIFICA LUNGHEZZA MINIMA LIVELLETTA (V/2)
            ver1 = Vmax / 2
            ' The second limit takes the speed number as metres and halves it: at Vmax 160 km/h
            ' the grade must be at least 80 m long. ver1 is reused, so the previous limit is
            ' overwritten.
            If Lunghezza >= ver1 Then
                writer.WriteLine("       > Lunghezza MIN della livelletta OK (maggiore di " & ver1 & "m a " & Vmax & "Km/h)")
                ' The verifiche key embeds Vmax, e.g. "Lunghezza minima livelletta (160Km/h)", so
                ' it cannot clash with the first length key.
                dati.verifiche.Add("Lunghezza minima livelletta (" & Vmax & "Km/h)", New List(Of String) From {"OK", Math.Round(Lunghezza, 4) & "m", Math.Round(ver1, 4) & "m"})
            Else
                writer.WriteLine("       > Lunghezza MIN della livelletta NON verificata (minore di " & ver1 & "m a " & Vmax & "Km/h)")
                dati.verifiche.Add("Lunghezza minima livelletta (" & Vmax & "Km/h)", New List(Of String) From {"KO", Math.Round(Lunghezza, 4) & "m", Math.Round(ver1, 4) & "m"})
                IconaNodoErrore(n, "STOP")
            End If

            'VERIFICA Pendenza MAX livelletta
            ver1 = CDbl(leggeXML(normativa, "VERIFICAALTIMETRICAFERR", "Pendenza_massima_livellette", If(tipoTraffico = "Traffico Misto", "traffico_misto", "traffico_passeggeri")))
            ' Comparing absolute values treats rising and falling grades alike: −15‰ against a 12‰
            ' limit is KO, and exactly 12‰ is OK.
            If Math.Abs(pendenza) <= Math.Abs(ver1) Then
                writer.WriteLine("       > Pendenza MAX della livelletta OK (minore di " & ver1 & "‰)")
                dati.verifiche.Add("Pendenza massima livelletta", New List(Of String) From {"OK", Math.Round(pendenza, 2) & "‰", "", Math.Round(ver1, 2) & "‰"})
            Else
                writer.WriteLine("       > Pendenza MAX della livelletta NON verificata (maggiore di " & ver1 & "‰)")
                dati.verifiche.Add("Pendenza massima livelletta", New List(Of String) From {"KO", Math.Round(pendenza, 2) & "‰", "", Math.Round(ver1, 2) & "‰"})
                IconaNodoErrore(n, "STOP")
            End If

            ' The entry is stored only when all three checks have run without an exception.
            m_listaDati.Add(dati)


        Catch ex As System.Exception
            writer.WriteLine("       > Errore di sistema - " & ex.Message)
            If n IsNot Nothing Then IconaNodoErrore(n, "STOP")
        End Try
    End Sub


    'Inserisce elementi non supportati
    Private Sub elementoNonSupportato(ByVal pos As Integer, ByVal ent As AlignmentEntity, ByVal nodi As TreeNodeCollection, ByVal writer As IO.StreamWriter, ByVal Vmax As Double, ByVal Vmin As Double)
        ' This Catch is empty, so a failure writes no error message. Whatever was already written
        ' or marked stays, and no entry reaches m_listaDati.
        Try

            'Scrive i parametri negli archivi
            Dim dati As New datiEnt
            dati.progressive = New Dictionary(Of String, String)
            dati.verifiche = New Dictionary(Of String, List(Of String))

            ' The description joins the .NET class name with the EntityType value, so any
            ' alignment entity can be reported without a branch for each type.
            Dim _Stringa As String = " Elemento di tipo non supportato: [" & ent.GetType.ToString & " (" & ent.EntityType & ")]"

            'Scrive i dati nel file txt degli errori
            writer.WriteLine()
            writer.WriteLine("ID=" & pos + 1 & _Stringa)

            'Aggiunge il nodo nella treeview
            Dim n = nodi.Add(Convert.ToString(pos + 1), Convert.ToString(pos + 1) & " - Elemento non supportato:" & ent.GetType.ToString & " (" & ent.EntityType & ")")
            ' Tag holds the entity id text, not pos+1 as the verified elements use.
            n.Tag = ent.EntityId.ToString 'lo riempo con l'id dell'elemento
            ' Unsupported elements are marked STOP straight away, with no OK state first.
            IconaNodoErrore(n, "STOP")

            ' dati.pos also takes the entity id text here, while verified elements store the
            ' sequence number pos+1.
            dati.pos = ent.EntityId.ToString()
            dati.tipo = "Elemento non supportato" 'Tipo di raccordo

            ' The implicit conversion to AlignmentCurve supplies the stations. If ent is not an
            ' AlignmentCurve, the conversion throws and the empty Catch swallows it, leaving the
            ' report line and STOP node without a stored entry.
            Dim line As AlignmentCurve = ent
            Dim _lunghezza As Double = line.EndStation - line.StartStation
            dati.progressive.Add("Lunghezza", Math.Round(_lunghezza, 4) & "m")
            ' Only Lunghezza goes into progressive; no verifiche are recorded for unsupported
            ' elements.
            m_listaDati.Add(dati)


        Catch ex As System.Exception
        End Try
    End Sub

    'Inserisce elementi non previsti
    Private Sub elementoNonSupportatoAltimetrica(ByVal pos As Integer, ByVal ent As ProfileEntity, ByVal nodi As TreeNodeCollection, ByVal writer As IO.StreamWriter, ByVal Vmax As Double, ByVal Vmin As Double)
        ' Follows the same steps as elementoNonSupportato, but ProfileEntity exposes its stations
        ' directly, so no conversion is involved.
        Try

            'Scrive i parametri negli archivi
            Dim dati As New datiEnt
            dati.progressive = New Dictionary(Of String, String)
            dati.verifiche = New Dictionary(Of String, List(Of String))

            Dim _Stringa As String = " Elemento di tipo non supportato: [" & ent.GetType.ToString & " (" & ent.EntityType & ")]"

            'Scrive i dati nel file txt degli errori
            writer.WriteLine()
            writer.WriteLine("ID=" & pos + 1 & _Stringa)

            'Aggiunge il nodo nella treeview
            Dim n = nodi.Add(Convert.ToString(pos + 1), Convert.ToString(pos + 1) & " - Elemento non supportato:" & ent.GetType.ToString & " (" & ent.EntityType & ")")
            n.Tag = ent.EntityId.ToString 'lo riempo con l'id dell'elemento
            IconaNodoErrore(n, "STOP")

            ' As for alignment entities, dati.pos holds the entity id text rather than pos+1.
            dati.pos = ent.EntityId.ToString()
            dati.tipo = "Elemento non supportato" 'Tipo di raccordo

            Dim _lunghezza As Double = ent.EndStation - ent.StartStation
            dati.progressive.Add("Lunghezza", Math.Round(_lunghezza, 4) & "m")
            m_listaDati.Add(dati)


        Catch ex As System.Exception
        End Try
    End Sub

    'contrassegna il rettifilo dei tangenti su treeview e txt degli errori
    Private Sub verificaRettifilo(ByVal pos As Integer, ByVal oLine As AlignmentLine, ByVal nodi As TreeNodeCollection, ByVal writer As IO.StreamWriter, ByVal Vmax As Double, ByVal Vmin As Double)
        Dim n As TreeNode = Nothing
        Try

            'recupera pk iniziale e finale elemento
            Dim Lunghezza As Double = oLine.EndStation - oLine.StartStation

            ' Only the minimum-length limit is read here, and it comes from section
            ' "VERIFICAFERROVIARIA" rather than the "VERIFICAALTIMETRICAFERR" section the profile
            ' checks use.
            Dim normativa As String = ReadObjectXDATA("NE")

            Dim dati As New datiEnt
            dati.progressive = New Dictionary(Of String, String)
            dati.verifiche = New Dictionary(Of String, List(Of String))

            'Scrive i dati nel file txt degli errori
            writer.WriteLine()
            writer.WriteLine("ID=" & pos + 1 & " Rettifilo, da progressiva " & ScriviProgressiva(oLine.StartStation) & " a " & ScriviProgressiva(oLine.EndStation) & " [Lunghezza=" & Math.Round(Lunghezza, 4) & "m]")
            writer.WriteLine("       > Vmax = " & Math.Round(Vmax, 2) & "Km/h")
            writer.WriteLine("       > VMin = " & Math.Round(Vmin, 2) & "Km/h")

            'Aggiunge il nodo nella treeview
            n = nodi.Add(Convert.ToString(pos + 1), Convert.ToString(pos + 1) & " - Rettifilo")
            n.Tag = (pos + 1).ToString 'Conterrà il ritorno progressiva iniziale dello sviluppo
            IconaNodo(n, "OK")

            'Scrive i parametri negli archivi
            dati.pos = (pos + 1).ToString 'Numerazione parametri progressiva
            dati.tipo = "Rettifilo" 'Tipo di raccordo
            dati.progressive.Add("Iniziale", ScriviProgressiva(oLine.StartStation))
            dati.progressive.Add("Finale", ScriviProgressiva(oLine.EndStation))
            dati.progressive.Add("Vmax", Math.Round(Vmax, 2) & "Km/h")
            dati.progressive.Add("VMin", Math.Round(Vmin, 2) & "Km/h")
            dati.progressive.Add("Lunghezza", Math.Round(Lunghezza, 4) & "m")

            'Scrive punto iniziale finale del rettifilo
            Dim p1 As Point2d = oLine.StartPoint
            Dim p2 As Point2d = oLine.EndPoint
            ' The helper receives the progressive dictionary and the writer along with both plan
            ' points. It is called before the "Verifica Normativa" header, so its report output
            ' comes before the checks.
            ScriviPuntoInizialeFinale(p1, p2, dati.progressive, writer)

            writer.WriteLine("Verifica Normativa")

            'VERIFICA RETTIFILO MINIMO in base al limite velocità
            Dim LMIN As Double = 0
            ' Up to and including 70 km/h, the "v70" divisor applies with a 20 m floor. Above 70
            ' and up to 200 the "v200" divisor applies, and above 200 the "v500" divisor applies.
            ' For example, 60 km/h over a divisor of 4 gives 15 m, which the floor raises to 20.
            If Vmax <= 70 Then
                LMIN = (Vmax / CDbl(leggeXML(normativa, "VERIFICAFERROVIARIA", "Lunghezza_minima_rettifili", "v70")))
                If LMIN < 20 Then LMIN = 20 'minimo 20 metri per sicurezza
            ElseIf Vmax > 70 And Vmax <= 200 Then
                LMIN = (Vmax / CDbl(leggeXML(normativa, "VERIFICAFERROVIARIA", "Lunghezza_minima_rettifili", "v200")))
            ElseIf Vmax > 200 Then
                ' The upper bands have no floor, so their limit is simply Vmax over the divisor. A
                ' Vmax that matches no band, such as NaN, leaves LMIN at 0, and any non-negative
                ' length then passes.
                LMIN = (Vmax / CDbl(leggeXML(normativa, "VERIFICAFERROVIARIA", "Lunghezza_minima_rettifili", "v500")))
            End If

            ' A straight exactly LMIN long passes.
            If Lunghezza >= LMIN Then
                writer.WriteLine("       > Lunghezza MIN del rettifilo OK (maggiore di " & LMIN & "m a " & Vmax & "Km/h)")
                dati.verifiche.Add("Lunghezza minima rettifilo", New List(Of String) From {"OK", Math.Round(Lunghezza, 4) & "m", Math.Round(LMIN, 4) & "m"})
            Else
                writer.WriteLine("       > Lunghezza MIN del rettifilo NON verificata (minore di " & LMIN & "m a " & Vmax & "Km/h)")
                dati.verifiche.Add("Lunghezza minima rettifilo", New List(Of String) From {"KO", Math.Round(Lunghezza, 4) & "m", Math.Round(LMIN, 4) & "m"})
                IconaNodoErrore(n, "STOP")
            End If


            ' As with the other verified elements, the entry is stored only when no exception
            ' occurred before this point.
            m_listaDati.Add(dati)


        Catch ex As System.Exception
            writer.WriteLine("       > Errore di sistema - " & ex.Message)
            If n IsNot Nothing Then IconaNodoErrore(n, "STOP")
        End Try
    End Sub


End Class
