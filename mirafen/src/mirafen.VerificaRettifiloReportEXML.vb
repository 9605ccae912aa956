' Checks straight alignment elements against a minimum length that depends on design speed, reads
' the tables of limits from an XML standards file, and also reads and writes other XML settings.
' Each check writes a text block to the report, adds a tree node whose icon turns to an error on
' failure, and appends a datiEnt to m_listaDati. leggeReport later parses that same text back into
' rows, relying on the "ID=" header and the "       > " value prefix the checks write, and
' creaTabella draws those rows as an AutoCAD table. leggeXML is called once per speed band test
' and reloads the file each time.
Imports System.IO
Imports System.Math
Imports System.Xml
Imports Microsoft.Win32
Imports System.Reflection
Imports Autodesk.AutoCAD.Runtime

Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Imports Autodesk.Civil.ApplicationServices
Imports Autodesk.Civil.DatabaseServices.Styles
Imports Autodesk.Civil.DatabaseServices
Imports Autodesk.Civil.DataShortcuts
Imports Autodesk.Civil

Imports dbg = Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Windows
Imports System.Windows.Forms

Partial Public Class mirafen
    Implements IExtensionApplication

    ''' <summary>
    ''' Checks one straight sub-entity of element pos at the single speed Vmax, reporting it under
    ''' the identifier "pos+1.subentity" in the text report, the tree and m_listaDati.
    ''' </summary>
    Private Sub verificaRettifilo(ByVal pos As Integer, ByVal subentity As Integer, ByVal oLine As AlignmentSubEntityLine, ByVal nodi As TreeNodeCollection, ByVal writer As System.IO.StreamWriter, ByVal Vmax As Double, ByVal Vmin As Double)
        Dim nodo As TreeNode = Nothing
        Try
            ' Length along the alignment, taken as the difference of the end and start stations.
            Dim lunghezza As Double = oLine.EndStation - oLine.StartStation
            ' Any exception, including one from reading XML, is written to the report and marks
            ' the node, and no datiEnt is added for this line.
            Dim NE As String = ReadObjectXDATA("NE")
            Dim dati As New datiEnt
            dati.progressive = New Dictionary(Of String, String)
            dati.verifiche = New Dictionary(Of String, List(Of String))
            writer.WriteLine()
            ' leggeReport splits this header at its first comma, so "ID=3.1 Rettifilo" becomes the
            ' element name and the station range and length become its value.
            writer.WriteLine("ID=" & CStr(pos + 1) & "." & subentity & " Rettifilo" & ", da progressiva " & ScriviProgressiva(oLine.StartStation) & " a " & ScriviProgressiva(oLine.EndStation) & " [Lunghezza=" & Math.Round(lunghezza, 4) & "m]")

            writer.WriteLine("       > Vmax = " & Math.Round(Vmax, 2) & "Km/h")
            writer.WriteLine("       > VMin = " & Math.Round(Vmin, 2) & "Km/h")
            ' The node starts with the OK icon and is switched to the error icon only when the
            ' length check fails or an exception follows its creation.
            nodo = nodi.Add(Convert.ToString(pos + 1) & "." & subentity, Convert.ToString(pos + 1) & "." & subentity & " - Rettifilo")
            nodo.Tag = pos + 1 & "." & subentity
            IconaNodo(nodo, "OK")

            dati.pos = (pos + 1).ToString & "." & subentity
            dati.tipo = "Rettifilo"
            dati.progressive.Add("Iniziale", ScriviProgressiva(oLine.StartStation))
            dati.progressive.Add("Finale", ScriviProgressiva(oLine.EndStation))
            dati.progressive.Add("Vmax", Math.Round(Vmax, 2) & "Km/h")
            dati.progressive.Add("VMin", Math.Round(Vmin, 2) & "Km/h")
            dati.progressive.Add("Lunghezza", Math.Round(lunghezza, 4) & "m")

            Dim pt1 = oLine.StartPoint
            Dim pt2 = oLine.EndPoint
            ' Both end points go into the same progressive dictionary that is stored in dati.
            ScriviPuntoInizialeFinale(pt1, pt2, dati.progressive, writer)

            writer.WriteLine("Verifica Normativa")
            ' The minimum length is the speed divided by a band factor read from the XML: v70 up
            ' to 70 km/h, v200 above 70 up to 200, and v500 above 200. Only the lowest band is
            ' raised to at least 20 m. For example, if v70 held 2, then 30 km/h would give 15 m,
            ' raised to 20 m.
            Dim lunghezzaMinima As Double = 0
            If Vmax <= 70 Then
                ' If leggeXML fails it returns an empty string, and CDbl then throws, so the catch
                ' below reports the error instead of a verdict.
                lunghezzaMinima = Vmax / CDbl(leggeXML(NE, "VERIFICAFERROVIARIA", "Lunghezza_minima_rettifili", "v70"))
                If lunghezzaMinima < 20 Then
                    lunghezzaMinima = 20
                End If
            ElseIf Vmax > 70 And Vmax <= 200 Then
                lunghezzaMinima = Vmax / CDbl(leggeXML(NE, "VERIFICAFERROVIARIA", "Lunghezza_minima_rettifili", "v200"))
            ElseIf Vmax > 200 Then
                lunghezzaMinima = Vmax / CDbl(leggeXML(NE, "VERIFICAFERROVIARIA", "Lunghezza_minima_rettifili", "v500"))
            End If
            ' A length exactly equal to the minimum passes.
            If lunghezza >= lunghezzaMinima Then
                writer.WriteLine("       > Lunghezza MIN del rettifilo OK (maggiore di " & lunghezzaMinima & "m a " & Vmax & "Km/h)")
                ' Each verdict list holds the outcome ("OK" or "KO"), the measured length and the
                ' required minimum, in that order.
                dati.verifiche.Add("Lunghezza minima rettifilo", New List(Of String) From {"OK", Math.Round(lunghezza, 4) & "m", Math.Round(lunghezzaMinima, 4) & "m"})
            Else
                writer.WriteLine("       > Lunghezza MIN del rettifilo NON verificata (minore di " & lunghezzaMinima & "m a " & Vmax & "Km/h)")
                dati.verifiche.Add("Lunghezza minima rettifilo", New List(Of String) From {"KO", Math.Round(lunghezza, 4) & "m", Math.Round(lunghezzaMinima, 4) & "m"})
                IconaNodoErrore(nodo, "STOP")
            End If
            ' Reached only when every earlier step succeeded, so a line that throws leaves the
            ' report text and the node but no data entry.
            m_listaDati.Add(dati)
        Catch ex As System.Exception
            writer.WriteLine("       > Errore di sistema - " & ex.Message)
            If nodo IsNot Nothing Then IconaNodoErrore(nodo, "STOP")
        End Try
    End Sub

    ''' <summary>
    ''' Checks a whole straight element at the speed of the selected rank only. The report still
    ''' lists all four rank speeds for it.
    ''' </summary>
    Private Sub verificaRanghiRettifilo(ByVal pos As Integer, ByVal oLine As AlignmentLine, ByVal nodi As TreeNodeCollection, ByVal writer As System.IO.StreamWriter, ByVal datiT As String, ByVal rangoSel As String)
        Dim nodo As TreeNode = Nothing
        Try
            Dim lunghezza As Double = oLine.EndStation - oLine.StartStation
            ' datiT must hold at least four comma-separated numbers. Fewer cause an index error,
            ' and text that is not a number causes a conversion error, both reported by the catch.
            Dim vel() As String = datiT.Split(",")
            Dim NE As String = ReadObjectXDATA("NE")

            writer.WriteLine()
            writer.WriteLine("ID=" & CStr(pos + 1) & " Rettifilo" & ", da progressiva " & ScriviProgressiva(oLine.StartStation) & " a " & ScriviProgressiva(oLine.EndStation) & " [Lunghezza=" & Math.Round(lunghezza, 4) & "m]")
            writer.WriteLine("       > A = " & Math.Round(CDbl(vel(0)), 2) & "Km/h")
            writer.WriteLine("       > B = " & Math.Round(CDbl(vel(1)), 2) & "Km/h")
            writer.WriteLine("       > C = " & Math.Round(CDbl(vel(2)), 2) & "Km/h")
            writer.WriteLine("       > P = " & Math.Round(CDbl(vel(3)), 2) & "Km/h")
            ' The tree key here is just pos+1, without a sub-entity part.
            nodo = nodi.Add(Convert.ToString(pos + 1), Convert.ToString(pos + 1) & " - Rettifilo")
            nodo.Tag = (pos + 1).ToString
            IconaNodo(nodo, "OK")

            Dim stPt = "Punto Iniziale = (" & Math.Round(oLine.StartPoint.X, 3) & "," & Math.Round(oLine.StartPoint.Y, 3) & ")"
            Dim endPt = "Punto Finale = (" & Math.Round(oLine.EndPoint.X, 3) & "," & Math.Round(oLine.EndPoint.Y, 3) & ")"

            writer.WriteLine("       > " & stPt & ", " & endPt)
            Dim i As Integer = 0
            ' i counts every rank in nomiRanghi, so vel(i) is the speed in the same position as
            ' rangoSel. If rangoSel is not in the list, nothing is checked and no data is added.
            For Each Rango As String In nomiRanghi
                If Rango = rangoSel Then
                    Dim dati As New datiEnt
                    dati.progressive = New Dictionary(Of String, String)
                    dati.verifiche = New Dictionary(Of String, List(Of String))
                    ' The identifier joins the number and the rank with no separator, for example
                    ' element 3 with rank "B" gives "3B".
                    dati.pos = (pos + 1).ToString & Rango
                    dati.tipo = "Rettifilo"
                    dati.progressive.Add("Iniziale", ScriviProgressiva(oLine.StartStation))
                    dati.progressive.Add("Finale", ScriviProgressiva(oLine.EndStation))
                    dati.progressive.Add(Rango, Math.Round(CDbl(vel(i)), 2) & "Km/h")
                    dati.progressive.Add("Lunghezza", Math.Round(lunghezza, 4) & "m")
                    dati.progressive.Add("Punto Iniziale", Math.Round(oLine.StartPoint.X, 3) & "," & Math.Round(oLine.StartPoint.Y, 3))
                    dati.progressive.Add("Punto Finale", Math.Round(oLine.EndPoint.X, 3) & "," & Math.Round(oLine.EndPoint.Y, 3))
                    ' In reports of type "R", leggeReport uses this line to set the rank column
                    ' for the value lines that follow.
                    writer.WriteLine("Rango " & Rango)
                    Dim oVel As Double = CDbl(vel(i))

                    writer.WriteLine("Verifica Normativa")
                    Dim lunghezzaMinima As Double = 0
                    ' Same speed bands and 20 m floor as in verificaRettifilo. For example, with
                    ' datiT "100,90,80,60" and rangoSel second in nomiRanghi, oVel is 90 and the
                    ' v200 factor applies.
                    If oVel <= 70 Then
                        lunghezzaMinima = oVel / CDbl(leggeXML(NE, "VERIFICAFERROVIARIA", "Lunghezza_minima_rettifili", "v70"))
                        If lunghezzaMinima < 20.0 Then
                            lunghezzaMinima = 20
                        End If
                    ElseIf oVel > 70 And oVel <= 200 Then
                        lunghezzaMinima = oVel / CDbl(leggeXML(NE, "VERIFICAFERROVIARIA", "Lunghezza_minima_rettifili", "v200"))
                    ElseIf oVel > 200 Then
                        lunghezzaMinima = oVel / CDbl(leggeXML(NE, "VERIFICAFERROVIARIA", "Lunghezza_minima_rettifili", "v500"))
                    End If
                    If lunghezza >= lunghezzaMinima Then
                        writer.WriteLine("       > Lunghezza MIN del rettifilo OK (maggiore di " & lunghezzaMinima & "m a " & oVel & "Km/h)")
                        dati.verifiche.Add("Lunghezza minima rettifilo", New List(Of String) From {"OK", Math.Round(lunghezza, 4) & "m", Math.Round(lunghezzaMinima, 4) & "m"})
                    Else
                        writer.WriteLine("       > Lunghezza MIN del rettifilo NON verificata (minore di " & lunghezzaMinima & "m a " & oVel & "Km/h)")
                        dati.verifiche.Add("Lunghezza minima rettifilo", New List(Of String) From {"KO", Math.Round(lunghezza, 4) & "m", Math.Round(lunghezzaMinima, 4) & "m"})
                        IconaNodoErrore(nodo, "STOP")
                    End If

                    m_listaDati.Add(dati)
                End If
                ' Incremented for every rank, selected or not, to keep i aligned with vel.
                i += 1
            Next
        Catch ex As System.Exception
            writer.WriteLine("       > Errore di sistema - " & ex.Message)
            If nodo IsNot Nothing Then IconaNodoErrore(nodo, "STOP")
        End Try
    End Sub
    ''' <summary>
    ''' Sub-entity variant of the rank check. The only differences are the "pos+1.subentity"
    ''' identifiers in the header, tree key and dati.pos.
    ''' </summary>
    Private Sub verificaRanghiRettifilo(ByVal pos As Integer, ByVal subentity As Integer, ByVal oLine As AlignmentSubEntityLine, ByVal nodi As TreeNodeCollection, ByVal writer As System.IO.StreamWriter, ByVal datiT As String, ByVal rangoSel As String)
        Dim nodo As TreeNode = Nothing
        Try
            Dim lunghezza As Double = oLine.EndStation - oLine.StartStation
            Dim vel() As String = datiT.Split(",")
            Dim NE As String = ReadObjectXDATA("NE")

            writer.WriteLine()
            writer.WriteLine("ID=" & CStr(pos + 1) & "." & subentity & " Rettifilo" & ", da progressiva " & ScriviProgressiva(oLine.StartStation) & " a " & ScriviProgressiva(oLine.EndStation) & " [Lunghezza=" & Math.Round(lunghezza, 4) & "m]")
            writer.WriteLine("       > A = " & Math.Round(CDbl(vel(0)), 2) & "Km/h")
            writer.WriteLine("       > B = " & Math.Round(CDbl(vel(1)), 2) & "Km/h")
            writer.WriteLine("       > C = " & Math.Round(CDbl(vel(2)), 2) & "Km/h")
            writer.WriteLine("       > P = " & Math.Round(CDbl(vel(3)), 2) & "Km/h")
            nodo = nodi.Add(Convert.ToString(pos + 1) & "." & subentity, Convert.ToString(pos + 1) & "." & subentity & " - Rettifilo")
            nodo.Tag = pos + 1 & "." & subentity
            IconaNodo(nodo, "OK")

            Dim stPt = "Punto Iniziale = (" & Math.Round(oLine.StartPoint.X, 3) & "," & Math.Round(oLine.StartPoint.Y, 3) & ")"
            Dim endPt = "Punto Finale = (" & Math.Round(oLine.EndPoint.X, 3) & "," & Math.Round(oLine.EndPoint.Y, 3) & ")"

            writer.WriteLine("       > " & stPt & ", " & endPt)
            Dim i As Integer = 0
            For Each Rango As String In nomiRanghi
                If Rango = rangoSel Then

                    Dim dati As New datiEnt
                    dati.progressive = New Dictionary(Of String, String)
                    dati.verifiche = New Dictionary(Of String, List(Of String))
                    ' For example, element 2, sub-entity 1 and rank "A" give "2.1A".
                    dati.pos = (pos + 1).ToString & "." & subentity & Rango
                    dati.tipo = "Rettifilo"
                    dati.progressive.Add("Iniziale", ScriviProgressiva(oLine.StartStation))
                    dati.progressive.Add("Finale", ScriviProgressiva(oLine.EndStation))
                    dati.progressive.Add(Rango, Math.Round(CDbl(vel(i)), 2) & "Km/h")
                    dati.progressive.Add("Lunghezza", Math.Round(lunghezza, 4) & "m")
                    dati.progressive.Add("Punto Iniziale", Math.Round(oLine.StartPoint.X, 3) & "," & Math.Round(oLine.StartPoint.Y, 3))
                    dati.progressive.Add("Punto Finale", Math.Round(oLine.EndPoint.X, 3) & "," & Math.Round(oLine.EndPoint.Y, 3))
                    writer.WriteLine("Rango " & Rango)
                    Dim oVel As Double = CDbl(vel(i))

                    writer.WriteLine("Verifica Normativa")
                    Dim lunghezzaMinima As Double = 0
                    If oVel <= 70 Then
                        lunghezzaMinima = oVel / CDbl(leggeXML(NE, "VERIFICAFERROVIARIA", "Lunghezza_minima_rettifili", "v70"))
                        If lunghezzaMinima < 20.0 Then
                            lunghezzaMinima = 20
                        End If
                    ElseIf oVel > 70 And oVel <= 200 Then
                        lunghezzaMinima = oVel / CDbl(leggeXML(NE, "VERIFICAFERROVIARIA", "Lunghezza_minima_rettifili", "v200"))
                    ElseIf oVel > 200 Then
                        lunghezzaMinima = oVel / CDbl(leggeXML(NE, "VERIFICAFERROVIARIA", "Lunghezza_minima_rettifili", "v500"))
                    End If
                    If lunghezza >= lunghezzaMinima Then
                        writer.WriteLine("       > Lunghezza MIN del rettifilo OK (maggiore di " & lunghezzaMinima & "m a " & oVel & "Km/h)")
                        dati.verifiche.Add("Lunghezza minima rettifilo", New List(Of String) From {"OK", Math.Round(lunghezza, 4) & "m", Math.Round(lunghezzaMinima, 4) & "m"})
                    Else
                        writer.WriteLine("       > Lunghezza MIN del rettifilo NON verificata (minore di " & lunghezzaMinima & "m a " & oVel & "Km/h)")
                        dati.verifiche.Add("Lunghezza minima rettifilo", New List(Of String) From {"KO", Math.Round(lunghezza, 4) & "m", Math.Round(lunghezzaMinima, 4) & "m"})
                        IconaNodoErrore(nodo, "STOP")
                    End If
                    m_listaDati.Add(dati)

                End If
                i += 1
            Next
        Catch ex As System.Exception
            writer.WriteLine("       > Errore di sistema - " & ex.Message)
            If nodo IsNot Nothing Then IconaNodoErrore(nodo, "STOP")
        End Try
    End Sub
    ''' <summary>
    ''' Parses a report written by the checks above into flat rows of element, rank, check type and
    ''' value, keeping the element, rank and type in effect while reading forward.
    ''' </summary>
    Public Function leggeReport(ByVal nomeFile As String, ByVal tipoReport As String) As List(Of datiTabella)
        Dim result As New List(Of datiTabella)
        Try
            Using reader As New System.IO.StreamReader(nomeFile)
                ' Everything before the first "ID=" line is preamble and is skipped. The loop
                ' exits holding that ID line, so it is processed in the same pass.
                Dim preamble As Boolean = True
                Dim lineStr As String = ""
                Dim ent As String = ""
                Dim tipo As String = ""
                Dim val As String = ""
                Dim rango As String = ""
                While Not reader.EndOfStream
                    If preamble Then
                        Do
                            ' If the file has no "ID=" line, ReadLine returns Nothing at the end,
                            ' StartsWith throws, and the catch returns an empty list.
                            lineStr = reader.ReadLine()
                        Loop While Not lineStr.StartsWith("ID=")
                        preamble = False
                    Else
                        lineStr = reader.ReadLine()
                    End If

                    '----- SALVO DATI -----

                    Dim salva As Boolean = False
                    If lineStr.StartsWith("ID=") Then

                        ' ent is the text between "ID=" and the first comma. "ID=3.1 Rettifilo, da
                        ' progressiva ..." gives "3.1 Rettifilo", and val gets everything after
                        ' that comma. A line without a comma (an unsupported element) is all ent.
                        Dim virgola As Integer = If(lineStr.Contains(","), lineStr.IndexOf(","), lineStr.Length)
                        ent = lineStr.Substring(3, virgola - 3)
                        ' A new element clears the rank and sets the type to "Dati", so its header
                        ' and speed lines are grouped as data until a heading such as "Verifica
                        ' Normativa" appears.
                        rango = ""
                        tipo = "Dati"
                        val = If(virgola < lineStr.Length, lineStr.Substring(virgola + 1), "")
                        salva = True

                    ElseIf lineStr.StartsWith("       > ") Then
                        val = lineStr.Substring(9)
                        salva = True
                    ElseIf tipoReport = "R" AndAlso lineStr.StartsWith("Rango") Then
                        rango = lineStr
                    Else
                        ' Every other line, blank ones included, becomes the current type but adds
                        ' no row. A blank line before an ID is harmless because the ID resets the
                        ' type.
                        tipo = lineStr
                    End If

                    If salva Then
                        Dim d As New datiTabella
                        d.ent = ent
                        d.rango = rango
                        d.tipo = tipo
                        d.val = val
                        result.Add(d)
                    End If
                End While
            End Using
        Catch ex As Exception
        End Try
        ' Any read or parse error is swallowed, so the caller gets the rows collected up to that
        ' point.
        Return result
    End Function

    ''' <summary>
    ''' Inserts in model space, at a point picked by the user, a table titled with the check type and
    ''' the alignment name, with one row per report line read by leggeReport.
    ''' </summary>
    Public Sub creaTabella(ByVal tipoTab As String, ByVal nomeTracciato As String, ByVal tipoReport As String, ByVal dati As List(Of datiTabella))
        Dim acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        ' If the user cancels the point prompt, nothing is drawn.
        Dim ppr As PromptPointResult = acDoc.Editor.GetPoint(New PromptPointOptions(vbLf & "Punto di inserimento tabella: "))
        If ppr.Status <> PromptStatus.OK Then Exit Sub
        Dim intestazioni() As String = {"Elemento", "Rango", "Verifica", "Valore"}
        ' The document is locked because the table is written to the database outside a command
        ' context, for example from a form.
        Using acDoc.LockDocument()
            Using tr As Transaction = acDoc.Database.TransactionManager.StartTransaction
                Dim bt As BlockTable = tr.GetObject(acDoc.Database.BlockTableId, OpenMode.ForRead)
                Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
                Dim tb As New Table()
                tb.Position = ppr.Value
                ' Title row, header row, then one row per datiTabella.
                tb.SetSize(dati.Count + 2, intestazioni.Length)
                ' Only the first cell of the title row gets text. The other cells of that row stay
                ' empty.
                tb.Cells(0, 0).TextString = tipoTab & " - " & nomeTracciato
                For c As Integer = 0 To intestazioni.Length - 1
                    tb.Cells(1, c).TextString = intestazioni(c)
                Next
                For r As Integer = 0 To dati.Count - 1
                    ' Data rows begin at index 2, after the title and header rows.
                    tb.Cells(r + 2, 0).TextString = dati(r).ent
                    tb.Cells(r + 2, 1).TextString = dati(r).rango
                    tb.Cells(r + 2, 2).TextString = dati(r).tipo
                    tb.Cells(r + 2, 3).TextString = dati(r).val
                Next
                ms.AppendEntity(tb)
                tr.AddNewlyCreatedDBObject(tb, True)
                ' Without Commit, disposing the transaction would abort it and the table would not
                ' be kept.
                tr.Commit()
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Asks the user to pick a profile, stores it in m_Profile and returns True once an object id
    ''' was obtained. It returns False on cancel or error.
    ''' </summary>
    Public Function selDiagramma(ByVal tipo As String) As Boolean
        Dim bOk As Boolean = False
        Try
            Dim peo As New PromptEntityOptions(vbLf & "Selezionare diagramma " & tipo & ": ")
            peo.SetRejectMessage(vbLf & "La selezione deve essere un profilo:" & vbLf)
            ' False allows classes derived from Profile as well as Profile itself.
            peo.AddAllowedClass(GetType(Profile), False)
            Dim per As PromptEntityResult = m_Editor.GetEntity(peo)
            ' A cancelled or failed pick returns a null ObjectId, so bOk stays False.
            If Not per.ObjectId.IsNull Then
                Using tr As Transaction = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.TransactionManager.StartTransaction
                    m_Profile = TryCast(tr.GetObject(per.ObjectId, OpenMode.ForRead), Profile)
                    bOk = True
                End Using
            End If
        Catch e As SystemException
            m_Editor.WriteMessage("Errore lettura profilo: " & e.Message & Convert.ToChar(10))
        End Try
        Return bOk
    End Function
    ''' <summary>
    ''' Writes val into the eRate attribute of the cant table named nome in the cant standards file
    ''' chosen by the AutoCAD language. The Boolean result is converted to Double, so callers get -1
    ''' on success and 0 on any error.
    ''' </summary>
    Public Function scriveXML(ByVal nome As String, ByVal val As String) As Double
        Dim ret As Boolean = False
        Try
            ' Locale 1033 selects the English file from the configuration. Every other locale
            ' selects the Italian one.
            Dim language = If(Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication.LocaleId = 1033, "ENG", "ITA")
            Dim doc As New XmlDocument()
            Dim file As String = If(language = "ITA", leggeConfig("cantStdFile"), leggeConfig("cantStdFileENG"))

            doc.Load(file)
            Dim root As XmlNodeList = doc.GetElementsByTagName("CantTables")

            ' Only the first CantTables element is searched, and only the first CantTable whose
            ' name matches is changed.
            For i As Integer = 0 To root(0).ChildNodes.Count - 1
                If root(0).ChildNodes(i).Name = "CantTable" Then
                    Dim curveNode As XmlElement = DirectCast(root(0).ChildNodes(i), XmlElement)
                    If curveNode.Attributes("name").Value = nome Then
                        ' The attribute is set on the first child of the table's first child, so
                        ' the file must put that element first.
                        DirectCast(curveNode.FirstChild.FirstChild, XmlElement).Attributes("eRate").Value = val
                        Exit For
                    End If
                End If
            Next
            ' The file is saved even when no table matched, rewriting it unchanged.
            doc.Save(file)
            ret = True
        Catch ex As Exception
        End Try
        Return ret
    End Function
    ''' <summary>
    ''' Returns the text of a setting found by the path nuovi or esistenti, then tipoVer, then
    ''' tipoVal, then val when val is not empty. The first match is used, and an empty string is
    ''' returned when nothing is found.
    ''' </summary>
    Public Function leggeXML(ByVal NE As String, ByVal tipoVer As String, ByVal tipoVal As String, ByVal val As String) As String
        Dim ret As String = ""
        Try

            Dim path = IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)

            '==================FILE XML================
            Dim doc As New XmlDocument()
            ' The file name comes from the configuration and is resolved against the folder of the
            ' running assembly, not the current directory.
            Dim file As String = path & "\" & leggeConfig("verStdFile")

            doc.Load(file)

            ' Only the first element with that tag is searched. If there is none, root(0) is
            ' Nothing and the access throws into the catch.
            Dim root As XmlNodeList = doc.GetElementsByTagName(If(NE = "Tracciato nuovo", "nuovi", "esistenti"))

            For i As Integer = 0 To root(0).ChildNodes.Count - 1
                If root(0).ChildNodes(i).Name = tipoVer Then
                    Dim achildNode = root(0).ChildNodes(i)
                    For j As Integer = 0 To achildNode.ChildNodes.Count - 1
                        If achildNode.ChildNodes(j).Name = tipoVal Then
                            Dim targetNode = achildNode.ChildNodes(j)
                            ' An empty val returns the whole text of the tipoVal element,
                            ' including the text of any child elements.
                            If val = "" Then
                                ret = (DirectCast(targetNode, XmlElement)).InnerText
                                Return ret
                            Else
                                For k As Integer = 0 To targetNode.ChildNodes.Count - 1
                                    If targetNode.ChildNodes(k).Name = val Then
                                        ret = (DirectCast(targetNode.ChildNodes(k), XmlElement)).InnerText
                                        Return ret
                                    End If
                                Next
                            End If
                        End If

                    Next
                End If
            Next
        Catch ex As Exception
            ' A load or lookup error is shown to the user and the function still returns an empty
            ' string. Numeric callers then fail when they convert it with CDbl.
            MsgBox("Errore lettura XML dati verifica (" & NE & " - " & tipoVer & " - " & tipoVal & " - " & val & " : " & ex.Message & ")", MsgBoxStyle.Critical, "Definizione velocità")
        End Try
        ' Reached with an empty string when no element matched, and in that case no message is
        ' shown.
        Return ret
    End Function


End Class
