' Checks circular arcs of a Civil 3D alignment against road design rules, and passes spiral data
' on to a shared routine. Each arc routine writes a header and its outcomes to the report writer,
' adds a root node to the palette's results tree, and fills dati's progressive, editabili and
' verifiche collections. Whole entities and sub-entities have separate overloads; the sub-entity
' versions append a subelement suffix to the ID and node key, and take the speed as given. The
' node is created with an OK icon before any check runs, so each failed check can only downgrade
' it. Every routine relies on the shared myPalette and Input_tipo_strada; the road checks also
' read m_Alignment and Entita_Succ.
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.Runtime
Imports acApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices
Imports System.IO
Imports System.Math
Imports Autodesk.AutoCAD.Colors

Partial Public Class VerificaNormativa
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication

    ''' <summary>
    ''' Shared across calls. myPalette and m_Alignment must be set before any check runs; otherwise
    ''' the resulting exception is caught by the check's Try.
    ''' </summary>
    Private Shared h As String


    'CURVA CIRCOLARE-------------------------------------------------------------------------------------------
    Private Function Verifica_Curva(pos As Integer, oArc As AlignmentArc, Tree As TreeNodeCollection, writer As StreamWriter, m_Speed As Double, dati As datiEnt, tipoCalcolo As String) As TreeNode

        Dim Nodo As TreeNode = Nothing
        ' An exception from here on is written to the report as a system error and marks the node,
        ' when it exists, as failed; the report and dati may hold only part of this entity's lines.
        Try
            ' The length is the station difference, so it is measured along the alignment rather
            ' than as a chord.
            Dim m_DesignSpeed, m_Length, m_Radius, m_RadiusMIN As Double
            m_Length = oArc.EndStation - oArc.StartStation
            m_Radius = oArc.Radius
            Try
                ' If the maximum speed over the arc's station range cannot be computed, the
                ' failure is swallowed and m_Speed keeps the value the caller passed in.
                m_Speed = calcolaVelMax(oArc.StartStation, oArc.EndStation)
            Catch
            End Try
            m_DesignSpeed = m_Speed

            ' Only "S" selects the radius limit for the road type; any other value, Nothing
            ' included, selects the ramp limit derived from the design speed.
            m_RadiusMIN = If(tipoCalcolo = "S", RaggioMinimo(Input_tipo_strada), RaggioMinimoRampe(m_DesignSpeed))

            writer.WriteLine()
            writer.WriteLine("ID=" & pos + 1 & " Curva circolare, da progressiva " &
                                 ScriviProgressiva(oArc.StartStation) & " a " &
                                 ScriviProgressiva(oArc.EndStation) &
                                 " [Lunghezza=" & Round(m_Length, 3) & "m, Raggio=" &
                                 Round(m_Radius, 3) & "]")
            ' The alignment's own HighestDesignSpeed is reported next to the computed speed, so
            ' both values can be compared in the text.
            writer.WriteLine("       > Velocità = " & Round(m_DesignSpeed, 2) & ", Velocità massima = " &
                                 oArc.HighestDesignSpeed & "Km/h)")

            ' The node key and the visible text both use the 1-based position, so pos 0 gives key
            ' "1" and text "1 - Curva circolare".
            Nodo = myPalette.TreeViewRisultati.Nodes.Add(Convert.ToString(pos + 1), Convert.ToString(pos + 1) & " - Curva circolare")
            Nodo.Tag = (pos + 1).ToString
            ' The icon starts as OK; the checks below only call IconaNodoErrore when they fail, so
            ' a node that passes every check keeps this icon.
            IconaNodo(Nodo, "OK")

            dati.pos = (pos + 1).ToString
            dati.tipo = "Curva circolare"
            dati.progressive.Add("Iniziale", ScriviProgressiva(oArc.StartStation))
            dati.progressive.Add("Finale", ScriviProgressiva(oArc.EndStation))
            dati.progressive.Add("Velocità", Round(m_DesignSpeed, 2) & "Km/h")
            dati.progressive.Add("Lunghezza", Round(m_Length, 3) & "m")
            dati.progressive.Add("Raggio", Round(oArc.Radius, 3) & "m")
            ScriviPuntoInizialeFinale(oArc.StartPoint, oArc.EndPoint, dati.progressive, writer)
            ' The editable radius is rounded to one decimal using the current culture's separator;
            ' for example, 250.46 becomes "250.5".
            dati.editabili.Add("Raggio", m_Radius.ToString("0.0"))
            ' Widening and adjacency are checked before the length and radius checks, so their
            ' report lines and verifiche entries come first for this entity.
            Verifica_Allargamento(pos, "", oArc.Radius, Nodo, writer, dati)
            Check_Adjacent_Entity(pos, m_Alignment.Entities, Entita_Succ, Nodo, writer, dati)

            'VERIFICA LUNGHEZZA MINIMA DELLA CURVA
            If (m_Length >= m_DesignSpeed * (2.5 / 3.6)) Then
                ' The required length is the distance travelled in 2.5 s: speed × 2.5 / 3.6
                ' metres. At 60 km/h this is 41.667 m, so a 35 m arc takes the KO branch, while an
                ' arc of exactly that length passes.
                writer.WriteLine("       > Sviluppo della curva OK (maggiore di " &
                                 Round((m_DesignSpeed * (2.5 / 3.6)), 3) &
                                 "m - spazio percorso in 2.5s a " & m_DesignSpeed & "Km/h)")
                ' Each verifiche entry holds three strings in this order: status, measured value,
                ' required value.
                dati.verifiche.Add("Sviluppo minimo curva", New List(Of String) From {"OK", Round(m_Length, 3) & "m", Round((m_DesignSpeed * (2.5 / 3.6)), 3) & "m"})
            Else
                writer.WriteLine("**NO** > Sviluppo della curva minore di " & Round((m_DesignSpeed * (2.5 / 3.6)), 3) &
                                 "m - spazio percorso in 2.5s a " & m_DesignSpeed & "Km/h")
                dati.verifiche.Add("Sviluppo minimo curva", New List(Of String) From {"KO", Round(m_Length, 3) & "m", Round((m_DesignSpeed * (2.5 / 3.6)), 3) & "m"})
                IconaNodoErrore(Nodo, "STOP")
            End If

            'VERIFICA RAGGIO MINIMO DELLA CURVA
            If m_Radius >= m_RadiusMIN Then
                ' A radius exactly equal to the minimum passes.
                writer.WriteLine("       > Raggio MIN della curva OK (R=" & Round(m_Radius, 3) &
                                 "m maggiore di R_min=" & Round(m_RadiusMIN, 3) & "m per tipo strada='" &
                                 Input_tipo_strada & "')")
                dati.verifiche.Add("Raggio minimo curva", New List(Of String) From {"OK", Round(m_Radius, 3) & "m", Round(m_RadiusMIN, 3) & "m"})
            Else
                writer.WriteLine("**NO** > Raggio della curva inferiore al minimo (R=" & Round(m_Radius, 3) &
                                 "m minore di R_min=" & Round(m_RadiusMIN, 3) & "m per tipo strada='" &
                                 Input_tipo_strada & "')")
                dati.verifiche.Add("Raggio minimo curva", New List(Of String) From {"KO", Round(m_Radius, 3) & "m", Round(m_RadiusMIN, 3) & "m"})
                IconaNodoErrore(Nodo, "STOP")
            End If

        Catch ex As System.Exception
            ' Only the exception message is written to the report; the stack and the exception
            ' type are not kept.
            writer.WriteLine("       > Errore di sistema - " & ex.Message)
            If Nodo IsNot Nothing Then IconaNodoErrore(Nodo, "STOP")
        End Try

        ' Returns Nothing when the exception occurs before the node is added, so callers must
        ' allow for a missing node.
        Return Nodo

    End Function

    ''' <summary>
    ''' Variant for a path: it skips the widening, adjacency and length checks. It grades the inner
    ''' edge radius, which is the axis radius minus half the platform width largSede, against two
    ''' fixed limits.
    ''' </summary>
    Private Sub Verifica_Curva_ciclo(pos As Integer, oArc As AlignmentArc, Tree As TreeNodeCollection, writer As StreamWriter, m_Speed As Double, dati As datiEnt, largSede As Double)
        Try
            Dim m_DesignSpeed, m_Length, m_Radius, m_RadiusMIN1, m_RadiusMIN2 As Double
            m_Length = oArc.EndStation - oArc.StartStation
            m_Radius = oArc.Radius
            Try
                m_Speed = calcolaVelMax(oArc.StartStation, oArc.EndStation)
            Catch
            End Try
            m_DesignSpeed = m_Speed
            ' An inner edge radius of at least 5 m is OK; from 3 m up to just under 5 m is a
            ' warning; below 3 m is KO.
            m_RadiusMIN1 = 5 'raggio minimo ciglio interno
            m_RadiusMIN2 = 3

            writer.WriteLine()

            writer.WriteLine("ID=" & pos + 1 & " Curva circolare, da progressiva " &
                                 ScriviProgressiva(oArc.StartStation) & " a " &
                                 ScriviProgressiva(oArc.EndStation) &
                                 " [Lunghezza=" & Round(m_Length, 3) & "m, Raggio=" &
                                 Round(m_Radius, 3) & "]")

            writer.WriteLine("       > Velocità = " & Round(m_DesignSpeed, 2) & ", Velocità massima = " &
                                 oArc.HighestDesignSpeed & "Km/h)")

            ' Any exception in this routine is swallowed by the empty Catch, so nothing is written
            ' to the report, and the node, if already added, keeps the icon it had at that moment.
            Dim Nodo As TreeNode
            Nodo = myPalette.TreeViewRisultati.Nodes.Add(Convert.ToString(pos + 1), Convert.ToString(pos + 1) & " - Curva circolare")
            Nodo.Tag = (pos + 1).ToString
            IconaNodo(Nodo, "OK")

            dati.pos = (pos + 1).ToString
            dati.tipo = "Curva circolare"
            dati.progressive.Add("Iniziale", ScriviProgressiva(oArc.StartStation))
            dati.progressive.Add("Finale", ScriviProgressiva(oArc.EndStation))
            dati.progressive.Add("Velocità", Round(m_DesignSpeed, 2) & "Km/h")
            dati.progressive.Add("Lunghezza", Round(m_Length, 3) & "m")
            dati.progressive.Add("Raggio", Round(oArc.Radius, 3) & "m")
            ScriviPuntoInizialeFinale(oArc.StartPoint, oArc.EndPoint, dati.progressive, writer)
            dati.editabili.Add("Raggio", m_Radius.ToString("0.0"))

            'VERIFICA RAGGIO MINIMO CIGLIO INTERNO DELLA CURVA
            If (m_Radius - (largSede / 2)) >= m_RadiusMIN1 Then
                ' Example: with R = 8 m and largSede = 2.5 m, the inner edge is 8 − 1.25 = 6.75 m,
                ' which is at least 5, so this branch runs. The message and the entry show the
                ' axis radius R, not the inner edge value.
                writer.WriteLine("       > Raggio MIN della curva OK (R=" & Round(m_Radius, 3) &
                                 "m maggiore di R_min=" & Round(m_RadiusMIN2, 3) & "m per tipo strada='" &
                                 Input_tipo_strada & "')")
                dati.verifiche.Add("Raggio minimo ciglio interno", New List(Of String) From {"OK", Round(m_Radius, 3) & "m", Round(m_RadiusMIN2, 3) & "m"})
            ElseIf (m_Radius - (largSede / 2)) >= m_RadiusMIN2 Then
                ' Example: with R = 6 m and largSede = 2.5 m, the inner edge is 4.75 m. That is
                ' under 5 but at least 3, so the result is graded WR.
                writer.WriteLine("*WARN* > Raggio MIN della curva OK (R=" & Round(m_Radius, 3) &
                                 "m minore di R_min=" & Round(m_RadiusMIN1, 3) & "m ma maggiore di " & Round(m_RadiusMIN2, 3) & " per tipo strada='" &
                                 Input_tipo_strada & "')")
                dati.verifiche.Add("Raggio minimo ciglio interno", New List(Of String) From {"WR", Round(m_Radius, 3) & "m", Round(m_RadiusMIN2, 3) & "m"})
                ' A warning uses the BLUE_WARNING icon instead of STOP.
                IconaNodoErrore(Nodo, "BLUE_WARNING")
            Else
                writer.WriteLine("**NO** > Raggio della curva inferiore al minimo (R=" & Round(m_Radius, 3) &
                                 "m minore di R_min=" & Round(m_RadiusMIN2, 3) & "m per tipo strada='" &
                                 Input_tipo_strada & "')")
                dati.verifiche.Add("Raggio minimo ciglio interno", New List(Of String) From {"KO", Round(m_Radius, 3) & "m", Round(m_RadiusMIN2, 3) & "m"})
                IconaNodoErrore(Nodo, "STOP")
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Sub-entity version of the road check. The speed is used exactly as passed, without calling
    ''' calcolaVelMax. The header reports only that speed, because the sub-entity gives no
    ''' HighestDesignSpeed here.
    ''' </summary>
    Private Function Verifica_Curva(pos As Integer, subelement As String, oArc As AlignmentSubEntityArc, Tree As TreeNodeCollection, writer As StreamWriter, speed As Double, dati As datiEnt, tipoCalcolo As String) As TreeNode

        Dim Nodo As TreeNode = Nothing
        Try
            Dim m_Length, m_Radius, m_RadiusMIN As Double
            m_Length = oArc.EndStation - oArc.StartStation
            m_Radius = oArc.Radius
            ' The ramp limit is computed from the caller's speed, so a zero or wrong speed passed
            ' in directly changes the minimum radius.
            m_RadiusMIN = If(tipoCalcolo = "S", RaggioMinimo(Input_tipo_strada), RaggioMinimoRampe(speed))

            writer.WriteLine()
            writer.WriteLine("ID=" & pos + 1 & subelement & " Curva circolare, da progressiva " &
                                 ScriviProgressiva(oArc.StartStation) & " a " &
                                 ScriviProgressiva(oArc.EndStation) &
                                 " [Lunghezza=" & Round(m_Length, 3) & "m, Raggio=" &
                                 Round(m_Radius, 3) & "]")
            writer.WriteLine("       > Velocità = " & Round(speed, 2) & "Km/h)")

            ' Appending subelement to both the key and the text keeps sub-entities of one entity
            ' apart; for example, pos 2 with subelement "a" gives key "3a".
            Nodo = myPalette.TreeViewRisultati.Nodes.Add(Convert.ToString(pos + 1) & subelement, Convert.ToString(pos + 1) & subelement & " - Curva circolare")
            Nodo.Tag = (pos + 1).ToString & subelement
            IconaNodo(Nodo, "OK")

            ' dati.pos also carries the suffix, so stored data and tree node share the same
            ' identifier.
            dati.pos = (pos + 1).ToString & subelement
            dati.tipo = "Curva circolare"
            dati.progressive.Add("Iniziale", ScriviProgressiva(oArc.StartStation))
            dati.progressive.Add("Finale", ScriviProgressiva(oArc.EndStation))
            dati.progressive.Add("Velocità", Round(speed, 2) & "Km/h")
            dati.progressive.Add("Lunghezza", Round(m_Length, 3) & "m")
            dati.progressive.Add("Raggio", Round(oArc.Radius, 3) & "m")
            ScriviPuntoInizialeFinale(oArc.StartPoint, oArc.EndPoint, dati.progressive, writer)
            dati.editabili.Add("Raggio", m_Radius.ToString("0.0"))

            ' Widening and adjacency receive the bare pos and an empty subelement, so they work at
            ' the level of the parent entity.
            Verifica_Allargamento(pos, "", oArc.Radius, Nodo, writer, dati)
            Check_Adjacent_Entity(pos, m_Alignment.Entities, Entita_Succ, Nodo, writer, dati)

            'VERIFICA LUNGHEZZA MINIMA DELLA CURVA
            If (m_Length >= speed * (2.5 / 3.6)) Then
                writer.WriteLine("       > Sviluppo della curva OK (maggiore di " &
                                 Round((speed * (2.5 / 3.6)), 3) &
                                 "m - spazio percorso in 2.5s a " & speed & "Km/h)")
                dati.verifiche.Add("Sviluppo minimo curva", New List(Of String) From {"OK", Round(m_Length, 3) & "m", Round((speed * (2.5 / 3.6)), 3) & "m"})
            Else
                writer.WriteLine("**NO** > Sviluppo della curva minore di " & Round((speed * (2.5 / 3.6)), 3) &
                                 "m - spazio percorso in 2.5s a " & speed & "Km/h")
                dati.verifiche.Add("Sviluppo minimo curva", New List(Of String) From {"KO", Round(m_Length, 3) & "m", Round((speed * (2.5 / 3.6)), 3) & "m"})
                IconaNodoErrore(Nodo, "STOP")
            End If

            'VERIFICA RAGGIO MINIMO DELLA CURVA
            If m_Radius >= m_RadiusMIN Then
                writer.WriteLine("       > Raggio MIN della curva OK (R=" & Round(m_Radius, 3) &
                                 "m maggiore di R_min=" & Round(m_RadiusMIN, 3) & "m per tipo strada='" &
                                 Input_tipo_strada & "')")
                dati.verifiche.Add("Raggio minimo curva", New List(Of String) From {"OK", Round(m_Radius, 3) & "m", Round(m_RadiusMIN, 3) & "m"})
            Else
                writer.WriteLine("**NO** > Raggio della curva inferiore al minimo (R=" & Round(m_Radius, 3) &
                                 "m minore di R_min=" & Round(m_RadiusMIN, 3) & "m per tipo strada='" &
                                 Input_tipo_strada & "')")
                dati.verifiche.Add("Raggio minimo curva", New List(Of String) From {"KO", Round(m_Radius, 3) & "m", Round(m_RadiusMIN, 3) & "m"})
                IconaNodoErrore(Nodo, "STOP")
            End If

        Catch ex As System.Exception
            writer.WriteLine("       > Errore di sistema - " & ex.Message)
            If Nodo IsNot Nothing Then IconaNodoErrore(Nodo, "STOP")
        End Try

        Return Nodo

    End Function

    ''' <summary>
    ''' Sub-entity version of the path check. It uses the same 5 m and 3 m inner edge limits and the
    ''' caller's speed. Its empty Catch likewise drops any exception without writing a report line.
    ''' </summary>
    Private Sub Verifica_Curva_ciclo(pos As Integer, subelement As String, oArc As AlignmentSubEntityArc, Tree As TreeNodeCollection, writer As StreamWriter, speed As Double, dati As datiEnt, largSede As Double)
        Try
            Dim m_Length, m_Radius, m_RadiusMIN1, m_RadiusMIN2 As Double
            m_Length = oArc.EndStation - oArc.StartStation
            m_Radius = oArc.Radius
            m_RadiusMIN1 = 5 'raggio minimo ciglio interno
            m_RadiusMIN2 = 3

            writer.WriteLine()
            writer.WriteLine("ID=" & pos + 1 & subelement & " Curva circolare, da progressiva " &
                             ScriviProgressiva(oArc.StartStation) & " a " &
                             ScriviProgressiva(oArc.EndStation) &
                             " [Lunghezza=" & Round(m_Length, 3) & "m, Raggio=" &
                             Round(m_Radius, 3) & "]")
            writer.WriteLine("       > Velocità = " & Round(speed, 2) & "Km/h)")

            Dim Nodo As TreeNode
            Nodo = myPalette.TreeViewRisultati.Nodes.Add(Convert.ToString(pos + 1) & subelement, Convert.ToString(pos + 1) & subelement & " - Curva circolare")
            Nodo.Tag = (pos + 1).ToString & subelement
            IconaNodo(Nodo, "OK")

            dati.pos = (pos + 1).ToString & subelement
            dati.tipo = "Curva circolare"
            dati.progressive.Add("Iniziale", ScriviProgressiva(oArc.StartStation))
            dati.progressive.Add("Finale", ScriviProgressiva(oArc.EndStation))
            dati.progressive.Add("Velocità", Round(speed, 2) & "Km/h")
            dati.progressive.Add("Lunghezza", Round(m_Length, 3) & "m")
            dati.progressive.Add("Raggio", Round(oArc.Radius, 3) & "m")
            ScriviPuntoInizialeFinale(oArc.StartPoint, oArc.EndPoint, dati.progressive, writer)
            dati.editabili.Add("Raggio", m_Radius.ToString("0.0"))

            'VERIFICA RAGGIO MINIMO CIGLIO INTERNO DELLA CURVA
            If (m_Radius - (largSede / 2)) >= m_RadiusMIN1 Then
                writer.WriteLine("       > Raggio MIN della curva OK (R=" & Round(m_Radius, 3) &
                                 "m maggiore di R_min=" & Round(m_RadiusMIN2, 3) & "m per tipo strada='" &
                                 Input_tipo_strada & "')")
                dati.verifiche.Add("Raggio minimo ciglio interno", New List(Of String) From {"OK", Round(m_Radius, 3) & "m", Round(m_RadiusMIN2, 3) & "m"})
            ElseIf (m_Radius - (largSede / 2)) >= m_RadiusMIN2 Then
                writer.WriteLine("*WARN* > Raggio MIN della curva OK (R=" & Round(m_Radius, 3) &
                                 "m minore di R_min=" & Round(m_RadiusMIN1, 3) & "m ma maggiore di " & Round(m_RadiusMIN2, 3) & " per tipo strada='" &
                                 Input_tipo_strada & "')")
                dati.verifiche.Add("Raggio minimo ciglio interno", New List(Of String) From {"WR", Round(m_Radius, 3) & "m", Round(m_RadiusMIN2, 3) & "m"})
                IconaNodoErrore(Nodo, "BLUE_WARNING")
            Else
                writer.WriteLine("**NO** > Raggio della curva inferiore al minimo (R=" & Round(m_Radius, 3) &
                                 "m minore di R_min=" & Round(m_RadiusMIN2, 3) & "m per tipo strada='" &
                                 Input_tipo_strada & "')")
                dati.verifiche.Add("Raggio minimo ciglio interno", New List(Of String) From {"KO", Round(m_Radius, 3) & "m", Round(m_RadiusMIN2, 3) & "m"})
                IconaNodoErrore(Nodo, "STOP")
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Hands the spiral's A, end radii, stations and end points to Verifica_Clotoide_Output,
    ''' which both spiral overloads share.
    ''' </summary>
    Private Function Verifica_Clotoide(pos As Integer, subelement As String, oSpiral As AlignmentSpiral, Tree As TreeNodeCollection, writer As StreamWriter, speed As Double, dati As datiEnt) As TreeNode

        ' Uses the spiral's own A, RadiusIn and RadiusOut with the speed given by the caller.
        Return Verifica_Clotoide_Output(pos, subelement, oSpiral.StartStation, oSpiral.EndStation, oSpiral.A, oSpiral.RadiusIn, oSpiral.RadiusOut, speed, oSpiral.StartPoint, oSpiral.EndPoint,
                                        Tree, writer, dati)

    End Function

    ''' <summary>
    ''' The sub-entity overload uses HighestDesignSpeed as the speed and takes dati ByRef, passing
    ''' it straight through to the shared output routine.
    ''' </summary>
    Private Function Verifica_Clotoide(pos As Integer, subelement As String, oSpiral As AlignmentSubEntitySpiral, HighestDesignSpeed As Double, Tree As TreeNodeCollection, writer As StreamWriter, ByRef dati As datiEnt) As TreeNode

        Return Verifica_Clotoide_Output(pos, subelement, oSpiral.StartStation, oSpiral.EndStation, oSpiral.A, oSpiral.RadiusIn, oSpiral.RadiusOut, HighestDesignSpeed, oSpiral.StartPoint, oSpiral.EndPoint, Tree, writer, dati)

    End Function


End Class
