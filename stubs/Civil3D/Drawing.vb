' Stand-in for AutoCAD Civil 3D (the drawing file): not the real product.
'
' A drawing is an XML file, read by Host.Open and written back in the same form by SAVE:
'   <Drawing colorTheme="1">                        COLORTHEME system variable (0 dark, 1 light)
'     <Alignment name="…" criteria="…">             criteria: design criteria file, relative to the drawing's folder
'       <XData app="C3DCKFERIT"><Value code="1000">T=…</Value>…</XData>      one element per application
'       <DesignSpeed station="0" value="160" />                              km/h, in force from the station on
'       <CrossSlope station="0" slope="-0.025" />                            right inside lane, interpolated linearly
'       <Line start="0" end="600" startPoint="x,y" endPoint="x,y" />         entities in path order
'       <Arc … radius="2000" />
'       <Spiral … a="632.46" radiusIn="INF" radiusOut="2000" definition="Clothoid" direction="DirectionRight" />
'       <SpiralCurveSpiral><Spiral …/><Arc …/><Spiral …/></SpiralCurveSpiral>
'       <CantCurve start="800" end="1250">                                   along the arc; critical stations (type 768-771,
'         <CriticalStation station="600" type="768" cant="0" />…             applied cant in metres) also over the transitions
'       </CantCurve>
'       <Profile name="…">
'         <Tangent start="0" end="1000" startElevation="120" endElevation="125" />
'         <Circular … radius="15000" curve="Crest" />  <ParabolaSymmetric … radius="…" curve="Sag" />
'         <ParabolaAsymmetric … k="180" curve="Crest" />
'       </Profile>
'     </Alignment>
'     <Table position="x,y,z" rows="2" columns="3"><Cell row="0" column="0">text</Cell>…</Table>
'   </Drawing>
' An entity element is named after its AlignmentEntityType. Line, Arc and Spiral carry their values themselves;
' the other types hold their sub-entities (Line, Arc, Spiral elements) in order. Lengths are end - start station,
' entity ids follow the order, grades follow the elevations. Numbers use XML form (invariant, INF for infinity).
Imports System.Xml
Imports System.Xml.Linq
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.Civil.DatabaseServices
Imports AcDb = Autodesk.AutoCAD.DatabaseServices

