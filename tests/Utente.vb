''' <summary>
''' Test helper that plays the user: it opens a copy of a drawing in the host, loads the plug-ins
''' from their build folders, types commands on the host's Windows Forms thread and answers each
''' modal dialog or message box that opens, in order, with the given action.
''' </summary>
Public Module Utente

    Private ui As Control
    ''' <summary>Texts of the message boxes answered during the last command.</summary>
    Public Messaggi As New List(Of String)
    ''' <summary>The message boxes and dialogs answered during the last command.</summary>
    Public Finestre As New List(Of Form)
    ''' <summary>What the command line showed during the last command.</summary>
    Public RigaComando As String = ""
    ''' <summary>The line the user types when the command line shows a prompt (its text, trimmed), once.</summary>
    Public Battute As New Dictionary(Of String, String)

    Private ReadOnly radice As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))

    ''' <summary>Copies a drawing of tests/data (or stubs/) to a temporary folder and opens it with both plug-ins.</summary>
    Public Function Apri(disegno As String) As String
        Dim sorgente = Path.Combine(radice, "tests", "data", disegno)
        If Not File.Exists(sorgente) Then sorgente = Path.Combine(radice, "stubs", disegno)
        Dim copia = Path.Combine(Path.GetTempPath(), "verifiche-test", Path.GetFileName(disegno))
        Directory.CreateDirectory(Path.GetDirectoryName(copia))
        File.Copy(sorgente, copia, True)
        ' Relative paths in the drawing (criteria files) are resolved from the drawing's folder.
        For Each criteri In Directory.GetFiles(Path.Combine(radice, "VerificaNormativa", "data"), "*.xml")
            Dim dest = Path.Combine(Path.GetTempPath(), "VerificaNormativa", "data")
            Directory.CreateDirectory(dest)
            File.Copy(criteri, Path.Combine(dest, Path.GetFileName(criteri)), True)
        Next
        SulThreadUI(Sub()
                        Civil3D.Host.Open(copia)
                        Civil3D.Host.Load(Path.Combine(radice, "mirafen", "src", "bin", "Debug", "net48", "mirafen.dll"))
                        Civil3D.Host.Load(Path.Combine(radice, "VerificaNormativa", "src", "bin", "Debug", "net48", "VerificaNormativa.dll"))
                    End Sub)
        Return copia
    End Function

    ''' <summary>
    ''' Types a command. Each time a new modal form opens, the next answer is applied to it; a
    ''' message box is read into Messaggi and closed with its first button.
    ''' </summary>
    Public Sub Digita(comando As String, ParamArray risposte() As Action(Of Form))
        Esegui(Sub() Assert.True(Civil3D.Host.Execute(comando), "comando sconosciuto " & comando), risposte)
    End Sub

    ''' <summary>Runs an action on the UI thread (e.g. a palette's handler), answering forms and message boxes as Digita does.</summary>
    Public Sub Esegui(azione As Action, ParamArray risposte() As Action(Of Form))
        Messaggi.Clear()
        Finestre.Clear()
        Dim prossima As Integer = 0
        Dim uscita As New Terminale()
        Dim precedente = Console.Out
        Console.SetOut(uscita)
        Try
            SulThreadUI(Sub()
                            Dim timer As New Timer With {.Interval = 100}
                            AddHandler timer.Tick, Sub()
                                                       For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                                           If Not f.Modal OrElse Not f.Visible OrElse Finestre.Contains(f) Then Continue For
                                                           Finestre.Add(f)
                                                           Dim testo = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                                           If testo IsNot Nothing Then
                                                               Messaggi.Add(testo.GetValue(f))
                                                               f.Controls.OfType(Of Button).First().PerformClick()
                                                           ElseIf prossima < risposte.Length Then
                                                               prossima += 1
                                                               risposte(prossima - 1)(f)
                                                           Else
                                                               f.Close()
                                                           End If
                                                       Next
                                                   End Sub
                            timer.Start()
                            Try
                                azione()
                            Finally
                                timer.Dispose()
                            End Try
                        End Sub)
        Finally
            Console.SetOut(precedente)
            RigaComando = uscita.ToString()
            Console.Write(RigaComando)
        End Try
    End Sub

    ''' <summary>The command line as the user reads it: when it shows a prompt of Battute, its line is typed.</summary>
    Private Class Terminale
        Inherits StringWriter

        Public Overrides Sub Write(value As String)
            MyBase.Write(value)
            Dim riga As String = Nothing
            If value IsNot Nothing AndAlso Battute.TryGetValue(value.Trim(), riga) Then
                Battute.Remove(value.Trim())
                Civil3D.Host.Typed.Add(riga)
            End If
        End Sub
    End Class

    ''' <summary>Starts the host's command loop on its own thread, as the start does; typing QUIT ends it.</summary>
    Public Function Ascolta() As Threading.Thread
        Dim comandi As New Threading.Thread(Sub() Civil3D.Host.Dispatch(ui)) With {.IsBackground = True}
        comandi.Start()
        Return comandi
    End Function

    ''' <summary>Sets a text box or picks a combo item of an open form.</summary>
    Public Sub Compila(f As Form, nome As String, valore As String)
        Dim c = f.Controls.Find(nome, True).Single()
        If TypeOf c Is ComboBox Then CType(c, ComboBox).SelectedItem = valore Else c.Text = valore
    End Sub

    Public Sub Premi(f As Form, nome As String)
        CType(f.Controls.Find(nome, True).Single(), Button).PerformClick()
    End Sub

    ''' <summary>Calls a member of an object by name, private ones too (e.g. an event handler, as a click would).</summary>
    Public Function Invoca(oggetto As Object, metodo As String, ParamArray argomenti() As Object) As Object
        Return oggetto.GetType().GetMethod(metodo, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance).Invoke(oggetto, argomenti)
    End Function

    ''' <summary>Runs the action on the one Windows Forms thread that the host and its windows live on.</summary>
    Public Sub SulThreadUI(azione As Action)
        If ui Is Nothing Then
            Dim pronto As New Threading.ManualResetEvent(False)
            Dim t As New Threading.Thread(Sub()
                                              ui = New Control()
                                              ui.CreateControl()
                                              pronto.Set()
                                              Application.Run()
                                          End Sub)
            t.IsBackground = True
            t.SetApartmentState(Threading.ApartmentState.STA)
            t.Start()
            pronto.WaitOne()
        End If
        Dim errore As Exception = Nothing
        ui.Invoke(Sub()
                      Try
                          azione()
                      Catch ex As Exception
                          errore = ex
                      End Try
                  End Sub)
        If errore IsNot Nothing Then Throw New Exception(errore.Message, errore)
    End Sub

    ''' <summary>Saves the drawing and returns it as XML, to read what the commands wrote.</summary>
    Public Function Salva(disegno As String) As XDocument
        SulThreadUI(Sub() Civil3D.Host.Save())
        Return XDocument.Load(disegno)
    End Function

End Module

''' <summary>All tests share the host's one Windows Forms thread, which is ended after the last one.</summary>
<CollectionDefinition("host")>
Public Class Ospite
    Implements ICollectionFixture(Of Ospite), IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
        SulThreadUI(Sub() Application.ExitThread())
    End Sub
End Class
