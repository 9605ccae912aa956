' Checks compound Civil 3D alignment entities and the neighbours of circular arcs, and reports
' each finding in three places: the StreamWriter log, TreeView nodes marked with icon keys, and a
' datiEnt record's progressive and verifiche collections. Verifica_sTs builds a full result
' subtree for a spiral-tangent-spiral. Verifica_sTs2 and Verifica_sCs fill datiEnt and add their
' node to myPalette.TreeViewRisultati. Check_Adjacent_Entity relies on NextEntityIsASpiral, which
' sorts each entity into TrovataSpirale, NonTrovataSpirale or NonSoCosaHoTrovato. Shared state
' read here includes m_RMax and the palette's result tree, and helpers such as IconaNodo and
' ScriviPuntoInizialeFinale write the output.
Imports System.Windows.Forms
Imports System.Drawing
Imports Autodesk.Civil
Imports Autodesk.Civil.DatabaseServices


Partial Public Class VerificaNormativa
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication

#Region "Verifica_sTs"
    ''' <summary>
    ''' Runs two independent Try blocks, so a failure in the inflection check only shows a message
    ''' box and the tangent subtree is still attempted. Only entities with exactly three
    ''' sub-entities produce any output.
    ''' </summary>
    Private Sub Verifica_sTs(i As Integer, ByVal subelement As String, ByVal oSTS As AlignmentSTS, ByVal tree As TreeNodeCollection, ByVal writer As IO.StreamWriter)

        Try
            If oSTS.SubEntityCount = 3 Then
                ' Both inner spiral ends must exceed a radius of 1,000,000 and both spirals must
                ' be clothoids. Only then is the entity flagged for a possible inflection
                ' or false oval.
                If oSTS.SpiralIn.RadiusOut > 1000000.0 And oSTS.SpiralOut.RadiusIn > 1000000.0 _
                    And oSTS.SpiralIn.SpiralDefinition = SpiralType.Clothoid And oSTS.SpiralOut.SpiralDefinition = SpiralType.Clothoid Then
                    writer.WriteLine(" ????? > Verificare presenza di un flesso o di un falso ovale")
                    ' Key and text are one-based: with i = 4 the key is "5" and the text starts
                    ' "5* - ".
                    Dim oNodo As TreeNode = tree.Add(Convert.ToString(i + 1), Convert.ToString(i + 1) & "* - Verificare presenza di un flesso o di un falso ovale")
                    IconaNodo(oNodo, "BLUE_WARNING")
                    ' The reported points run from the start of the incoming spiral to the end of
                    ' the outgoing one, so they cover the whole entity rather than only the middle
                    ' part.
                    ScriviPuntoInizialeFinale(oSTS.SpiralIn.StartPoint, oSTS.SpiralOut.EndPoint, oNodo, writer)
                End If
            End If
        Catch ex As Exception
            MsgBox("ERRORE nella lettura del tracciato: STS di 3 elementi sconosciuti",
                   MsgBoxStyle.Critical, "Verifica normativa")
        End Try

        Try
            If oSTS.SubEntityCount = 3 Then
                Dim oTangenteSTS As AlignmentSubEntityLine
                ' A middle part of type Arc matches a Case with no statements, so only a straight
                ' middle produces the subtree and the length check.
                Select Case oSTS.Tangent.SubEntityType
                    Case AlignmentSubEntityType.Arc
                    Case AlignmentSubEntityType.Line
                        oTangenteSTS = oSTS.Tangent
                        ' Length is the station difference. For example, start 120.000 and end
                        ' 138.500 give 18.5.
                        Dim length As Double = oTangenteSTS.EndStation - oTangenteSTS.StartStation
                        writer.WriteLine()
                        writer.WriteLine("ID=" & i + 1 & subelement & " Rettilineo inserito tra clotoidi, da progressiva " & ScriviProgressiva(oTangenteSTS.StartStation) &
                            " a " & ScriviProgressiva(oTangenteSTS.EndStation) &
                            " [Lunghezza=" & Math.Round(length, 3) & "]")
                        Dim oNodo, oNodoDimensioneFlesso As TreeNode
                        oNodo = tree.Add(Convert.ToString(i + 1), Convert.ToString(i + 1) & subelement & " - Rettilineo inserito tra clotoidi")
                        ' oNodo walks the tree: top node, then its "Progressive" child, then back
                        ' up through Parent so that "Parametri Geometrici" is added as a sibling
                        ' of "Progressive".
                        oNodo = oNodo.Nodes.Add("Progressive")
                        oNodo.Nodes.Add("Iniziale = " & ScriviProgressiva(oTangenteSTS.StartStation))
                        oNodo.Nodes.Add("Finale = " & ScriviProgressiva(oTangenteSTS.EndStation))
                        oNodo = oNodo.Parent
                        oNodo = oNodo.Nodes.Add("Parametri Geometrici")
                        oNodo.Nodes.Add("Lunghezza = " & Math.Round(length, 3) & "m")
                        ScriviPuntoInizialeFinale(oTangenteSTS.StartPoint, oTangenteSTS.EndPoint, oNodo, writer)
                        ' The parent of "Parametri Geometrici" is the top node, so "Verifica
                        ' Normativa" becomes the third group under it.
                        oNodo = oNodo.Parent.Nodes.Add("Verifica Normativa")
                        IconaNodo(oNodo, "OK")
                        oNodo = oNodo.Nodes.Add("Lunghezza minima rettifilo nel flesso")
                        ' The limit is (A1 + A2) / 12.5. With A1 = 100 and A2 = 150 the limit is
                        ' 20, so L = 18 passes and L = 25 fails.
                        If length <= ((oSTS.SpiralIn.A + oSTS.SpiralOut.A) / 12.5) Then
                            writer.WriteLine("       > Lunghezza del rettilineo nel flesso L = " & Math.Round(length, 3) & " minore di (A1+A2)/12.5 = " & Math.Round(((oSTS.SpiralIn.A + oSTS.SpiralOut.A) / 12.5)))
                            IconaNodo(oNodo, "OK")
                        Else
                            ' The limit is rounded with no digits, so 20.4 is shown as 20, while L
                            ' keeps three decimals.
                            Dim msg As String = "Lunghezza del rettilineo nel flesso L = " & Math.Round(length, 3) & " maggiore di (A1+A2)/12.5 = " & Math.Round(((oSTS.SpiralIn.A + oSTS.SpiralOut.A) / 12.5))
                            writer.WriteLine("**NO** > " & msg)
                            oNodo.ImageKey = "WARNING" : oNodo.SelectedImageKey = "WARNING"
                            oNodoDimensioneFlesso = oNodo.Nodes.Add(msg)
                            IconaNodo(oNodoDimensioneFlesso, "STOP")
                            ' On failure the STOP icon goes only on the message child, and WARNING
                            ' is raised on "Verifica Normativa" and on the top node.
                            IconaNodo(oNodo.Parent, "WARNING")
                            IconaNodo(oNodo.Parent.Parent, "WARNING")
                        End If
                End Select
            End If
        Catch ex As Exception
            ' Any exception in this block, including one from reading Tangent or the spiral A
            ' values, only writes this line to the log and adds nothing to the tree.
            writer.WriteLine("**NO** > Due clotoidi in sequenza senza rettifilo/cruva/flesso")
        End Try

    End Sub
    ''' <summary>
    ''' Same inflection test as Verifica_sTs, but it applies from two sub-entities upward and fills
    ''' dati. The tangent report runs only when the test throws.
    ''' </summary>
    Private Sub Verifica_sTs2(ByVal pos As String, ByVal subelement As String, ByVal osTs As AlignmentSTS, ByVal tree As TreeNodeCollection, ByVal writer As IO.StreamWriter,
                              ByRef dati As datiEnt)
        Dim esito As Boolean = True

        If osTs.SubEntityCount >= 2 Then
            Try
                If osTs.SpiralIn.RadiusOut > 1000000.0 And osTs.SpiralOut.RadiusIn > 1000000.0 _
                And osTs.SpiralIn.SpiralDefinition = SpiralType.Clothoid And osTs.SpiralOut.SpiralDefinition = SpiralType.Clothoid Then
                    writer.WriteLine(" ????? > Verificare presenza di un flesso o di un falso ovale")
                    ' pos is converted with CDbl under the current culture, so "4" gives key "5".
                    ' A conversion failure here is caught below as a SystemException.
                    Dim oNodo As TreeNode = tree.Add(Convert.ToString(CDbl(pos) + 1), Convert.ToString(CDbl(pos) + 1) & "* - Verificare presenza di un flesso o di un falso ovale")
                    IconaNodo(oNodo, "BLUE_WARNING")
                    ' The points of this finding are written into dati.progressive, not under the
                    ' node just created.
                    ScriviPuntoInizialeFinale(osTs.SpiralIn.StartPoint, osTs.SpiralOut.EndPoint, dati.progressive, writer)
                End If
            Catch ex As System.SystemException
                ' This is the only place that clears esito. Without an exception, or with fewer
                ' than two sub-entities, nothing after the If runs.
                esito = False
            End Try
        End If

        If esito = False Then
            ' Tangent and the later CDbl(pos) calls sit outside any Try, so an exception from them
            ' reaches the caller.
            Dim oTangenteSTS As AlignmentSubEntityLine = osTs.Tangent
            Dim length As Double = oTangenteSTS.EndStation - oTangenteSTS.StartStation
            writer.WriteLine()
            writer.WriteLine("ID=" & CDbl(pos) + 1 & subelement & " Rettifilo combinato con clotoidi, da progressiva " & ScriviProgressiva(oTangenteSTS.StartStation) &
                " a " & ScriviProgressiva(oTangenteSTS.EndStation) &
                " [Lunghezza=" & Math.Round(length, 3) & "]")
            ' The node goes to the palette's TreeViewRisultati root collection. Its key and Tag
            ' are pos + 1 joined with subelement, for example "5" and "b" give "5b".
            Dim oNodo As TreeNode = myPalette.TreeViewRisultati.Nodes.Add(Convert.ToString(CDbl(pos) + 1) & subelement, Convert.ToString(CDbl(pos) + 1) & subelement & " - Rettifilo combinato con clotoidi")
            oNodo.Tag = (CDbl(pos) + 1).ToString & subelement
            IconaNodo(oNodo, "OK")

            ' dati is ByRef, so pos, tipo and the added entries reach the caller even if datiEnt
            ' is a value type.
            dati.pos = (CDbl(pos) + 1).ToString & subelement
            dati.tipo = "Rettifilo combinato con clotoidi"
            ' Each run adds the keys "Iniziale", "Finale" and "Lunghezza"; the length keeps three
            ' decimals plus "m".
            dati.progressive.Add("Iniziale", ScriviProgressiva(oTangenteSTS.StartStation))
            dati.progressive.Add("Finale", ScriviProgressiva(oTangenteSTS.EndStation))
            dati.progressive.Add("Lunghezza", Math.Round(length, 3) & "m")

            ScriviPuntoInizialeFinale(oTangenteSTS.StartPoint, oTangenteSTS.EndPoint, dati.progressive, writer)
            Dim msg As String = "Verifica Normativa - Non possibile su oggetti composti"
            writer.WriteLine(msg)
            ' Each verifiche entry maps a message to a list whose first item is the status ("WR"
            ' here) followed by value strings, empty in this case.
            dati.verifiche.Add(msg, New List(Of String) From {"WR", ""})
            IconaNodoErrore(oNodo, "WARNING")
        End If
    End Sub
    ''' <summary>
    ''' The body is empty, so a call has no effect.
    ''' </summary>
    Private Sub Verifica_sTs3(ByVal i As Integer, ByVal subelement As String, ByVal osTs As AlignmentSTS, ByVal tree As TreeNodeCollection, ByVal writer As IO.StreamWriter)
    End Sub
