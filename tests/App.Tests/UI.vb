Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' One Eto application for the whole test run, on a thread of its own that runs the GTK loop,
''' set up as Sub Main sets it up. Every UI call is marshalled onto that thread.
''' </summary>
Public Module UI
    Private ReadOnly gate As New Object
    Private started As Boolean

    Private Sub Start()
        SyncLock gate
            If started Then Return
            ' The test thread blocks in Invoke while delayed editor work waits for a pool thread.
            ThreadPool.SetMinThreads(8, 8)
            Dim ready As New ManualResetEventSlim()
            Dim loopThread As New Thread(
                Sub()
                    Dim app As New Application(Eto.Platforms.Gtk)
                    MvvcBindings.Initialize()
                    GtkNativeBridge.Attach()
                    AddHandler app.Initialized, Sub() ready.Set()
                    app.Run()
                End Sub) With {.IsBackground = True}
            loopThread.Start()
            ready.Wait()
            started = True
        End SyncLock
    End Sub

    ''' <summary>
    ''' Runs action on the UI thread; an exception inside is rethrown here.
    ''' </summary>
    Public Sub Run(action As Action)
        Start()
        Dim failure As Exception = Nothing
        Application.Instance.Invoke(Sub()
                                        Try
                                            action()
                                        Catch ex As Exception
                                            failure = ex
                                        End Try
                                    End Sub)
        If failure IsNot Nothing Then ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    Public Function Run(Of T)(action As Func(Of T)) As T
        Dim result As T
        Run(Sub() result = action())
        Return result
    End Function

    ''' <summary>
    ''' Lets the UI loop work (posted messages, timers, delayed history) for a while.
    ''' </summary>
    Public Sub Wait(milliseconds As Integer)
        ' Posted continuations can wait long on an idle loop here: it is woken every 25 ms.
        For i = 1 To Math.Max(1, milliseconds \ 25)
            Thread.Sleep(25)
            Run(Sub()
                End Sub)
        Next
    End Sub

    ''' <summary>
    ''' Answers the next modal GTK dialog of type TDialog with response, after prepare has
    ''' seen it; call before the call that opens the dialog.
    ''' </summary>
    Public Sub AnswerNextDialog(Of TDialog As Gtk.Dialog)(response As Gtk.ResponseType, Optional prepare As Action(Of TDialog) = Nothing)
        Run(Sub()
                Dim timer As New UITimer With {.Interval = 0.1}
                AddHandler timer.Elapsed,
                    Sub()
                        Dim dialog = Gtk.Window.ListToplevels().OfType(Of TDialog)().FirstOrDefault(Function(d) d.Visible)
                        If dialog Is Nothing Then Return
                        timer.Stop()
                        prepare?.Invoke(dialog)
                        dialog.Respond(response)
                    End Sub
                timer.Start()
            End Sub)
    End Sub

    ''' <summary>
    ''' Picks path in the next GTK file chooser and accepts it once the chooser shows that file:
    ''' an answer given before is refused or lost while the chooser is still busy (cancels after 10 s).
    ''' </summary>
    Public Sub AnswerFileDialog(path As String)
        Dim ticks = 0
        Run(Sub()
                Dim timer As New UITimer With {.Interval = 0.1}
                AddHandler timer.Elapsed,
                    Sub()
                        Dim d = Gtk.Window.ListToplevels().OfType(Of Gtk.FileChooserDialog)().FirstOrDefault(Function(x) x.Visible)
                        If d Is Nothing Then Return
                        ticks += 1
                        If d.Filename = path OrElse ticks > 100 Then
                            timer.Stop()
                            d.Respond(If(ticks > 100, Gtk.ResponseType.Cancel, Gtk.ResponseType.Accept))
                        ElseIf ticks Mod 10 <> 1 Then
                            ' still settling
                        ElseIf d.Action = Gtk.FileChooserAction.Save Then
                            d.SetCurrentFolder(IO.Path.GetDirectoryName(path)) : d.CurrentName = IO.Path.GetFileName(path)
                        Else
                            d.SetFilename(path)
                        End If
                    End Sub
                timer.Start()
            End Sub)
    End Sub

    ''' <summary>
    ''' Runs save, whose file chooser is given a path that cannot be written (/proc takes no new
    ''' files, even from root), and tells whether an error box was shown.
    ''' </summary>
    Public Function SaveFailureIsReported(save As Action) As Boolean
        Dim reported = False
        AnswerFileDialog("/proc/unwritable.txt")
        AnswerNextDialog(Of Gtk.MessageDialog)(Gtk.ResponseType.Ok, Sub(d) reported = d.MessageType = Gtk.MessageType.Error)
        save()
        Return reported
    End Function

    ''' <summary>
    ''' A private field of the object, as the program's own code reads it.
    ''' </summary>
    Public Function FieldOf(Of T)(target As Object, name As String) As T
        Dim type = target.GetType()
        Dim field As FieldInfo = Nothing
        While field Is Nothing AndAlso type IsNot Nothing
            field = type.GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
            type = type.BaseType
        End While
        Return DirectCast(field.GetValue(target), T)
    End Function

    ''' <summary>
    ''' Calls a method of the object that is not public.
    ''' </summary>
    Public Function CallPrivate(target As Object, name As String, ParamArray args As Object()) As Object
        Return target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(target, args)
    End Function
End Module
