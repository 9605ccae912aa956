' Stand-in for AutoCAD Civil 3D (AutoCAD part, Autodesk.AutoCAD.*): not the real product.
' Only the types and members the plug-ins call, written from the callers.
Imports System.Globalization

Namespace Autodesk.AutoCAD.Runtime

    ''' <summary>Base of the host's objects. = and &lt;&gt; compare identity, Nothing included.</summary>
    Public Class DisposableWrapper
        Implements IDisposable

        ''' <summary>
        ''' Empty body, so disposing releases nothing here. In AutoCAD, disposing a wrapper releases
        ''' the native object it wraps when the wrapper owns it.
        ''' </summary>
        Public Overridable Sub Dispose() Implements IDisposable.Dispose
        End Sub

        Public Shared Operator =(a As DisposableWrapper, b As DisposableWrapper) As Boolean
            Return Object.ReferenceEquals(a, b)
        End Operator

        Public Shared Operator <>(a As DisposableWrapper, b As DisposableWrapper) As Boolean
            Return Not Object.ReferenceEquals(a, b)
        End Operator
    End Class

    Public Interface IExtensionApplication
        Sub Initialize()
        Sub Terminate()
    End Interface

    <AttributeUsage(AttributeTargets.Method, AllowMultiple:=True)>
    Public NotInheritable Class CommandMethodAttribute
        Inherits Attribute

        Public Sub New(globalName As String)
            Me.GlobalName = globalName
        End Sub

        Public ReadOnly Property GlobalName As String
    End Class

    ''' <summary>Errors the host reports with an AutoCAD status name, e.g. "eNullObjectId".</summary>
    Public Class Exception
        Inherits System.Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

End Namespace

Namespace Autodesk.AutoCAD.Geometry

    Public Structure Point2d
        Public Sub New(x As Double, y As Double)
            Me.X = x
            Me.Y = y
        End Sub

        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
    End Structure

    Public Structure Point3d
        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double
    End Structure

End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices

    Public NotInheritable Class Application
        Private Sub New()
        End Sub

        Public Shared ReadOnly Property DocumentManager As DocumentCollection
            Get
                Return Core.Application.DocumentManager
            End Get
        End Property

        Public Shared Function GetSystemVariable(name As String) As Object
            Return Core.Application.GetSystemVariable(name)
        End Function

        ''' <summary>Shows the form modally, as AutoCAD does over its main window.</summary>
        Public Shared Function ShowModalDialog(formToShow As System.Windows.Forms.Form) As System.Windows.Forms.DialogResult
            Return formToShow.ShowDialog()
        End Function

        ''' <summary>The COM application object; only LocaleId is read (late bound).</summary>
        Public Shared ReadOnly Property AcadApplication As Object
            Get
                Return New Global.Civil3D.AcadApplication()
            End Get
        End Property
    End Class

    Public Class Document
        Friend Sub New(database As DatabaseServices.Database)
            Me.Database = database
            Editor = New EditorInput.Editor(database)
        End Sub

        Public ReadOnly Property Database As DatabaseServices.Database
        Public ReadOnly Property Editor As EditorInput.Editor

        Public Function LockDocument() As DocumentLock
            Return New DocumentLock()
        End Function
    End Class

    Public Class DocumentCollection
        Private active As Document

        Public Property MdiActiveDocument As Document
            Get
                Return active
            End Get
            Friend Set(value As Document)
                active = value
            End Set
        End Property
    End Class

    ''' <summary>Nothing to lock: commands run one at a time on the UI thread.</summary>
    Public Class DocumentLock
        Inherits Runtime.DisposableWrapper
    End Class

End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices.Core

    Public NotInheritable Class Application
        Private Sub New()
        End Sub

        Public Shared ReadOnly Property DocumentManager As New DocumentCollection()

        ''' <summary>COLORTHEME (0 dark, 1 light) comes from the drawing; SCREENSIZE is the primary screen in pixels.</summary>
        Public Shared Function GetSystemVariable(name As String) As Object
            Select Case name.ToUpperInvariant()
                Case "COLORTHEME"
                    Return DocumentManager.MdiActiveDocument.Database.ColorTheme
                Case "SCREENSIZE"
                    Dim bounds = System.Windows.Forms.Screen.PrimaryScreen.Bounds
                    Return New Geometry.Point2d(bounds.Width, bounds.Height)
            End Select
            ' Only COLORTHEME and SCREENSIZE are answered here, and every other name throws.
            ' AutoCAD returns the value of each system variable it defines.
            Throw New Runtime.Exception("eInvalidInput")
        End Function
    End Class