#End Region

#Region "Verifica_sCs"
    ''' <summary>
    ''' Spiral-curve-spiral counterpart of Verifica_sTs2, with one extra finding for two spirals
    ''' that meet without an arc. The arc report runs only when the spiral checks throw.
    ''' </summary>
    Private Sub Verifica_sCs(ByVal pos As String, ByVal subelement As String, ByVal osCs As AlignmentSCS, ByVal tree As TreeNodeCollection, ByVal writer As IO.StreamWriter,
                             ByRef dati As datiEnt)
        Dim esito As Boolean = True
        Dim oNodo As TreeNode

        If osCs.SubEntityCount >= 2 Then
            Try
                If osCs.SpiralIn.RadiusOut > 1000000.0 And osCs.SpiralOut.RadiusIn > 1000000.0 _
                And osCs.SpiralIn.SpiralDefinition = SpiralType.Clothoid And osCs.SpiralOut.SpiralDefinition = SpiralType.Clothoid Then
                    writer.WriteLine(" ????? > Verificare presenza di un flesso o di un falso ovale")
                    oNodo = tree.Add(Convert.ToString(CDbl(pos) + 1), Convert.ToString(CDbl(pos) + 1) & "* - Verificare presenza di un flesso o di un falso ovale")
                    IconaNodo(oNodo, "BLUE_WARNING")
                    ScriviPuntoInizialeFinale(osCs.SpiralIn.StartPoint, osCs.SpiralOut.EndPoint, dati.progressive, writer)
                ElseIf osCs.SubEntityCount = 2 And (osCs.SpiralIn.RadiusOut <= 1000000.0 Or osCs.SpiralOut.RadiusIn <= 1000000.0) _
                    And osCs.SpiralIn.SpiralDefinition = SpiralType.Clothoid And osCs.SpiralOut.SpiralDefinition = SpiralType.Clothoid Then
                    ' Two spirals meeting at a finite radius with no arc between them.
                    writer.WriteLine("**NO** > Transizione senza cerchio")
                    oNodo = tree.Add(Convert.ToString(CDbl(pos) + 1), Convert.ToString(CDbl(pos) + 1) & "* - Transizione senza cerchio")
                    IconaNodo(oNodo, "WARNING")
                    ' Unlike the inflection branch, this branch writes the points under the new
                    ' node rather than into dati.progressive.
                    ScriviPuntoInizialeFinale(osCs.SpiralIn.StartPoint, osCs.SpiralOut.EndPoint, oNodo, writer)
                End If
            Catch ex As System.SystemException
                esito = False
            End Try
        End If

        If esito = False Then
            ' Arc is read outside any Try, so a failure here propagates to the caller.
            Dim oArcoCircolareInterno As AlignmentSubEntityArc = osCs.Arc
            ' The reported length is the station span of the inner arc only, not of the spirals.
            Dim length As Double = oArcoCircolareInterno.EndStation - oArcoCircolareInterno.StartStation
            writer.WriteLine()
            writer.WriteLine("ID=" & CDbl(pos) + 1 & subelement & " Curva circolare combinata con clotoidi, da progressiva " & ScriviProgressiva(oArcoCircolareInterno.StartStation) &
                " a " & ScriviProgressiva(oArcoCircolareInterno.EndStation) &
                " [Lunghezza=" & Math.Round(length, 3) & "]")
            oNodo = myPalette.TreeViewRisultati.Nodes.Add(Convert.ToString(CDbl(pos) + 1) & subelement, Convert.ToString(CDbl(pos) + 1) & subelement & " - Curva circolare combinata con clotoidi")
            oNodo.Tag = (CDbl(pos) + 1).ToString & subelement
            IconaNodo(oNodo, "OK")

            dati.pos = (CDbl(pos) + 1).ToString & subelement
            dati.tipo = "Curva circolare combinata con clotoidi"
            dati.progressive.Add("Iniziale", ScriviProgressiva(oArcoCircolareInterno.StartStation))
            dati.progressive.Add("Finale", ScriviProgressiva(oArcoCircolareInterno.EndStation))
            dati.progressive.Add("Lunghezza", Math.Round(length, 3) & "m")

            ScriviPuntoInizialeFinale(oArcoCircolareInterno.StartPoint, oArcoCircolareInterno.EndPoint, dati.progressive, writer)
            Dim msg As String = "Verifica Normativa - Non possibile su oggetti composti"
            writer.WriteLine(msg)
            dati.verifiche.Add(msg, New List(Of String) From {"WR", ""})
            IconaNodoErrore(oNodo, "WARNING")
        End If
    End Sub
