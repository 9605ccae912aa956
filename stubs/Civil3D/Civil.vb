' Stand-in for AutoCAD Civil 3D (Civil part, Autodesk.Civil.* and Autodesk.Aec): not the real product.
' Only the types and members the plug-ins call, written from the callers. Values are those of the drawing.
Imports Autodesk.AutoCAD.Geometry
Imports AcDb = Autodesk.AutoCAD.DatabaseServices
Imports AcRx = Autodesk.AutoCAD.Runtime

Namespace Autodesk.Aec

    Public NotInheritable Class ProductInformation
        Private Sub New()
        End Sub

        ''' <summary>
        ''' AEC release number of the product this host stands for, a current Civil 3D (8.7); VerificaNormativa
        ''' refuses to run on 7.5 and older releases.
        ''' </summary>
        Public Shared ReadOnly Property VersionIdAsDouble As Double = 8.7
    End Class

End Namespace

Namespace Autodesk.Civil

    ''' <summary>Only Clothoid's value (256) is relied on; the others let a drawing hold non-clothoid spirals.</summary>
    Public Enum SpiralType
        Clothoid = 256
        SineHalfWave = 257
        Bloss = 259
        CubicParabola = 260
    End Enum

    Public Enum SuperelevationCrossSegmentType
        RightInLaneCrossSlope = 0
    End Enum

    ''' <summary>Cant critical stations: level rail ends at a transition's start, full cant begins at its end.</summary>
    Public Enum SuperelevationCriticalStationType
        EndLevelRail = 768
        BeginLevelRail = 769
        BeginFullCant = 770
        EndFullCant = 771
    End Enum

    Public Class CivilException
        Inherits SystemException
    End Class

    Public Class EntityNotFoundException
        Inherits CivilException
    End Class

End Namespace