End Namespace

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Enum OpenMode
        ForRead = 0
        ForWrite = 1
    End Enum

    Public Enum DxfCode
        ExtendedDataAsciiString = 1000
        ExtendedDataRegAppName = 1001
    End Enum

    ''' <summary>Refers to a database-resident object; the default value is the null id.</summary>
    Public Structure ObjectId
        Friend ReadOnly Target As DBObject

        Friend Sub New(target As DBObject)
            Me.Target = target
        End Sub

        Public ReadOnly Property IsNull As Boolean
            Get
                Return Target Is Nothing
            End Get
        End Property
    End Structure

    Public Class ObjectIdCollection
        Implements IEnumerable(Of ObjectId)

        Private ReadOnly ids As List(Of ObjectId)

        Friend Sub New(ids As IEnumerable(Of ObjectId))
            Me.ids = ids.ToList()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return ids.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As ObjectId
            Get
                Return ids(index)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of ObjectId) Implements IEnumerable(Of ObjectId).GetEnumerator
            Return ids.GetEnumerator()
        End Function

        Private Function GetEnumeratorUntyped() As IEnumerator Implements IEnumerable.GetEnumerator
            Return ids.GetEnumerator()
        End Function
    End Class

    Public Structure TypedValue
        Public Sub New(typeCode As Integer, value As Object)
            Me.TypeCode = CShort(typeCode)
            Me.Value = value
        End Sub

        Public ReadOnly Property TypeCode As Short
        Public ReadOnly Property Value As Object
    End Structure

    Public Class ResultBuffer
        Inherits Runtime.DisposableWrapper

        Private ReadOnly values As TypedValue()

        Public Sub New(ParamArray values As TypedValue())
            Me.values = CType(values.Clone(), TypedValue())
        End Sub

        Public Function AsArray() As TypedValue()
            Return CType(values.Clone(), TypedValue())
        End Function

        Public Function GetEnumerator() As ResultBufferEnumerator
            Return New ResultBufferEnumerator(values)
        End Function
    End Class

    Public Class ResultBufferEnumerator
        Private ReadOnly values As TypedValue()
        Private index As Integer = -1

        Friend Sub New(values As TypedValue())
            Me.values = values
        End Sub

        Public Function MoveNext() As Boolean
            index += 1
            Return index < values.Length
        End Function

        Public ReadOnly Property Current As TypedValue
            Get
                Return values(index)
            End Get
        End Property
    End Class

    Public MustInherit Class DBObject
        Inherits Runtime.DisposableWrapper

        ''' <summary>The database holding the object, Nothing until it is added to one.</summary>
        Friend Db As Database
        ''' <summary>Extended data, one group per application, each starting with its (1001, name) item.</summary>
        Private ReadOnly xdataGroups As New List(Of TypedValue())

        Public ReadOnly Property ObjectId As ObjectId
            Get
                Return If(Db Is Nothing, New ObjectId(), New ObjectId(Me))
            End Get
        End Property

        Public ReadOnly Property Id As ObjectId
            Get
                Return ObjectId
            End Get
        End Property

        ''' <summary>
        ''' Get: every application's group, Nothing when there is none. Set: each (1001, name) group given
        ''' replaces that application's group; a group holding only its name removes the application's data.
        ''' </summary>
        Public Property XData As ResultBuffer
            Get
                If xdataGroups.Count = 0 Then Return Nothing
                Return New ResultBuffer(xdataGroups.SelectMany(Function(g) g).ToArray())
            End Get
            Set(value As ResultBuffer)
                Dim groups As New List(Of List(Of TypedValue))
                For Each item In value.AsArray()
                    If item.TypeCode = DxfCode.ExtendedDataRegAppName Then
                        groups.Add(New List(Of TypedValue) From {item})
                    ElseIf groups.Count > 0 Then
                        groups.Last().Add(item)
                    End If
                Next
                ' Any application name is taken here, whether or not it was added to the
                ' RegAppTable. AutoCAD throws eRegappIdNotFound when the name is not registered.
                For Each group In groups
                    Dim app = CStr(group(0).Value)
                    xdataGroups.RemoveAll(Function(g) String.Equals(CStr(g(0).Value), app, StringComparison.OrdinalIgnoreCase))
                    If group.Count > 1 Then xdataGroups.Add(group.ToArray())
                Next
            End Set
        End Property

        Public Function GetXDataForApplication(applicationName As String) As ResultBuffer
            Dim group = xdataGroups.Find(Function(g) String.Equals(CStr(g(0).Value), applicationName, StringComparison.OrdinalIgnoreCase))
            Return If(group Is Nothing, Nothing, New ResultBuffer(group))
        End Function
    End Class

    Public MustInherit Class Entity
        Inherits DBObject
    End Class

    Public Class Database
        Friend ReadOnly RegApps As New RegAppTable()
        Friend ReadOnly Blocks As New BlockTable()
        Friend ReadOnly ModelSpace As New BlockTableRecord(BlockTableRecord.ModelSpace)
        ''' <summary>Full path of the drawing file.</summary>
        Friend FileName As String
        ''' <summary>COLORTHEME system variable: 0 dark, 1 light.</summary>
        Friend ColorTheme As Integer = 1

        Friend Sub New()
            RegApps.Db = Me
            Blocks.Db = Me
            ModelSpace.Db = Me
            Blocks.Records.Add(ModelSpace)
        End Sub

        Public ReadOnly Property TransactionManager As New TransactionManager()

        Public ReadOnly Property RegAppTableId As ObjectId
            Get
                Return RegApps.ObjectId
            End Get
        End Property

        Public ReadOnly Property BlockTableId As ObjectId
            Get
                Return Blocks.ObjectId
            End Get
        End Property

        ''' <summary>Takes back an object added in a transaction that was then aborted.</summary>
        Friend Sub Discard(obj As DBObject)
            If TypeOf obj Is RegAppTableRecord Then RegApps.Records.Remove(DirectCast(obj, RegAppTableRecord))
            If TypeOf obj Is Entity Then ModelSpace.Entities.Remove(DirectCast(obj, Entity))
            obj.Db = Nothing
        End Sub
    End Class

    ''' <summary>
    ''' Keeps the stack of open transactions. Objects are live: a change made through a setter holds at once,
    ''' with or without a transaction, and objects stay usable after their transaction has ended.
    ''' </summary>
    Public Class TransactionManager
        Friend ReadOnly Open As New List(Of Transaction)

        Public Function StartTransaction() As Transaction
            Dim tr As New Transaction(Me)
            Open.Add(tr)
            Return tr
        End Function

        ''' <summary>The innermost open transaction, Nothing when none is open.</summary>
        Public ReadOnly Property TopTransaction As Transaction
            Get
                Return If(Open.Count = 0, Nothing, Open(Open.Count - 1))
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Ending (Commit, Abort, Dispose) an ended transaction does nothing. Abort, and Dispose without Commit,
    ''' take back the objects added through AddNewlyCreatedDBObject; other changes are not rolled back.
    ''' </summary>
    Public Class Transaction
        Inherits Runtime.DisposableWrapper

        Private ReadOnly manager As TransactionManager
        Private ReadOnly created As New List(Of DBObject)

        Friend Sub New(manager As TransactionManager)
            Me.manager = manager
        End Sub

        ''' <summary>
        ''' The mode is ignored, so every object handed back can be changed. In AutoCAD, changing an
        ''' object opened ForRead throws eNotOpenForWrite unless it is first upgraded to write.
        ''' </summary>
        Public Function GetObject(id As ObjectId, mode As OpenMode) As DBObject
            If id.IsNull Then Throw New Runtime.Exception("eNullObjectId")
            Return id.Target
        End Function

        Public Sub AddNewlyCreatedDBObject(obj As DBObject, add As Boolean)
            If add Then created.Add(obj)
        End Sub

        Public Sub Commit()
            If manager.Open.Remove(Me) Then created.Clear()
        End Sub

        ''' <summary>
        ''' Only objects added through AddNewlyCreatedDBObject are taken back here. AutoCAD's Abort
        ''' undoes every change made to the objects opened in that transaction.
        ''' </summary>
        Public Sub Abort()
            If Not manager.Open.Remove(Me) Then Return
            For Each obj In created
                If obj.Db IsNot Nothing Then obj.Db.Discard(obj)
            Next
            created.Clear()
        End Sub

        Public Overrides Sub Dispose()
            Abort()
        End Sub
    End Class

    Public NotInheritable Class HostApplicationServices
        Private Sub New()
        End Sub

        Public Shared ReadOnly Property WorkingDatabase As Database
            Get
                Return ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database
            End Get
        End Property
    End Class

    Public Class RegAppTable
        Inherits DBObject

        Friend ReadOnly Records As New List(Of RegAppTableRecord)

        Public Function Has(name As String) As Boolean
            Return Records.Exists(Function(r) String.Equals(r.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>
        ''' No check is made here on a name already in the table or on the table's open mode.
        ''' AutoCAD throws when the record name is a duplicate or the table is not open for write.
        ''' </summary>
        Public Function Add(record As RegAppTableRecord) As ObjectId
            record.Db = Db
            Records.Add(record)
            Return record.ObjectId
        End Function
    End Class

    Public Class RegAppTableRecord
        Inherits DBObject

        Public Property Name As String
    End Class

    Public Class ViewTableRecord
        Inherits DBObject

        Public Property Target As Geometry.Point3d
        Public Property CenterPoint As Geometry.Point2d
        Public Property Width As Double
        Public Property Height As Double
    End Class

    Public Class BlockTable
        Inherits DBObject

        Friend ReadOnly Records As New List(Of BlockTableRecord)

        Default Public ReadOnly Property Item(name As String) As ObjectId
            Get
                Dim record = Records.Find(Function(r) String.Equals(r.Name, name, StringComparison.OrdinalIgnoreCase))
                If record Is Nothing Then Throw New Runtime.Exception("eKeyNotFound")
                Return record.ObjectId
            End Get
        End Property
    End Class

    Public Class BlockTableRecord
        Inherits DBObject

        Public Shared ReadOnly ModelSpace As String = "*Model_Space"

        Friend ReadOnly Name As String
        ''' <summary>The entities in drawing order.</summary>
        Friend ReadOnly Entities As New List(Of Entity)

        Friend Sub New(name As String)
            Me.Name = name
        End Sub

        Public Function AppendEntity(entity As Entity) As ObjectId
            entity.Db = Db
            Entities.Add(entity)
            Return entity.ObjectId
        End Function
    End Class

    Public Class Table
        Inherits Entity

        ''' <summary>Cell texts by row and column.</summary>
        Friend Texts As String(,) = New String(0, 0) {}

        Public Property Position As Geometry.Point3d

        ''' <summary>Resizes the grid, keeping the texts of the cells that remain.</summary>
        Public Sub SetSize(rows As Integer, columns As Integer)
            Dim resized(rows - 1, columns - 1) As String
            For r = 0 To Math.Min(rows, Texts.GetLength(0)) - 1
                For c = 0 To Math.Min(columns, Texts.GetLength(1)) - 1
                    resized(r, c) = Texts(r, c)
                Next
            Next
            Texts = resized
        End Sub

        Public ReadOnly Property Cells(row As Integer, column As Integer) As Cell
            Get
                Return New Cell(Me, row, column)
            End Get
        End Property
    End Class

    Public Class Cell
        Private ReadOnly owner As Table
        Private ReadOnly row As Integer
        Private ReadOnly column As Integer

        Friend Sub New(owner As Table, row As Integer, column As Integer)
            Me.owner = owner
            Me.row = row
            Me.column = column
        End Sub

        Public Property TextString As String
            Get
                Return If(owner.Texts(row, column), "")
            End Get
            Set(value As String)
                owner.Texts(row, column) = value
            End Set
        End Property
    End Class

End Namespace

Namespace Autodesk.AutoCAD.EditorInput

    Public Enum PromptStatus
        Cancel = -5002
        OK = 5100
    End Enum

    ''' <summary>The command line: messages go to standard output, answers come from the host's typed lines.</summary>
    Public Class Editor
        Private ReadOnly database As DatabaseServices.Database
        ''' <summary>The current view, set by the host when the drawing is opened.</summary>
        Friend View As New DatabaseServices.ViewTableRecord()

        Friend Sub New(database As DatabaseServices.Database)
            Me.database = database
        End Sub

        Public Sub WriteMessage(message As String)
            Console.Out.Write(message)
            Console.Out.Flush()
        End Sub

        Public Function GetCurrentView() As DatabaseServices.ViewTableRecord
            Return New DatabaseServices.ViewTableRecord() With {
                .Target = View.Target, .CenterPoint = View.CenterPoint, .Width = View.Width, .Height = View.Height}
        End Function

        Public Sub SetCurrentView(value As DatabaseServices.ViewTableRecord)
            View = New DatabaseServices.ViewTableRecord() With {
                .Target = value.Target, .CenterPoint = value.CenterPoint, .Width = value.Width, .Height = value.Height}
            Dim f = Function(d As Double) d.ToString("0.###", CultureInfo.InvariantCulture)
            WriteMessage(String.Format("Vista: centro {0},{1}  larghezza {2}  altezza {3}{4}",
                                       f(View.CenterPoint.X), f(View.CenterPoint.Y), f(View.Width), f(View.Height), vbLf))
        End Sub

        ''' <summary>
        ''' Empty body, so nothing is redrawn here. AutoCAD regenerates the drawing display.
        ''' </summary>
        Public Sub Regen()
        End Sub

        ''' <summary>Answered with the name of an alignment or profile; an empty answer cancels.</summary>
        Public Function GetEntity(options As PromptEntityOptions) As PromptEntityResult
            Dim answer = Global.Civil3D.Host.Prompt(options.Message)
            If answer Is Nothing Then Return New PromptEntityResult(Nothing)
            Dim picked = database.ModelSpace.Entities.OfType(Of Global.Autodesk.Civil.DatabaseServices.Entity)().
                FirstOrDefault(Function(e) String.Equals(e.Name, answer, StringComparison.OrdinalIgnoreCase))
            If picked Is Nothing Then
                WriteMessage("Nessun oggetto di nome """ & answer & """." & vbLf)
                Return New PromptEntityResult(Nothing)
            End If
            If Not options.Allows(picked) Then
                WriteMessage(options.RejectMessage)
                Return New PromptEntityResult(Nothing)
            End If
            Return New PromptEntityResult(picked)
        End Function

        ''' <summary>Answered with "x,y" or "x,y,z" (invariant culture); an empty or unreadable answer cancels.</summary>
        Public Function GetPoint(options As PromptPointOptions) As PromptPointResult
            Dim answer = Global.Civil3D.Host.Prompt(options.Message)
            If answer Is Nothing Then Return New PromptPointResult(PromptStatus.Cancel, New Geometry.Point3d())
            Dim parts = answer.Split(","c)
            Dim values(2) As Double
            If parts.Length < 2 OrElse parts.Length > 3 OrElse Not Enumerable.Range(0, parts.Length).All(
                Function(i) Double.TryParse(parts(i).Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, values(i))) Then
                WriteMessage("Punto non valido." & vbLf)
                Return New PromptPointResult(PromptStatus.Cancel, New Geometry.Point3d())
            End If
            Return New PromptPointResult(PromptStatus.OK, New Geometry.Point3d(values(0), values(1), values(2)))
        End Function
    End Class

    Public Class PromptEntityOptions
        Friend ReadOnly Message As String
        Friend RejectMessage As String = ""
        Private ReadOnly allowed As New List(Of Tuple(Of Type, Boolean))

        Public Sub New(message As String)
            Me.Message = message
        End Sub

        Public Sub SetRejectMessage(message As String)
            RejectMessage = message
        End Sub

        Public Sub AddAllowedClass(type As Type, exactMatch As Boolean)
            allowed.Add(Tuple.Create(type, exactMatch))
        End Sub

        ''' <summary>With no allowed class given, every entity is allowed.</summary>
        Friend Function Allows(obj As Object) As Boolean
            Return allowed.Count = 0 OrElse allowed.Exists(
                Function(a) If(a.Item2, obj.GetType() Is a.Item1, a.Item1.IsInstanceOfType(obj)))
        End Function
    End Class

    Public Class PromptEntityResult
        Friend Sub New(picked As DatabaseServices.DBObject)
            ObjectId = If(picked Is Nothing, New DatabaseServices.ObjectId(), picked.ObjectId)
        End Sub

        ''' <summary>The null id when the prompt was cancelled.</summary>
        Public ReadOnly Property ObjectId As DatabaseServices.ObjectId
    End Class

    Public Class PromptPointOptions
        Friend ReadOnly Message As String

        Public Sub New(message As String)
            Me.Message = message
        End Sub
    End Class

    Public Class PromptPointResult
        Friend Sub New(status As PromptStatus, value As Geometry.Point3d)
            Me.Status = status
            Me.Value = value
        End Sub

        Public ReadOnly Property Status As PromptStatus
        Public ReadOnly Property Value As Geometry.Point3d
    End Class