#End Region

#Region "Verifica_Allargamento"
    ''' <summary>
    ''' Flags curve widening when R is at most 225, the value of 45 / 0.2, and reports E = 45 / R. R
    ''' = 150 gives E = 0.3, and R = 225 gives E = 0.2 and still triggers. R = 0 gives an infinite E
    ''' in Double arithmetic rather than an exception.
    ''' </summary>
    Private Sub Verifica_Allargamento(ByVal i As Integer, ByVal subelement As String, ByVal Radius As Double, ByVal Nodo As TreeNode, ByVal writer As IO.StreamWriter)
        Dim msg As String
        Dim oNodoAllargamento As TreeNode
        If Radius <= 225.0 Then
            oNodoAllargamento = Nodo.Nodes.Add("Allargamento in curva")
            IconaNodo(oNodoAllargamento, "BLUE_WARNING")
            ' BLUE_WARNING is set on the new group node, on Nodo and on Nodo's parent.
            IconaNodo(oNodoAllargamento.Parent, "BLUE_WARNING")
            IconaNodo(oNodoAllargamento.Parent.Parent, "BLUE_WARNING")
            msg = "Necessario allargamento in curva: raggio R = " & Math.Round(Radius, 3) & " < 45/0.2 = 225; E = " & Math.Round(45.0 / Radius, 3)
            writer.WriteLine(" ????? > " & msg)
            Dim newnode As TreeNode = oNodoAllargamento.Nodes.Add(msg)
            IconaNodo(newnode, "BLUE_WARNING")
        End If
    End Sub
    ''' <summary>
    ''' Overload that records the finding in dati.verifiche and marks Nodo through IconaNodoErrore
    ''' instead of adding child nodes.
    ''' </summary>
    Private Sub Verifica_Allargamento(ByVal i As Integer, ByVal subelement As String, ByVal Radius As Double, ByVal Nodo As TreeNode, ByVal writer As IO.StreamWriter,
                                      ByRef dati As datiEnt)
        If Radius <= 225.0 Then
            Dim msg As String = "Necessario allargamento in curva: raggio R = " & Math.Round(Radius, 3) & " < 45/0.2 = 225; E = " & Math.Round(45.0 / Radius, 3)
            writer.WriteLine(" ????? > " & msg)
            ' The list holds status "WR", the rounded radius and the limit. For example R =
            ' 150.12345 gives "150.123m" and "225m".
            dati.verifiche.Add("Necessario allargamento in curva", New List(Of String) From {"WR", "" & Math.Round(Radius, 3) & "m", "" & Math.Round(225.0, 3) & "m"})
            IconaNodoErrore(Nodo, "WARNING")
        End If
    End Sub
#End Region

#Region "Check_Adjacent_Entity"
    ''' <summary>
    ''' Returns True when entity i is not an arc. For an arc below m_RMax it also returns True when
    ''' the neighbour at i + direction starts with a spiral, or, failing that, when the opposite
    ''' neighbour ends with one. It returns False after recording a finding, or silently when
    ''' anything throws.
    ''' </summary>
    Private Function Check_Adjacent_Entity(ByVal i As Integer, ByVal entities As AlignmentEntityCollection, ByVal direction As Integer, ByVal Nodo As TreeNode,
                                           ByVal writer As IO.StreamWriter, ByRef dati As datiEnt) As Boolean
        Const MsgErrore1 As String = "Curva circolare non preceduta/seguita da una curva a raggio variabile ma di raggio maggiore di R'"
        Const MsgErrore2 As String = "Curva circolare non preceduta/seguita da una curva a raggio variabile"

        Try
            ' Entities are held as Object, so EntityType, Radius, SubEntityCount and the indexer
            ' are resolved by late binding at run time.
            Dim currentEntity As Object = entities.GetEntityByOrder(i)
            Dim entityType As AlignmentEntityType = currentEntity.EntityType
            Dim esito As String

            If entityType = AlignmentEntityType.Arc Then
                ' An arc whose radius is at least m_RMax skips both neighbour checks and records
                ' MsgErrore1 as a warning.
                If CType(currentEntity, AlignmentArc).Radius < m_RMax Then
                    Dim adjacentEntity As Object = entities.GetEntityByOrder(i + direction)

                    ' A result below TrovataSpirale counts as no spiral. A spiral on this side
                    ' ends the check with True, and the opposite side is never examined.
                    If NextEntityIsASpiral(adjacentEntity) < TrovataSpirale Then
                        esito = MsgErrore2
                    Else
                        Return True
                    End If

                    ' With i = 0 the opposite side is not examined, whatever the direction, and
                    ' MsgErrore2 is reported.
                    If i = 0 Then GoTo esci

                    ' The opposite side is i - direction: with i = 5 and direction 1, the checked
                    ' neighbours are 6 and then 4. Below, Or evaluates both operands, while
                    ' AndAlso lets the last sub-entity, at index SubEntityCount - 1, be read only
                    ' when there is more than one.
                    Dim oppositeEntity As Object = entities.GetEntityByOrder(i - direction)

                    ' On this side the neighbour must end with a spiral, the part touching the arc.
                    If Not (oppositeEntity.EntityType = AlignmentEntityType.Spiral Or (oppositeEntity.SubEntityCount > 1 AndAlso oppositeEntity(oppositeEntity.SubEntityCount - 1).SubEntityType = AlignmentSubEntityType.Spiral)) Then
                        esito = MsgErrore2
                        GoTo esci
                    Else
                        Return True
                    End If
                Else
                    ' Falls through to esci with MsgErrore1.
                    esito = MsgErrore1

                End If
            Else
                Return True
            End If

esci:
            ' MsgErrore2 is logged with the "**NO**" prefix, status "KO" and a STOP icon.
            ' MsgErrore1 is logged plain, with status "WR" and a WARNING icon.
            If esito = MsgErrore2 Then
                writer.WriteLine("**NO** > " & esito)
                dati.verifiche.Add(esito, New List(Of String) From {"KO", ""})
                IconaNodoErrore(Nodo, "STOP")
            ElseIf esito = MsgErrore1 Then
                writer.WriteLine(esito)
                dati.verifiche.Add(esito, New List(Of String) From {"WR", ""})
                IconaNodoErrore(Nodo, "WARNING")
            End If
        Catch ex As System.Exception
            ' Any exception, whether from the entity lookups or a late-bound member, returns False
            ' with nothing logged, just like a recorded finding.
            Return False
        End Try

        ' Reached only after one of the messages has been recorded.
        Return False
    End Function
    ''' <summary>
    ''' Checks only the neighbour at i + direction. A finding adds a STOP child under Nodo and sets
    ''' WARNING on Nodo and its parent; nothing is written to a datiEnt.
    ''' </summary>
    Private Function Check_Adjacent_Entity_OLD(ByVal i As Integer, ByVal entities As AlignmentEntityCollection, ByVal direction As Integer, ByVal Nodo As TreeNode,
                                           ByVal writer As IO.StreamWriter) As Boolean
        Const MsgErrore As String = "Rettilineo non seguito da una curva a raggio variabile"
        Const MsgErrore2 As String = "Curva circolare non seguita da una curva a raggio variabile"
        Try
            Dim currentEntity As Object = entities.GetEntityByOrder(i)
            Dim currentEntityType As AlignmentEntityType = currentEntity.EntityType
            Dim adjacentEntity As Object = entities.GetEntityByOrder(i + direction)
            Dim adjacentEntityType As AlignmentEntityType = adjacentEntity.EntityType
            Dim esito As String

            ' A plain Spiral passes at once. For Arc or Line, NextEntityIsASpiral decides, and the
            ' message depends on whether the current entity is a line.
            Select Case adjacentEntityType
                Case Is = AlignmentEntityType.Spiral
                    Return True
                Case Is = AlignmentEntityType.Arc, AlignmentEntityType.Line
                    If NextEntityIsASpiral(adjacentEntity) < TrovataSpirale Then
                        If currentEntityType = AlignmentEntityType.Line Then
                            esito = MsgErrore
                        Else
                            esito = MsgErrore2
                        End If
                    Else
                        Return True
                    End If
                Case Else
                    ' For any other neighbour type the message names both types through
                    ' DecodeEntityType, for example "(Line-> SpiralCurve)".
                    If NextEntityIsASpiral(adjacentEntity) < TrovataSpirale Then
                        esito = "Segmento non seguito da una curva a raggio variabile (" &
                            DecodeEntityType(currentEntityType) & "-> " & DecodeEntityType(adjacentEntityType) & ")"
                    Else
                        Return True
                    End If
            End Select

            ' Reached only when esito was set by one of the Case branches.
            Dim newnode As TreeNode = Nodo.Nodes.Add(esito)
            IconaNodo(newnode, "STOP")
            IconaNodo(newnode.Parent, "WARNING")
            IconaNodo(newnode.Parent.Parent, "WARNING")
            writer.WriteLine("**NO** > " & esito)
        Catch ex As System.Exception
            Return False
        End Try

        Return False

    End Function
    ''' <summary>
    ''' Turns an AlignmentEntityType into the text of its member name. Values not listed give
    ''' "&lt;&lt;Sconosciuto&gt;&gt;". The result is assigned to the function name.
    ''' </summary>
    Private Function DecodeEntityType(ByVal Type As AlignmentEntityType) As String
        Select Case Type
            Case = AlignmentEntityType.Line
                DecodeEntityType = "Line"
            Case = AlignmentEntityType.LineSpiral
                DecodeEntityType = "LineSpiral"
            Case = AlignmentEntityType.Spiral
                DecodeEntityType = "Spiral"
            Case = AlignmentEntityType.SpiralSpiral
                DecodeEntityType = "SpiralSpiral"
            Case = AlignmentEntityType.SpiralLine
                DecodeEntityType = "SpiralLine"
            Case = AlignmentEntityType.SpiralCurve
                DecodeEntityType = "SpiralCurve"
            Case = AlignmentEntityType.SpiralLineSpiral
                DecodeEntityType = "SpiralLineSpiral"
            Case = AlignmentEntityType.SpiralCurveSpiral
                DecodeEntityType = "SpiralCurveSpiral"
            Case = AlignmentEntityType.SpiralSpiralCurve
                DecodeEntityType = "SpiralSpiralCurve"
            Case = AlignmentEntityType.SpiralCurveSpiralSpiralCurveSpiral
                DecodeEntityType = "SpiralCurveSpiralSpiralCurveSpiral"
            Case = AlignmentEntityType.SpiralCurveSpiralCurveSpiral
                DecodeEntityType = "SpiralCurveSpiralCurveSpiral"
            Case = AlignmentEntityType.SpiralSpiralCurveSpiralSpiral
                DecodeEntityType = "SpiralSpiralCurveSpiralSpiral"
            Case = AlignmentEntityType.Arc
                DecodeEntityType = "Arc"
            Case = AlignmentEntityType.CurveCurveReverseCurve
                DecodeEntityType = "CurveCurveReverseCurve"
            Case = AlignmentEntityType.CurveReverseCurve
                DecodeEntityType = "CurveReverseCurve"
            Case = AlignmentEntityType.CurveLineCurve
                DecodeEntityType = "CurveLineCurve"
            Case = AlignmentEntityType.CurveSpiral
                DecodeEntityType = "CurveSpiral"
            Case = AlignmentEntityType.CurveSpiralSpiral
                DecodeEntityType = "CurveSpiralSpiral"
            Case = AlignmentEntityType.MultipleSegments
                DecodeEntityType = "MultipleSegments"
            Case Else
                DecodeEntityType = "<<Sconosciuto>>"
        End Select

    End Function
    ''' <summary>
    ''' Classifies an entity by whether it begins with a spiral. It returns TrovataSpirale for a
    ''' spiral start, NonSoCosaHoTrovato for types that are unsupported or cannot be read, and
    ''' NonTrovataSpirale for everything else.
    ''' </summary>
    Private Function NextEntityIsASpiral(ByVal Entity As AlignmentEntity) As Integer
        Select Case Entity.EntityType
            Case Is = AlignmentEntityType.Spiral
                Return TrovataSpirale
            Case Is = AlignmentEntityType.SpiralSpiral
                Return TrovataSpirale
            ' These types are accepted on their type alone, without reading any geometry.
            Case Is = AlignmentEntityType.SpiralSpiralCurve, AlignmentEntityType.SpiralSpiralCurveSpiralSpiral
                Return TrovataSpirale
            Case Is = AlignmentEntityType.SpiralLineSpiral, AlignmentEntityType.SpiralLine
                ' The cast to AlignmentSTS and the read of SpiralIn act as a probe. If either
                ' throws, the entity ID is reported on the command line and NonSoCosaHoTrovato is
                ' returned.
                Try
                    Dim spiraleIniziale As AlignmentSubEntitySpiral = CType(Entity, AlignmentSTS).SpiralIn
                    Return TrovataSpirale
                Catch ex As System.Exception
                    ScriviMsgRigaComando("Entità ID=" & Entity.EntityId & " di tipo non supportato")
                    Return NonSoCosaHoTrovato
                End Try
            Case Is = AlignmentEntityType.SpiralCurveSpiral, AlignmentEntityType.SpiralCurve
                ' Same probe as above, through AlignmentSCS.
                Try
                    Dim spiraleIniziale As AlignmentSubEntitySpiral = CType(Entity, AlignmentSCS).SpiralIn
                    Return TrovataSpirale
                Catch ex As System.Exception
                    ScriviMsgRigaComando("Entità ID=" & Entity.EntityId & " di tipo non supportato")
                    Return NonSoCosaHoTrovato
                End Try
            Case Is = AlignmentEntityType.SpiralCurveSpiralSpiralCurveSpiral, AlignmentEntityType.SpiralCurveSpiralCurveSpiral
                ' Both six-part types are always reported on the command line as unsupported.
                ScriviMsgRigaComando("Entità ID=" & Entity.EntityId & " di tipo non supportato")
                Return NonSoCosaHoTrovato
            Case Else
                ' Covers Line, Arc and every type that starts with a curve, such as CurveSpiral.
                Return NonTrovataSpirale
        End Select
    End Function
#End Region

End Class