Namespace Autodesk.Civil.ApplicationServices

    Public NotInheritable Class CivilApplication
        Private Sub New()
        End Sub

        Public Shared ReadOnly Property ActiveDocument As CivilDocument
            Get
                Return New CivilDocument(AcDb.HostApplicationServices.WorkingDatabase)
            End Get
        End Property
    End Class

    Public Class CivilDocument
        Private ReadOnly database As AcDb.Database

        Friend Sub New(database As AcDb.Database)
            Me.database = database
        End Sub

        ''' <summary>The alignments in drawing order.</summary>
        Public Function GetAlignmentIds() As AcDb.ObjectIdCollection
            Return New AcDb.ObjectIdCollection(
                database.ModelSpace.Entities.OfType(Of DatabaseServices.Alignment)().Select(Function(a) a.ObjectId))
        End Function
    End Class

End Namespace

Namespace Autodesk.Civil.DatabaseServices

    Public Enum AlignmentEntityType
        Line = 257
        Arc = 258
        Spiral = 259
        SpiralCurveSpiral = 260
        SpiralLineSpiral = 261
        SpiralLine = 262
        LineSpiral = 263
        SpiralCurve = 264
        CurveSpiral = 265
        SpiralSpiralCurveSpiralSpiral = 266
        MultipleSegments = 267
        SpiralCurveSpiralCurveSpiral = 268
        SpiralCurveSpiralSpiralCurveSpiral = 269
        SpiralSpiral = 270
        SpiralSpiralCurve = 271
        CurveSpiralSpiral = 272
        CurveLineCurve = 273
        CurveReverseCurve = 274
        CurveCurveReverseCurve = 275
        ReverseSpiralSpiralCurveSpiral = 276
        SpiralCurveSpiralReverseSpiral = 277
    End Enum

    Public Enum AlignmentSubEntityType
        Line = 0
        Arc = 1
        Spiral = 2
    End Enum

    Public Enum SpiralDirectionType
        DirectionRight = 0
        DirectionLeft = 1
    End Enum

    Public Enum ProfileEntityType
        Tangent = 257
        Circular = 258
        ParabolaSymmetric = 259
        ParabolaAsymmetric = 260
    End Enum

    Public Enum VerticalCurveType
        Sag = 769
        Crest = 770
    End Enum

    Public MustInherit Class Entity
        Inherits AcDb.Entity

        Protected Sub New(name As String)
            Me.Name = name
        End Sub

        Public ReadOnly Property Name As String
    End Class

    Public NotInheritable Class Alignment
        Inherits Entity

        ''' <summary>Stations closer than this count as the same.</summary>
        Friend Const Tolerance As Double = 0.000001

        ''' <summary>Design criteria file as written in the drawing, relative to the drawing's folder.</summary>
        Friend CriteriaPath As String
        ''' <summary>Right inside lane cross slope by station.</summary>
        Friend ReadOnly CrossSlopes As New SortedList(Of Double, Double)

        Friend Sub New(name As String)
            MyBase.New(name)
            Entities = New AlignmentEntityCollection()
        End Sub

        Public ReadOnly Property Entities As AlignmentEntityCollection
        Public ReadOnly Property DesignSpeeds As New DesignSpeedCollection()
        Public ReadOnly Property CANTCurves As New CANTCurveCollection()

        ''' <summary>The critical stations of every cant curve, by station (the real API spells it so).</summary>
        Public ReadOnly Property CANTCriticalStaitons As CANTCriticalStationCollection
            Get
                Return New CANTCriticalStationCollection(
                    CANTCurves.SelectMany(Function(c) c.CANTCriticalStations).OrderBy(Function(s) s.Station))
            End Get
        End Property

        ''' <summary>Full path of the design criteria file, "" when the alignment has none.</summary>
        Public ReadOnly Property CriteriaFileName As String
            Get
                If String.IsNullOrEmpty(CriteriaPath) Then Return ""
                Return IO.Path.GetFullPath(IO.Path.Combine(IO.Path.GetDirectoryName(Db.FileName), CriteriaPath))
            End Get
        End Property

        Public ReadOnly Property StartingStation As Double
            Get
                Return If(Entities.Count = 0, 0, Entities.Items(0).StartStation)
            End Get
        End Property

        Public ReadOnly Property EndingStation As Double
            Get
                Return If(Entities.Count = 0, 0, Entities.Items.Last().EndStation)
            End Get
        End Property

        Public ReadOnly Property Length As Double
            Get
                Return EndingStation - StartingStation
            End Get
        End Property

        ''' <summary>Interpolated linearly between the drawing's cross slope stations; throws outside them.</summary>
        Public Function GetCrossSlopeAtStation(station As Double, crossSegmentType As Civil.SuperelevationCrossSegmentType,
                                               atOverlapStart As Boolean) As Double
            ' Both crossSegmentType and atOverlapStart are ignored, so every call reads
            ' CrossSlopes, the right inside lane slope, unlike Civil 3D, which returns the slope
            ' of the requested cross segment and picks the side of an overlap by atOverlapStart.
            Dim stations = CrossSlopes.Keys
            If stations.Count = 0 OrElse station < stations(0) - Tolerance OrElse station > stations.Last() + Tolerance Then
                Throw New InvalidOperationException("No superelevation data at station " & station & ".")
            End If
            Dim i = 0
            While i < stations.Count - 1 AndAlso station > stations(i + 1)
                i += 1
            End While
            If i = stations.Count - 1 Then Return CrossSlopes.Values(i)
            Dim t = Math.Max(0, (station - stations(i)) / (stations(i + 1) - stations(i)))
            Return CrossSlopes.Values(i) + t * (CrossSlopes.Values(i + 1) - CrossSlopes.Values(i))
        End Function

        ''' <summary>Moves every sub-entity starting at or after the station by delta (a length was changed).</summary>
        Friend Sub ShiftStations(fromStation As Double, delta As Double, except As AlignmentSubEntity)
            For Each s In Entities.Items.SelectMany(Function(e) e.SubEntities)
                If s IsNot except AndAlso s.StartStationValue >= fromStation - Tolerance Then
                    s.StartStationValue += delta
                    s.EndStationValue += delta
                End If
            Next
        End Sub
    End Class

    ''' <summary>The entities in path order: Item(i) and GetEntityByOrder(i) are the same entity.</summary>
    Public NotInheritable Class AlignmentEntityCollection
        Friend ReadOnly Items As New List(Of AlignmentCurve)

        Friend Sub New()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As AlignmentEntity
            Get
                Return Items(index)
            End Get
        End Property

        ''' <summary>Throws ArgumentException (HResult E_INVALIDARG, which the callers test) out of range.</summary>
        Public Function GetEntityByOrder(order As Integer) As AlignmentEntity
            If order < 0 OrElse order >= Items.Count Then Throw New ArgumentException("No entity at order " & order & ".", NameOf(order))
            Return Items(order)
        End Function

        ''' <summary>The first entity whose station range holds the station.</summary>
        Public Function EntityAtStation(station As Double) As AlignmentEntity
            Dim found = Items.Find(Function(e) station >= e.StartStation - Alignment.Tolerance AndAlso
                                               station <= e.EndStation + Alignment.Tolerance)
            If found Is Nothing Then Throw New ArgumentException("Station " & station & " is outside the alignment.", NameOf(station))
            Return found
        End Function
    End Class

    ''' <summary>An alignment entity: its values are those of its sub-entities (one for Line, Arc and Spiral).</summary>
    Public MustInherit Class AlignmentEntity
        Inherits AcRx.DisposableWrapper

        Friend Owner As Alignment
        Friend ReadOnly SubEntities As New List(Of AlignmentSubEntity)

        Friend Sub New(type As AlignmentEntityType)
            EntityType = type
        End Sub

        Public ReadOnly Property EntityType As AlignmentEntityType

        Public ReadOnly Property SubEntityCount As Integer
            Get
                Return SubEntities.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As AlignmentSubEntity
            Get
                Return SubEntities(index)
            End Get
        End Property

        ''' <summary>1 for the first entity along the path, then 2, 3, ...</summary>
        Public ReadOnly Property EntityId As Integer
            Get
                Return Owner.Entities.Items.IndexOf(DirectCast(Me, AlignmentCurve)) + 1
            End Get
        End Property

        ''' <summary>The sub-entity at a position (negative counts from the end); throws when it is not a T.</summary>
        Friend Function SubAt(Of T As AlignmentSubEntity)(position As Integer) As T
            Dim found = TryCast(SubEntities(If(position < 0, SubEntities.Count + position, position)), T)
            If found Is Nothing Then Throw New InvalidOperationException("This " & EntityType.ToString() & " has no such sub-entity.")
            Return found
        End Function

        ''' <summary>The n-th sub-entity of type T (0-based); throws when there are fewer.</summary>
        Friend Function Nth(Of T As AlignmentSubEntity)(n As Integer) As T
            Return SubEntities.OfType(Of T)().ElementAt(n)
        End Function
    End Class

    Public MustInherit Class AlignmentCurve
        Inherits AlignmentEntity

        Friend Sub New(type As AlignmentEntityType)
            MyBase.New(type)
        End Sub

        Public ReadOnly Property StartStation As Double
            Get
                Return SubEntities(0).StartStation
            End Get
        End Property

        Public ReadOnly Property EndStation As Double
            Get
                Return SubEntities.Last().EndStation
            End Get
        End Property

        Public ReadOnly Property StartPoint As Point2d
            Get
                Return SubEntities(0).StartPoint
            End Get
        End Property

        Public ReadOnly Property EndPoint As Point2d
            Get
                Return SubEntities.Last().EndPoint
            End Get
        End Property

        ''' <summary>The highest design speed in force along the entity.</summary>
        Public ReadOnly Property HighestDesignSpeed As Double
            Get
                Dim speeds = Owner.DesignSpeeds.Items
                Dim inForce = speeds.Where(Function(s) s.Station > StartStation + Alignment.Tolerance AndAlso s.Station < EndStation).ToList()
                Dim atStart = speeds.LastOrDefault(Function(s) s.Station <= StartStation + Alignment.Tolerance)
                If atStart IsNot Nothing Then inForce.Add(atStart)
                If inForce.Count = 0 Then Throw New InvalidOperationException("The design speed is not exist.")
                Return inForce.Max(Function(s) s.Value)
            End Get
        End Property
    End Class

    Public NotInheritable Class AlignmentLine
        Inherits AlignmentCurve

        Friend Sub New()
            MyBase.New(AlignmentEntityType.Line)
        End Sub
    End Class

    Public NotInheritable Class AlignmentArc
        Inherits AlignmentCurve

        Friend Sub New()
            MyBase.New(AlignmentEntityType.Arc)
        End Sub

        Public Property Radius As Double
            Get
                Return SubAt(Of AlignmentSubEntityArc)(0).Radius
            End Get
            Set(value As Double)
                ' Only the stored radius changes here; the arc's stations, length and points stay
                ' as they were, whereas Civil 3D solves the arc's geometry again for the new
                ' radius.
                SubAt(Of AlignmentSubEntityArc)(0).Radius = value
            End Set
        End Property
    End Class

    Public NotInheritable Class AlignmentSpiral
        Inherits AlignmentCurve

        Friend Sub New()
            MyBase.New(AlignmentEntityType.Spiral)
        End Sub

        Private ReadOnly Property Spiral As AlignmentSubEntitySpiral
            Get
                Return SubAt(Of AlignmentSubEntitySpiral)(0)
            End Get
        End Property

        Public Property A As Double
            Get
                Return Spiral.A
            End Get
            Set(value As Double)
                Spiral.A = value
            End Set
        End Property

        Public ReadOnly Property RadiusIn As Double
            Get
                Return Spiral.RadiusIn
            End Get
        End Property

        Public ReadOnly Property RadiusOut As Double
            Get
                Return Spiral.RadiusOut
            End Get
        End Property

        Public ReadOnly Property SpiralDefinition As Civil.SpiralType
            Get
                Return Spiral.SpiralDefinition
            End Get
        End Property

        Public ReadOnly Property Direction As SpiralDirectionType
            Get
                Return Spiral.Direction
            End Get
        End Property

        Public Property Length As Double
            Get
                Return Spiral.Length
            End Get
            Set(value As Double)
                Spiral.Length = value
            End Set
        End Property
    End Class

    ''' <summary>SpiralCurveSpiral, SpiralCurve or CurveSpiral: a missing spiral throws.</summary>
    Public NotInheritable Class AlignmentSCS
        Inherits AlignmentCurve

        Friend Sub New(type As AlignmentEntityType)
            MyBase.New(type)
        End Sub

        Public ReadOnly Property SpiralIn As AlignmentSubEntitySpiral
            Get
                Return SubAt(Of AlignmentSubEntitySpiral)(0)
            End Get
        End Property

        Public ReadOnly Property Arc As AlignmentSubEntityArc
            Get
                Return Nth(Of AlignmentSubEntityArc)(0)
            End Get
        End Property

        Public ReadOnly Property SpiralOut As AlignmentSubEntitySpiral
            Get
                Return SubAt(Of AlignmentSubEntitySpiral)(-1)
            End Get
        End Property
    End Class

    ''' <summary>SpiralLineSpiral, SpiralLine or LineSpiral: a missing spiral throws.</summary>
    Public NotInheritable Class AlignmentSTS
        Inherits AlignmentCurve

        Friend Sub New(type As AlignmentEntityType)
            MyBase.New(type)
        End Sub

        Public ReadOnly Property SpiralIn As AlignmentSubEntitySpiral
            Get
                Return SubAt(Of AlignmentSubEntitySpiral)(0)
            End Get
        End Property

        Public ReadOnly Property Tangent As AlignmentSubEntityLine
            Get
                Return Nth(Of AlignmentSubEntityLine)(0)
            End Get
        End Property

        Public ReadOnly Property SpiralOut As AlignmentSubEntitySpiral
            Get
                Return SubAt(Of AlignmentSubEntitySpiral)(-1)
            End Get
        End Property
    End Class

    ''' <summary>SpiralCurveSpiralCurveSpiral.</summary>
    Public NotInheritable Class AlignmentSCSCS
        Inherits AlignmentCurve

        Friend Sub New()
            MyBase.New(AlignmentEntityType.SpiralCurveSpiralCurveSpiral)
        End Sub

        Public ReadOnly Property Spiral1 As AlignmentSubEntitySpiral
            Get
                Return Nth(Of AlignmentSubEntitySpiral)(0)
            End Get
        End Property

        Public ReadOnly Property Arc1 As AlignmentSubEntityArc
            Get
                Return Nth(Of AlignmentSubEntityArc)(0)
            End Get
        End Property

        Public ReadOnly Property Spiral2 As AlignmentSubEntitySpiral
            Get
                Return Nth(Of AlignmentSubEntitySpiral)(1)
            End Get
        End Property

        Public ReadOnly Property Arc2 As AlignmentSubEntityArc
            Get
                Return Nth(Of AlignmentSubEntityArc)(1)
            End Get
        End Property

        Public ReadOnly Property Spiral3 As AlignmentSubEntitySpiral
            Get
                Return Nth(Of AlignmentSubEntitySpiral)(2)
            End Get
        End Property
    End Class

    ''' <summary>SpiralCurveSpiralSpiralCurveSpiral.</summary>
    Public NotInheritable Class AlignmentSCSSCS
        Inherits AlignmentCurve

        Friend Sub New()
            MyBase.New(AlignmentEntityType.SpiralCurveSpiralSpiralCurveSpiral)
        End Sub

        Public ReadOnly Property Spiral1 As AlignmentSubEntitySpiral
            Get
                Return Nth(Of AlignmentSubEntitySpiral)(0)
            End Get
        End Property

        Public ReadOnly Property Arc1 As AlignmentSubEntityArc
            Get
                Return Nth(Of AlignmentSubEntityArc)(0)
            End Get
        End Property

        Public ReadOnly Property Spiral2 As AlignmentSubEntitySpiral
            Get
                Return Nth(Of AlignmentSubEntitySpiral)(1)
            End Get
        End Property

        Public ReadOnly Property Spiral3 As AlignmentSubEntitySpiral
            Get
                Return Nth(Of AlignmentSubEntitySpiral)(2)
            End Get
        End Property

        Public ReadOnly Property Arc2 As AlignmentSubEntityArc
            Get
                Return Nth(Of AlignmentSubEntityArc)(1)
            End Get
        End Property

        Public ReadOnly Property Spiral4 As AlignmentSubEntitySpiral
            Get
                Return Nth(Of AlignmentSubEntitySpiral)(3)
            End Get
        End Property
    End Class

    ''' <summary>CurveLineCurve, a type the plug-ins do not check.</summary>
    Public NotInheritable Class AlignmentCLC
        Inherits AlignmentCurve

        Friend Sub New()
            MyBase.New(AlignmentEntityType.CurveLineCurve)
        End Sub
    End Class

    Public MustInherit Class AlignmentSubEntity
        Inherits AcRx.DisposableWrapper

        Friend Parent As AlignmentEntity
        Friend StartStationValue As Double
        Friend EndStationValue As Double

        Friend Sub New(type As AlignmentSubEntityType, startStation As Double, endStation As Double, startPoint As Point2d, endPoint As Point2d)
            SubEntityType = type
            StartStationValue = startStation
            EndStationValue = endStation
            Me.StartPoint = startPoint
            Me.EndPoint = endPoint
        End Sub

        Public ReadOnly Property SubEntityType As AlignmentSubEntityType
        Public ReadOnly Property StartPoint As Point2d
        Public ReadOnly Property EndPoint As Point2d

        Public ReadOnly Property StartStation As Double
            Get
                Return StartStationValue
            End Get
        End Property

        Public ReadOnly Property EndStation As Double
            Get
                Return EndStationValue
            End Get
        End Property

        ''' <summary>
        ''' Setting it moves the end station, and the stations of everything after it along the alignment,
        ''' by the change; the points are not re-solved.
        ''' </summary>
        Public Property Length As Double
            Get
                Return EndStationValue - StartStationValue
            End Get
            Set(value As Double)
                ' In Civil 3D a length change re-solves the alignment's geometry; this stub only
                ' moves the stations.
                Dim delta = value - Length
                Parent.Owner.ShiftStations(EndStationValue, delta, Me)
                EndStationValue += delta
                LengthChanged()
            End Set
        End Property

        Friend Overridable Sub LengthChanged()
        End Sub
    End Class

    Public NotInheritable Class AlignmentSubEntityLine
        Inherits AlignmentSubEntity

        Friend Sub New(startStation As Double, endStation As Double, startPoint As Point2d, endPoint As Point2d)
            MyBase.New(AlignmentSubEntityType.Line, startStation, endStation, startPoint, endPoint)
        End Sub
    End Class

    Public NotInheritable Class AlignmentSubEntityArc
        Inherits AlignmentSubEntity

        Friend Sub New(startStation As Double, endStation As Double, startPoint As Point2d, endPoint As Point2d, radius As Double)
            MyBase.New(AlignmentSubEntityType.Arc, startStation, endStation, startPoint, endPoint)
            Me.Radius = radius
        End Sub

        Public Property Radius As Double
    End Class

    Public NotInheritable Class AlignmentSubEntitySpiral
        Inherits AlignmentSubEntity

        Friend AValue As Double

        Friend Sub New(startStation As Double, endStation As Double, startPoint As Point2d, endPoint As Point2d, a As Double,
                       radiusIn As Double, radiusOut As Double, definition As Civil.SpiralType, direction As SpiralDirectionType)
            MyBase.New(AlignmentSubEntityType.Spiral, startStation, endStation, startPoint, endPoint)
            AValue = a
            Me.RadiusIn = radiusIn
            Me.RadiusOut = radiusOut
            SpiralDefinition = definition
            Me.Direction = direction
        End Sub

        ''' <summary>Setting it on a clothoid keeps the end radii, so the length becomes A² · |1/Rin - 1/Rout|.</summary>
        Public Property A As Double
            Get
                Return AValue
            End Get
            Set(value As Double)
                If SpiralDefinition = Civil.SpiralType.Clothoid Then Length = value * value * Math.Abs(1 / RadiusIn - 1 / RadiusOut)
                AValue = value
            End Set
        End Property

        ''' <summary>Radius at the start, +infinity at a straight end.</summary>
        Public ReadOnly Property RadiusIn As Double
        Public ReadOnly Property RadiusOut As Double
        Public ReadOnly Property SpiralDefinition As Civil.SpiralType
        Public ReadOnly Property Direction As SpiralDirectionType

        ''' <summary>A clothoid keeps its end radii: A² = L / |1/Rin - 1/Rout|.</summary>
        Friend Overrides Sub LengthChanged()
            If SpiralDefinition = Civil.SpiralType.Clothoid Then AValue = Math.Sqrt(Length / Math.Abs(1 / RadiusIn - 1 / RadiusOut))
        End Sub
    End Class

    ''' <summary>The design speeds by station; a speed holds from its station to the next one.</summary>
    Public NotInheritable Class DesignSpeedCollection
        Implements IEnumerable(Of DesignSpeed)

        Friend ReadOnly Items As New List(Of DesignSpeed)

        Friend Sub New()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As DesignSpeed
            Get
                Return Items(index)
            End Get
        End Property

        ''' <summary>The speed in force at the station; throws before the first one.</summary>
        Public Function GetDesignSpeed(station As Double) As DesignSpeed
            Dim found = Items.LastOrDefault(Function(s) s.Station <= station + Alignment.Tolerance)
            If found Is Nothing Then Throw New InvalidOperationException("The design speed is not exist.")
            Return found
        End Function

        ''' <summary>Adds the speed in station order; the speed numbers after it move up by one.</summary>
        Public Function Add(station As Double, value As Double) As DesignSpeed
            Dim speed As New DesignSpeed(Me, station, value)
            Dim index = Items.FindIndex(Function(s) s.Station > station)
            Items.Insert(If(index < 0, Items.Count, index), speed)
            Return speed
        End Function

        Public Sub Remove(index As Integer)
            Items.RemoveAt(index)
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of DesignSpeed) Implements IEnumerable(Of DesignSpeed).GetEnumerator
            Return Items.GetEnumerator()
        End Function

        Private Function GetEnumeratorUntyped() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    Public NotInheritable Class DesignSpeed
        Private ReadOnly owner As DesignSpeedCollection

        Friend Sub New(owner As DesignSpeedCollection, station As Double, value As Double)
            Me.owner = owner
            Me.Station = station
            Me.Value = value
        End Sub

        ''' <summary>1-based position in the collection, 0 once removed.</summary>
        Public ReadOnly Property SpeedNumber As Integer
            Get
                Return owner.Items.IndexOf(Me) + 1
            End Get
        End Property

        Public ReadOnly Property Station As Double
        Public ReadOnly Property Value As Double
    End Class

    Public NotInheritable Class CANTCurveCollection
        Implements IEnumerable(Of CANTCurve)

        Friend ReadOnly Items As New List(Of CANTCurve)

        Friend Sub New()
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of CANTCurve) Implements IEnumerable(Of CANTCurve).GetEnumerator
            Return Items.GetEnumerator()
        End Function

        Private Function GetEnumeratorUntyped() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    ''' <summary>A cant (rail superelevation) curve: it runs along the circular arc; its critical stations also cover the transitions.</summary>
    Public NotInheritable Class CANTCurve
        Friend Sub New(startStation As Double, endStation As Double)
            Me.StartStation = startStation
            Me.EndStation = endStation
        End Sub

        Public ReadOnly Property StartStation As Double
        Public ReadOnly Property EndStation As Double
        Public ReadOnly Property CANTCriticalStations As New CANTCriticalStationCollection(Enumerable.Empty(Of CANTCriticalStation)())
    End Class

    Public NotInheritable Class CANTCriticalStationCollection
        Implements IEnumerable(Of CANTCriticalStation)

        Friend ReadOnly Items As List(Of CANTCriticalStation)

        Friend Sub New(items As IEnumerable(Of CANTCriticalStation))
            Me.Items = items.ToList()
        End Sub

        ''' <summary>The critical station nearest to the station within the tolerance, Nothing when there is none.</summary>
        Public Function GetCriticalStationAt(station As Double, tolerance As Double) As CANTCriticalStation
            Return Items.Where(Function(s) Math.Abs(s.Station - station) <= tolerance).
                OrderBy(Function(s) Math.Abs(s.Station - station)).FirstOrDefault()
        End Function

        Public Function GetEnumerator() As IEnumerator(Of CANTCriticalStation) Implements IEnumerable(Of CANTCriticalStation).GetEnumerator
            Return Items.GetEnumerator()
        End Function

        Private Function GetEnumeratorUntyped() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    Public NotInheritable Class CANTCriticalStation
        Friend ReadOnly Station As Double

        Friend Sub New(station As Double, type As Civil.SuperelevationCriticalStationType, appliedCant As Double)
            Me.Station = station
            StationType = type
            Me.AppliedCANT = appliedCant
        End Sub

        Public ReadOnly Property StationType As Civil.SuperelevationCriticalStationType
        ''' <summary>Applied cant in metres.</summary>
        Public Property AppliedCANT As Double
    End Class

    ''' <summary>A profile (vertical alignment) along an alignment.</summary>
    Public NotInheritable Class Profile
        Inherits Entity

        ''' <summary>The alignment the profile runs along.</summary>
        Friend ReadOnly Owner As Alignment

        Friend Sub New(name As String, owner As Alignment)
            MyBase.New(name)
            Me.Owner = owner
        End Sub

        Public ReadOnly Property Entities As New ProfileEntityCollection()

        ''' <summary>Elevation along the tangents and vertical curves; throws outside the profile.</summary>
        Public Function ElevationAt(station As Double) As Double
            Dim found = Entities.Items.Find(Function(e) station >= e.StartStation - Alignment.Tolerance AndAlso
                                                        station <= e.EndStation + Alignment.Tolerance)
            If found Is Nothing Then Throw New ArgumentException("Station " & station & " is outside the profile.", NameOf(station))
            Return found.ElevationAt(station)
        End Function
    End Class

    ''' <summary>The entities in order; their ids are 1, 2, ... in that order.</summary>
    Public NotInheritable Class ProfileEntityCollection
        Friend ReadOnly Items As New List(Of ProfileEntity)

        Friend Sub New()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Public ReadOnly Property FirstEntity As UInteger
            Get
                Return If(Items.Count = 0, 0UI, 1UI)
            End Get
        End Property

        Public ReadOnly Property LastEntity As UInteger
            Get
                Return CUInt(Items.Count)
            End Get
        End Property

        Public Function EntityAtId(entityId As UInteger) As ProfileEntity
            If entityId < 1 OrElse entityId > Items.Count Then Throw New ArgumentException("No profile entity " & entityId & ".", NameOf(entityId))
            Return Items(CInt(entityId) - 1)
        End Function

        Default Public ReadOnly Property Item(index As Integer) As ProfileEntity
            Get
                Return Items(index)
            End Get
        End Property
    End Class

    ''' <summary>A profile entity between two stations and the elevations there.</summary>
    Public MustInherit Class ProfileEntity
        Friend Owner As ProfileEntityCollection
        Friend ReadOnly StartElevation As Double
        Friend ReadOnly EndElevation As Double

        Friend Sub New(type As ProfileEntityType, startStation As Double, endStation As Double, startElevation As Double, endElevation As Double)
            EntityType = type
            Me.StartStation = startStation
            Me.EndStation = endStation
            Me.StartElevation = startElevation
            Me.EndElevation = endElevation
        End Sub

        Public ReadOnly Property EntityType As ProfileEntityType
        Public ReadOnly Property StartStation As Double
        Public ReadOnly Property EndStation As Double

        Public ReadOnly Property EntityId As UInteger
            Get
                Return CUInt(Owner.Items.IndexOf(Me) + 1)
            End Get
        End Property

        ''' <summary>The id of the next entity, 0 after the last one.</summary>
        Public ReadOnly Property EntityAfter As UInteger
            Get
                Return If(EntityId < Owner.Items.Count, EntityId + 1UI, 0UI)
            End Get
        End Property

        Friend MustOverride Function ElevationAt(station As Double) As Double

        ''' <summary>+1 for a sag, -1 for a crest.</summary>
        Private Shared Function Bend(type As VerticalCurveType) As Integer
            Return If(type = VerticalCurveType.Sag, 1, -1)
        End Function

        ''' <summary>Parabola of radius R through the end points: z = z0 + g1·x + s·x²/(2R).</summary>
        Friend Function ParabolaAt(station As Double, radius As Double, type As VerticalCurveType) As Double
            Dim length = EndStation - StartStation
            Dim g1 = (EndElevation - StartElevation) / length - Bend(type) * length / (2 * radius)
            Dim x = station - StartStation
            Return StartElevation + g1 * x + Bend(type) * x * x / (2 * radius)
        End Function

        ''' <summary>Circular arc of radius R through the end points, bending up (sag) or down (crest).</summary>
        Friend Function CircleAt(station As Double, radius As Double, type As VerticalCurveType) As Double
            Dim length = EndStation - StartStation
            Dim rise = EndElevation - StartElevation
            Dim s = Bend(type)
            Dim startAngle = Math.Atan2(rise, length) - s * Math.Asin(Math.Sqrt(length * length + rise * rise) / (2 * radius))
            Dim centreX = StartStation - s * radius * Math.Sin(startAngle)
            Dim centreZ = StartElevation + s * radius * Math.Cos(startAngle)
            Return centreZ - s * Math.Sqrt(radius * radius - (station - centreX) ^ 2)
        End Function
    End Class

    Public NotInheritable Class ProfileTangent
        Inherits ProfileEntity

        Friend Sub New(startStation As Double, endStation As Double, startElevation As Double, endElevation As Double)
            MyBase.New(ProfileEntityType.Tangent, startStation, endStation, startElevation, endElevation)
        End Sub

        ''' <summary>Rise over run (0.005 = 5 per mille).</summary>
        Public ReadOnly Property Grade As Double
            Get
                Return (EndElevation - StartElevation) / (EndStation - StartStation)
            End Get
        End Property

        Friend Overrides Function ElevationAt(station As Double) As Double
            Return StartElevation + Grade * (station - StartStation)
        End Function
    End Class

    Public NotInheritable Class ProfileCircular
        Inherits ProfileEntity

        Friend Sub New(startStation As Double, endStation As Double, startElevation As Double, endElevation As Double,
                       radius As Double, curveType As VerticalCurveType)
            MyBase.New(ProfileEntityType.Circular, startStation, endStation, startElevation, endElevation)
            Me.Radius = radius
            Me.CurveType = curveType
        End Sub

        Public Property Radius As Double
        Public ReadOnly Property CurveType As VerticalCurveType

        Friend Overrides Function ElevationAt(station As Double) As Double
            Return CircleAt(station, Radius, CurveType)
        End Function
    End Class

    Public NotInheritable Class ProfileParabolaSymmetric
        Inherits ProfileEntity

        Friend Sub New(startStation As Double, endStation As Double, startElevation As Double, endElevation As Double,
                       radius As Double, curveType As VerticalCurveType)
            MyBase.New(ProfileEntityType.ParabolaSymmetric, startStation, endStation, startElevation, endElevation)
            Me.Radius = radius
            Me.CurveType = curveType
        End Sub

        Public Property Radius As Double
        Public ReadOnly Property CurveType As VerticalCurveType

        Friend Overrides Function ElevationAt(station As Double) As Double
            Return ParabolaAt(station, Radius, CurveType)
        End Function
    End Class

    ''' <summary>K is the length per percent of grade change (radius = 100·K); elevations follow one parabola.</summary>
    Public NotInheritable Class ProfileParabolaAsymmetric
        Inherits ProfileEntity

        Friend Sub New(startStation As Double, endStation As Double, startElevation As Double, endElevation As Double,
                       k As Double, curveType As VerticalCurveType)
            MyBase.New(ProfileEntityType.ParabolaAsymmetric, startStation, endStation, startElevation, endElevation)
            Me.K = k
            Me.CurveType = curveType
        End Sub

        Public Property K As Double
        Public ReadOnly Property CurveType As VerticalCurveType

        Friend Overrides Function ElevationAt(station As Double) As Double
            Return ParabolaAt(station, 100 * K, CurveType)
        End Function
    End Class

End Namespace