End Namespace

Namespace Autodesk.AutoCAD.Windows

    <Flags>
    Public Enum DockSides
        None = 0
        Left = &H1000
        Right = &H2000
    End Enum

    <Flags>
    Public Enum PaletteSetStyles
        ShowPropertiesMenu = &H2
        ShowAutoHideButton = &H4
        ShowCloseButton = &H8
        Snappable = &H20
    End Enum

    ''' <summary>
    ''' A modeless window holding the added control (docked to fill it). Closing it only hides it, so it can be
    ''' shown again. Dock, DockEnabled and Style are kept but have no effect on a floating window.
    ''' </summary>
    Public Class PaletteSet
        Private ReadOnly window As New System.Windows.Forms.Form()
        Private palettes As Integer

        Public Sub New(name As String)
            window.Text = name
            window.StartPosition = System.Windows.Forms.FormStartPosition.Manual
            AddHandler window.FormClosing,
                Sub(sender, e)
                    If e.CloseReason = System.Windows.Forms.CloseReason.UserClosing Then
                        e.Cancel = True
                        window.Hide()
                    End If
                End Sub
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return palettes
            End Get
        End Property

        Public Sub Add(name As String, control As System.Windows.Forms.Control)
            control.Dock = System.Windows.Forms.DockStyle.Fill
            window.Controls.Add(control)
            palettes += 1
        End Sub

        Public Property Icon As System.Drawing.Icon
            Get
                Return window.Icon
            End Get
            Set(value As System.Drawing.Icon)
                If value IsNot Nothing Then window.Icon = value
            End Set
        End Property

        Public Property Dock As DockSides
        Public Property DockEnabled As DockSides
        Public Property Style As PaletteSetStyles

        Public Property Opacity As Integer
            Get
                Return CInt(window.Opacity * 100)
            End Get
            Set(value As Integer)
                window.Opacity = value / 100
            End Set
        End Property

        Public Property Size As System.Drawing.Size
            Get
                Return window.Size
            End Get
            Set(value As System.Drawing.Size)
                window.Size = value
            End Set
        End Property

        Public Property MinimumSize As System.Drawing.Size
            Get
                Return window.MinimumSize
            End Get
            Set(value As System.Drawing.Size)
                window.MinimumSize = value
            End Set
        End Property

        Public Property Location As System.Drawing.Point
            Get
                Return window.Location
            End Get
            Set(value As System.Drawing.Point)
                window.Location = value
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return window.Visible
            End Get
            Set(value As Boolean)
                window.Visible = value
            End Set
        End Property
    End Class

End Namespace
