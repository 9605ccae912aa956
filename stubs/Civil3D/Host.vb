' Stand-in for AutoCAD Civil 3D (the host: start, drawing, plug-ins, command line): not the real product.
Imports System.Collections.Concurrent
Imports System.Globalization
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.Runtime
Imports AcAp = Autodesk.AutoCAD.ApplicationServices

Namespace Civil3D

    ''' <summary>
    ''' Civil3D.exe &lt;drawing.xml&gt; &lt;plug-in.dll&gt;... opens the drawing, loads the plug-ins and runs the commands
    ''' typed on standard input, each on the Windows Forms UI thread. SAVE writes the drawing back, QUIT (or the end of
    ''' the input) ends.
    ''' </summary>
    Public Module Host

        ''' <summary>Lines typed on the command line, taken by the command loop and by the editor's prompts.</summary>
        Public ReadOnly Property Typed As New BlockingCollection(Of String)()

        Private ReadOnly commands As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly applications As New List(Of IExtensionApplication)
        Private ReadOnly pluginFolders As New List(Of String)
        ''' <summary>True while the command loop runs: a prompt then waits for its line.</summary>
        Private interactive As Boolean
        ''' <summary>How many prompts wait for a line; while any does, the command loop takes none.</summary>
        Private waitingPrompts As Integer
        Private ReadOnly promptLock As New Object()

        <STAThread>
        Public Sub Main(args As String())
            Open(args(0))
            For Each plugin In args.Skip(1)
                Load(plugin)
            Next
            Dim ui As New Control()
            Dim handle = ui.Handle ' created on this (the UI) thread, so Invoke on ui runs here
            Dim reader As New Thread(AddressOf ReadInput) With {.IsBackground = True}
            reader.Start()
            Dim dispatcher As New Thread(Sub()
                                             Dispatch(ui)
                                             ui.BeginInvoke(New MethodInvoker(AddressOf Application.ExitThread))
                                         End Sub) With {.IsBackground = True}
            dispatcher.Start()
            Application.Run()
            For Each app In applications
                app.Terminate()
            Next
        End Sub

        ''' <summary>Loads the drawing as the active document's database.</summary>
        Public Sub Open(drawingPath As String)
            Dim document As New AcAp.Document(Drawing.Load(drawingPath))
            document.Editor.View = Drawing.Extents(document.Database)
            AcAp.Core.Application.DocumentManager.MdiActiveDocument = document
        End Sub

        ''' <summary>Loads a plug-in: starts its extension applications and registers its commands.</summary>
        Public Sub Load(pluginPath As String)
            If pluginFolders.Count = 0 Then
                AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf ResolveBesidePlugins
                AddHandler Application.Idle, AddressOf WatchDialogs
            End If
            pluginFolders.Add(IO.Path.GetDirectoryName(IO.Path.GetFullPath(pluginPath)))
            Dim plugin = Assembly.LoadFrom(pluginPath)
            For Each type In plugin.GetTypes()
                If GetType(IExtensionApplication).IsAssignableFrom(type) AndAlso Not type.IsAbstract Then
                    Dim app = DirectCast(Activator.CreateInstance(type), IExtensionApplication)
                    app.Initialize()
                    applications.Add(app)
                End If
                For Each method In type.GetMethods(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static)
                    For Each declared In method.GetCustomAttributes(Of CommandMethodAttribute)()
                        commands(declared.GlobalName) = method
                    Next
                Next
            Next
        End Sub

        ''' <summary>A plug-in's dependencies are taken from its folder whatever version it asks for (e.g. by its resources).</summary>
        Private Function ResolveBesidePlugins(sender As Object, e As ResolveEventArgs) As Assembly
            Dim name = New AssemblyName(e.Name).Name
            Dim loaded = AppDomain.CurrentDomain.GetAssemblies().FirstOrDefault(Function(a) a.GetName().Name = name)
            If loaded IsNot Nothing Then Return loaded
            Dim file = pluginFolders.Select(Function(f) IO.Path.Combine(f, name & ".dll")).FirstOrDefault(AddressOf IO.File.Exists)
            Return If(file Is Nothing, Nothing, Assembly.LoadFrom(file))
        End Function

        ''' <summary>
        ''' Runs a command on the calling thread: SAVE, or a command method on a new instance of its class. An exception
        ''' escaping the command is reported and swallowed. False when the command is unknown.
        ''' </summary>
        Public Function Execute(command As String) As Boolean
            command = command.Trim()
            If command = "" Then Return True
            If command.Equals("SAVE", StringComparison.OrdinalIgnoreCase) Then
                Save()
                Return True
            End If
            Dim method As MethodInfo = Nothing
            If Not commands.TryGetValue(command, method) Then
                Console.Out.WriteLine("Comando sconosciuto: """ & command & """")
                Return False
            End If
            Try
                method.Invoke(If(method.IsStatic, Nothing, Activator.CreateInstance(method.DeclaringType)), Nothing)
            Catch ex As TargetInvocationException
                Console.Out.WriteLine()
                Console.Out.WriteLine("Eccezione non gestita nel comando " & command & ": " & ex.InnerException.ToString())
            End Try
            Console.Out.Flush()
            Return True
        End Function

        ''' <summary>Writes the active drawing back to its file.</summary>
        Public Sub Save()
            Dim database = AcAp.Core.Application.DocumentManager.MdiActiveDocument.Database
            Drawing.Save(database, database.FileName)
            Console.Out.WriteLine("Disegno salvato: " & database.FileName)
        End Sub

        ''' <summary>
        ''' Under Mono a form shown as a dialog with no owner (a message box over a plug-in's dialog, a dialog opened while
        ''' the palette is active) takes the active form as its owner and keeps it after closing. When both are dropped,
        ''' the finalizer of the owned form lays out its owner on the finalizer thread, with fonts that may be finalized
        ''' already, and the process ends. So each dialog shown with an owner is released from it once closed.
        ''' </summary>
        Private Sub WatchDialogs(sender As Object, e As EventArgs)
            For Each dialog In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso f.Owner IsNot Nothing)
                RemoveHandler dialog.HandleDestroyed, AddressOf ReleaseOwner
                AddHandler dialog.HandleDestroyed, AddressOf ReleaseOwner
            Next
        End Sub

        ''' <summary>Cuts the link when a closed dialog's window is destroyed, which Mono does after activating its owner again.</summary>
        Private Sub ReleaseOwner(sender As Object, e As EventArgs)
            Dim dialog = DirectCast(sender, Form)
            RemoveHandler dialog.HandleDestroyed, AddressOf ReleaseOwner
            dialog.Owner = Nothing
        End Sub

        ''' <summary>
        ''' Shows a prompt and returns the next typed line, Nothing when cancelled (empty line, end of input, or no line
        ''' queued while the command loop does not run). While waiting, the UI stays responsive and every typed line is
        ''' the prompt's, whoever raised it (a command or a palette's button).
        ''' </summary>
        Friend Function Prompt(message As String) As String
            ' Counted as waiting before it shows, so a line typed as soon as it shows is its own.
            Dim waits = interactive
            If waits Then
                SyncLock promptLock
                    waitingPrompts += 1
                End SyncLock
            End If
            Console.Out.Write(message)
            Console.Out.Flush()
            Dim line As String = Nothing
            If waits Then
                Try
                    Do Until Typed.TryTake(line, 50)
                        If Typed.IsCompleted Then Exit Do
                        Application.DoEvents()
                    Loop
                Finally
                    SyncLock promptLock
                        waitingPrompts -= 1
                    End SyncLock
                End Try
            Else
                Typed.TryTake(line)
            End If
            Echo(line)
            If line Is Nothing OrElse line.Trim() = "" Then Return Nothing
            Return line.Trim()
        End Function

        ''' <summary>Shows what was typed when it does not come from a terminal (piped input, tests).</summary>
        Private Sub Echo(line As String)
            If Not interactive OrElse Console.IsInputRedirected Then Console.Out.WriteLine(line)
            Console.Out.Flush()
        End Sub

        Private Sub ReadInput()
            Dim line = Console.In.ReadLine()
            While line IsNot Nothing
                Typed.Add(line)
                line = Console.In.ReadLine()
            End While
            Typed.CompleteAdding()
        End Sub

        ''' <summary>
        ''' The command loop, until QUIT or the end of the input: each typed line that no prompt waits for runs as a command
        ''' on the thread of ui (the UI thread), and the next "Comando:" waits for it to finish.
        ''' </summary>
        Public Sub Dispatch(ui As Control)
            interactive = True
            Do
                Dim line = NextCommand()
                If line Is Nothing Then
                    Console.Out.WriteLine()
                    Exit Do
                End If
                Echo(line)
                If line.Trim().Equals("QUIT", StringComparison.OrdinalIgnoreCase) Then Exit Do
                ui.Invoke(New MethodInvoker(Sub() Execute(line)))
            Loop
            interactive = False
        End Sub

        ''' <summary>
        ''' Shows "Comando:" and returns the next typed line that no prompt waits for, Nothing at the end of the input.
        ''' "Comando:" is shown again once a prompt raised meanwhile (by a palette's button) has its line.
        ''' </summary>
        Private Function NextCommand() As String
            Dim line As String = Nothing
            Dim shown As Boolean = False
            Do
                SyncLock promptLock
                    If waitingPrompts > 0 Then
                        shown = False
                    Else
                        If Not shown Then
                            Console.Out.Write("Comando: ")
                            Console.Out.Flush()
                            shown = True
                        End If
                        If Typed.TryTake(line) Then Return line
                    End If
                End SyncLock
                If Typed.IsCompleted Then Return Nothing
                Thread.Sleep(50)
            Loop
        End Function

    End Module

    ''' <summary>What Application.AcadApplication returns; the plug-ins read LocaleId late bound.</summary>
    Public Class AcadApplication
        Public ReadOnly Property LocaleId As Integer = CultureInfo.CurrentCulture.LCID
    End Class

End Namespace

Namespace System.Runtime.Versioning

    ''' <summary>Not in .NET Framework 4.8; the plug-ins mark their classes with it.</summary>
    <AttributeUsage(AttributeTargets.Class, AllowMultiple:=True, Inherited:=False)>
    Public NotInheritable Class SupportedOSPlatformAttribute
        Inherits Attribute

        Public Sub New(platformName As String)
            Me.PlatformName = platformName
        End Sub

        Public ReadOnly Property PlatformName As String
    End Class

End Namespace