Namespace Civil3D

    Friend Module Drawing

        Function Load(path As String) As AcDb.Database
            Dim root = XDocument.Load(path).Root
            Dim db As New AcDb.Database() With {.FileName = IO.Path.GetFullPath(path)}
            If root.@colorTheme IsNot Nothing Then db.ColorTheme = CInt(root.@colorTheme)
            For Each element In root.Elements()
                Select Case element.Name.LocalName
                    Case "Alignment" : LoadAlignment(db, element)
                    Case "Table" : db.ModelSpace.AppendEntity(LoadTable(element))
                End Select
            Next
            Return db
        End Function

        Sub Save(db As AcDb.Database, path As String)
            Dim root As New XElement("Drawing", New XAttribute("colorTheme", db.ColorTheme))
            ' Only alignments and tables are written from model space, and profiles only inside
            ' their owning alignment, so any other entity and any profile whose owner is not a
            ' saved alignment is dropped; this differs from Civil 3D, where Database.SaveAs keeps
            ' every object of the drawing.
            For Each entity In db.ModelSpace.Entities
                If TypeOf entity Is Alignment Then root.Add(SaveAlignment(db, DirectCast(entity, Alignment)))
                If TypeOf entity Is AcDb.Table Then root.Add(SaveTable(DirectCast(entity, AcDb.Table)))
            Next
            Dim document As New XDocument(New XComment(" Drawing of the AutoCAD Civil 3D stand-in (not the real product) "), root)
            Dim settings As New XmlWriterSettings() With {.Indent = True, .NewLineChars = vbLf, .Encoding = New Text.UTF8Encoding(False), .OmitXmlDeclaration = True}
            Using writer = XmlWriter.Create(path, settings)
                document.Save(writer)
            End Using
            IO.File.AppendAllText(path, vbLf)
        End Sub

        ''' <summary>Where the view starts: the extents of the alignments.</summary>
        Function Extents(db As AcDb.Database) As AcDb.ViewTableRecord
            Dim points = db.ModelSpace.Entities.OfType(Of Alignment)().SelectMany(Function(a) a.Entities.Items).
                SelectMany(Function(e) {e.StartPoint, e.EndPoint}).ToList()
            If points.Count = 0 Then Return New AcDb.ViewTableRecord() With {.Width = 100, .Height = 100}
            Dim minX = points.Min(Function(p) p.X), maxX = points.Max(Function(p) p.X)
            Dim minY = points.Min(Function(p) p.Y), maxY = points.Max(Function(p) p.Y)
            Return New AcDb.ViewTableRecord() With {.CenterPoint = New Point2d((minX + maxX) / 2, (minY + maxY) / 2),
                                                    .Width = maxX - minX, .Height = maxY - minY}
        End Function

        Private Sub LoadAlignment(db As AcDb.Database, element As XElement)
            Dim alignment As New Alignment(element.@name) With {.CriteriaPath = element.@criteria}
            db.ModelSpace.AppendEntity(alignment)
            For Each child In element.Elements()
                Select Case child.Name.LocalName
                    Case "XData"
                        Dim app = child.@app
                        If Not db.RegApps.Has(app) Then db.RegApps.Add(New AcDb.RegAppTableRecord() With {.Name = app})
                        Dim values = child.Elements("Value").Select(Function(v) New AcDb.TypedValue(CInt(v.@code), v.Value))
                        alignment.XData = New AcDb.ResultBuffer({New AcDb.TypedValue(1001, app)}.Concat(values).ToArray())
                    Case "DesignSpeed"
                        alignment.DesignSpeeds.Add(Number(child, "station"), Number(child, "value"))
                    Case "CrossSlope"
                        alignment.CrossSlopes(Number(child, "station")) = Number(child, "slope")
                    Case "CantCurve"
                        Dim curve As New CANTCurve(Number(child, "start"), Number(child, "end"))
                        For Each c In child.Elements("CriticalStation")
                            curve.CANTCriticalStations.Items.Add(New CANTCriticalStation(
                                Number(c, "station"), CType(CInt(c.@type), Autodesk.Civil.SuperelevationCriticalStationType), Number(c, "cant")))
                        Next
                        alignment.CANTCurves.Items.Add(curve)
                    Case "Profile"
                    Case Else
                        alignment.Entities.Items.Add(LoadEntity(alignment, child))
                End Select
            Next
            For Each child In element.Elements("Profile")
                Dim profile As New Profile(child.@name, alignment)
                For Each e In child.Elements()
                    Dim entity = LoadProfileEntity(e)
                    entity.Owner = profile.Entities
                    profile.Entities.Items.Add(entity)
                Next
                db.ModelSpace.AppendEntity(profile)
            Next
        End Sub

        Private Function LoadEntity(alignment As Alignment, element As XElement) As AlignmentCurve
            Dim type = CType([Enum].Parse(GetType(AlignmentEntityType), element.Name.LocalName), AlignmentEntityType)
            Dim entity As AlignmentCurve
            Select Case type
                Case AlignmentEntityType.Line : entity = New AlignmentLine()
                Case AlignmentEntityType.Arc : entity = New AlignmentArc()
                Case AlignmentEntityType.Spiral : entity = New AlignmentSpiral()
                Case AlignmentEntityType.SpiralCurveSpiral, AlignmentEntityType.SpiralCurve, AlignmentEntityType.CurveSpiral
                    entity = New AlignmentSCS(type)
                Case AlignmentEntityType.SpiralLineSpiral, AlignmentEntityType.SpiralLine, AlignmentEntityType.LineSpiral
                    entity = New AlignmentSTS(type)
                Case AlignmentEntityType.SpiralCurveSpiralCurveSpiral : entity = New AlignmentSCSCS()
                Case AlignmentEntityType.SpiralCurveSpiralSpiralCurveSpiral : entity = New AlignmentSCSSCS()
                Case AlignmentEntityType.CurveLineCurve : entity = New AlignmentCLC()
                Case Else : Throw New NotSupportedException("Alignment entity type " & type.ToString() & " is not supported by the stand-in.")
            End Select
            entity.Owner = alignment
            Dim parts = If(element.HasElements, element.Elements(), {element})
            For Each part In parts
                Dim subEntity = LoadSubEntity(part)
                subEntity.Parent = entity
                entity.SubEntities.Add(subEntity)
            Next
            Return entity
        End Function

        Private Function LoadSubEntity(e As XElement) As AlignmentSubEntity
            Dim s1 = Number(e, "start"), s2 = Number(e, "end")
            Dim p1 = ToPoint2d(e.@startPoint), p2 = ToPoint2d(e.@endPoint)
            Select Case e.Name.LocalName
                Case "Line"
                    Return New AlignmentSubEntityLine(s1, s2, p1, p2)
                Case "Arc"
                    Return New AlignmentSubEntityArc(s1, s2, p1, p2, Number(e, "radius"))
                Case Else
                    Return New AlignmentSubEntitySpiral(s1, s2, p1, p2, Number(e, "a"), Number(e, "radiusIn"), Number(e, "radiusOut"),
                        CType([Enum].Parse(GetType(Autodesk.Civil.SpiralType), e.@definition), Autodesk.Civil.SpiralType),
                        CType([Enum].Parse(GetType(SpiralDirectionType), e.@direction), SpiralDirectionType))
            End Select
        End Function

        Private Function LoadProfileEntity(e As XElement) As ProfileEntity
            Dim s1 = Number(e, "start"), s2 = Number(e, "end")
            Dim z1 = Number(e, "startElevation"), z2 = Number(e, "endElevation")
            Dim curve = If(e.@curve Is Nothing, VerticalCurveType.Crest, CType([Enum].Parse(GetType(VerticalCurveType), e.@curve), VerticalCurveType))
            Select Case e.Name.LocalName
                Case "Tangent" : Return New ProfileTangent(s1, s2, z1, z2)
                Case "Circular" : Return New ProfileCircular(s1, s2, z1, z2, Number(e, "radius"), curve)
                Case "ParabolaSymmetric" : Return New ProfileParabolaSymmetric(s1, s2, z1, z2, Number(e, "radius"), curve)
                Case "ParabolaAsymmetric" : Return New ProfileParabolaAsymmetric(s1, s2, z1, z2, Number(e, "k"), curve)
            End Select
            Throw New NotSupportedException("Profile entity " & e.Name.LocalName & " is not supported by the stand-in.")
        End Function

        Private Function LoadTable(e As XElement) As AcDb.Table
            Dim table As New AcDb.Table()
            Dim p = e.@position.Split(","c).Select(Function(v) XmlConvert.ToDouble(v)).ToArray()
            table.Position = New Point3d(p(0), p(1), p(2))
            table.SetSize(CInt(e.@rows), CInt(e.@columns))
            For Each c In e.Elements("Cell")
                table.Cells(CInt(c.@row), CInt(c.@column)).TextString = c.Value
            Next
            Return table
        End Function

        Private Function SaveAlignment(db As AcDb.Database, alignment As Alignment) As XElement
            Dim e As New XElement("Alignment", New XAttribute("name", alignment.Name))
            If Not String.IsNullOrEmpty(alignment.CriteriaPath) Then e.Add(New XAttribute("criteria", alignment.CriteriaPath))
            Dim xdata = If(alignment.XData?.AsArray(), New AcDb.TypedValue() {})
            For Each item In xdata
                If item.TypeCode = 1001 Then
                    e.Add(New XElement("XData", New XAttribute("app", item.Value)))
                Else
                    e.Elements("XData").Last().Add(New XElement("Value", New XAttribute("code", item.TypeCode), item.Value))
                End If
            Next
            For Each speed In alignment.DesignSpeeds
                e.Add(New XElement("DesignSpeed", Attr("station", speed.Station), Attr("value", speed.Value)))
            Next
            For Each slope In alignment.CrossSlopes
                e.Add(New XElement("CrossSlope", Attr("station", slope.Key), Attr("slope", slope.Value)))
            Next
            For Each entity In alignment.Entities.Items
                ' An entity with a single sub-entity whose type is no later than Spiral in the
                ' enum is written as a bare Line, Arc or Spiral element; LoadEntity reads an
                ' element without children back as a one-part entity of that type, so the round
                ' trip keeps the type.
                If entity.SubEntityCount = 1 AndAlso entity.EntityType <= AlignmentEntityType.Spiral Then
                    e.Add(SaveSubEntity(entity(0)))
                Else
                    e.Add(New XElement(entity.EntityType.ToString(), entity.SubEntities.Select(AddressOf SaveSubEntity)))
                End If
            Next
            For Each curve In alignment.CANTCurves
                e.Add(New XElement("CantCurve", Attr("start", curve.StartStation), Attr("end", curve.EndStation),
                    curve.CANTCriticalStations.Select(Function(c) New XElement("CriticalStation",
                        Attr("station", c.Station), New XAttribute("type", CInt(c.StationType)), Attr("cant", c.AppliedCANT)))))
            Next
            For Each profile In db.ModelSpace.Entities.OfType(Of Profile)().Where(Function(p) p.Owner Is alignment)
                e.Add(New XElement("Profile", New XAttribute("name", profile.Name), profile.Entities.Items.Select(AddressOf SaveProfileEntity)))
            Next
            Return e
        End Function

        Private Function SaveSubEntity(s As AlignmentSubEntity) As XElement
            Dim e As New XElement(s.SubEntityType.ToString(), Attr("start", s.StartStation), Attr("end", s.EndStation),
                                  New XAttribute("startPoint", PointText(s.StartPoint)), New XAttribute("endPoint", PointText(s.EndPoint)))
            If TypeOf s Is AlignmentSubEntityArc Then e.Add(Attr("radius", DirectCast(s, AlignmentSubEntityArc).Radius))
            If TypeOf s Is AlignmentSubEntitySpiral Then
                Dim spiral = DirectCast(s, AlignmentSubEntitySpiral)
                e.Add(Attr("a", spiral.A), Attr("radiusIn", spiral.RadiusIn), Attr("radiusOut", spiral.RadiusOut),
                      New XAttribute("definition", spiral.SpiralDefinition), New XAttribute("direction", spiral.Direction))
            End If
            Return e
        End Function

        Private Function SaveProfileEntity(p As ProfileEntity) As XElement
            Dim e As New XElement(p.EntityType.ToString(), Attr("start", p.StartStation), Attr("end", p.EndStation),
                                  Attr("startElevation", p.StartElevation), Attr("endElevation", p.EndElevation))
            Select Case p.EntityType
                Case ProfileEntityType.Circular
                    Dim c = DirectCast(p, ProfileCircular)
                    e.Add(Attr("radius", c.Radius), New XAttribute("curve", c.CurveType))
                Case ProfileEntityType.ParabolaSymmetric
                    Dim c = DirectCast(p, ProfileParabolaSymmetric)
                    e.Add(Attr("radius", c.Radius), New XAttribute("curve", c.CurveType))
                Case ProfileEntityType.ParabolaAsymmetric
                    Dim c = DirectCast(p, ProfileParabolaAsymmetric)
                    e.Add(Attr("k", c.K), New XAttribute("curve", c.CurveType))
            End Select
            Return e
        End Function

        Private Function SaveTable(table As AcDb.Table) As XElement
            Dim e As New XElement("Table",
                New XAttribute("position", String.Join(",", {table.Position.X, table.Position.Y, table.Position.Z}.Select(Function(v) XmlConvert.ToString(v)))),
                New XAttribute("rows", table.Texts.GetLength(0)), New XAttribute("columns", table.Texts.GetLength(1)))
            For r = 0 To table.Texts.GetLength(0) - 1
                For c = 0 To table.Texts.GetLength(1) - 1
                    If table.Texts(r, c) IsNot Nothing Then
                        e.Add(New XElement("Cell", New XAttribute("row", r), New XAttribute("column", c), table.Texts(r, c)))
                    End If
                Next
            Next
            Return e
        End Function

        Private Function Number(e As XElement, name As String) As Double
            Return XmlConvert.ToDouble(e.Attribute(name).Value)
        End Function

        Private Function Attr(name As String, value As Double) As XAttribute
            Return New XAttribute(name, XmlConvert.ToString(value))
        End Function

        Private Function ToPoint2d(text As String) As Point2d
            Dim p = text.Split(","c)
            Return New Point2d(XmlConvert.ToDouble(p(0)), XmlConvert.ToDouble(p(1)))
        End Function

        Private Function PointText(p As Point2d) As String
            Return XmlConvert.ToString(p.X) & "," & XmlConvert.ToString(p.Y)
        End Function

    End Module

End Namespace
