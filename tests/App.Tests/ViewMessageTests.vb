Imports LogicPalet
Imports LogicPaletStd
Imports App.Controls.FileDialogService
Imports App.Controls.InputRequest

''' <summary>
''' Checks how views are shown, hidden and reached by controller messages, and how the message box
''' and input dialog map their answers.
''' </summary>
Public Class ViewMessageTests
    Private Shared Function Input() As String
        ' The text comes from the private editor of the single registered writer.
        Return FieldOf(Of RichTextEditor)(Registered(Of FormFormulaWriter)(), "Text_Input").Text
    End Function

    Private Shared Function Registered(Of T As ViewForm)() As T
        ' The type must match exactly, so subclasses are left out. SingleOrDefault throws if two
        ' views of the same exact type are registered.
        Return ViewForm.AllInstances().OfType(Of T)().SingleOrDefault(Function(v) v.GetType() Is GetType(T))
    End Function

    <Fact>
    Public Sub ActionMenuBringsWriterForwardAndShowsProofTree()
        Run(Sub()
                ' Both views are hidden first, so the visibility checks below prove that the menu
                ' items showed them.
                Registered(Of FormFormulaWriter)()?.HideForm()
                Registered(Of ProofTreeWindow)()?.HideForm()
                Dim items = New ActionMenu().Items
                items(0).PerformClick()
                items(4).PerformClick()
                ' The remaining items are clicked as well; they must neither throw nor hide the
                ' two views.
                For Each i In {1, 2, 3, 5, 6} : items(i).PerformClick() : Next
                Assert.True(Registered(Of FormFormulaWriter)().Visible)
                Assert.True(Registered(Of ProofTreeWindow)().Visible)
                Registered(Of FormFormulaWriter)().HideForm()
                Registered(Of ProofTreeWindow)().HideForm()
            End Sub)
    End Sub

    <Fact>
    Public Sub PostAndRaiseReachTheBoundViews()
        Run(Sub()
                ' Raise delivers at once, so the files' names, joined by NewLine, are in the
                ' editor as soon as it returns.
                EventRaiser.Raise(Of EventArgsType)({EventArgsType.StatusKind.OpenFiles, New String() {"a", "b"}})
                Assert.Equal("a" & Environment.NewLine & "b", Input())
                ' Post is only queued, so the input is unchanged until the loop runs it during the
                ' wait below.
                EventRaiser.Post(Of EventArgsType)({EventArgsType.StatusKind.OpenFiles, New String() {"c"}})
                Assert.Equal("a" & Environment.NewLine & "b", Input())
            End Sub)
        Wait(200)
        Assert.Equal("c", Run(Function() Input()))
    End Sub

    <Fact>
    Public Sub ClosingAViewHidesItAndShowsTheMainForm()
        Dim main As FormFormulaWriter = Nothing, view As ProofTreeWindow = Nothing
        Try
            Run(Sub()
                    main = New FormFormulaWriter()
                    Application.Instance.MainForm = main
                    ViewForm.PostControllerMessage(Of HelpWindow)()
                    ' The registered window can already be found inside the same UI call that
                    ' posted the message.
                    view = Registered(Of ProofTreeWindow)()
                    ' The native GTK window is closed, so the view's own close handling runs.
                    DirectCast(view.ControlObject, Gtk.Window).Close()
                End Sub)
            Wait(200)
            Run(Sub()
                    ' After the close the view is hidden but still registered, and a new message
                    ' shows the same instance again.
                    Assert.False(view.Visible)
                    Assert.True(main.Visible)
                    ViewForm.PostControllerMessage(Of HelpWindow)()
                    Assert.True(view.Visible)
                    view.HideForm()
                    main.HideForm()
                End Sub)
        Finally
            ' The main form is cleared in every case, so later tests do not start with one set.
            Run(Sub() Application.Instance.MainForm = Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub MessageBoxMapsButtonsIconAndOutcome()
        Dim seen As (Gtk.MessageType, Boolean, Boolean)
        ' This records the dialog's message type and whether it has Yes and Cancel buttons.
        Dim look = Sub(d As Gtk.MessageDialog) seen = (d.MessageType, d.GetWidgetForResponse(Gtk.ResponseType.Yes) IsNot Nothing, d.GetWidgetForResponse(Gtk.ResponseType.Cancel) IsNot Nothing)
        AnswerNextDialog(Of Gtk.MessageDialog)(Gtk.ResponseType.No, look)
        ' YesNoCancel with the Warning kind gives a warning dialog with Yes and Cancel buttons,
        ' and a No response maps to DialogOutcome.No.
        Assert.Equal(DialogOutcome.No, Run(Function() ShowMessage(Nothing, "m", "t", FileDialogMode.YesNoCancel, FileFilterKind.Warning, Nothing)))
        Assert.Equal((Gtk.MessageType.Warning, True, True), seen)
        AnswerNextDialog(Of Gtk.MessageDialog)(Gtk.ResponseType.Ok, look)
        ' Ok with the Error kind has neither a Yes nor a Cancel button. The asynchronous task's
        ' Result is read inside the UI call.
        Assert.Equal(DialogOutcome.Ok, Run(Function() ShowMessageAsync(Nothing, "m", "t", FileDialogMode.Ok, FileFilterKind.Error, Nothing).Result))
        Assert.Equal((Gtk.MessageType.Error, False, False), seen)
    End Sub

    Private Shared Function Ask(request As InputRequest, answer As Action(Of InputDialog)) As InputResponse
        Return Run(Function()
                       ' The timer is armed before Ask, which blocks in the modal dialog. The
                       ' timer fires from the loop while the dialog is open and hands the dialog
                       ' to answer.
                       Dim timer As New UITimer With {.Interval = 0.2}
                       AddHandler timer.Elapsed, Sub()
                                                     Dim dialog = Application.Instance.Windows.OfType(Of InputDialog)().FirstOrDefault(Function(d) d.Visible)
                                                     If dialog Is Nothing Then Return
                                                     timer.Stop()
                                                     answer(dialog)
                                                 End Sub
                       timer.Start()
                       Return request.Ask()
                   End Function)
    End Function

    <Fact>
    Public Sub InputDialogAnswersOkCancelAndClosed()
        Dim text As String = Nothing, selected As String = Nothing, caret As Integer
        ' Surrounding spaces of the default text are trimmed from the answer.
        Dim ok = Ask(New InputRequest With {.DefaultText = "  x  "}, Sub(d) FieldOf(Of Button)(d, "_okButton").PerformClick())
        Assert.Equal((CType(ResponseKind.Ok, ResponseKind?), "x"), (ok.Response, ok.ResponseText))
        Assert.Equal(ResponseKind.Cancel, Ask(New InputRequest, Sub(d) FieldOf(Of Button)(d, "_cancelButton").PerformClick()).Response)
        ' Closing the window is reported as Closed, which is kept apart from Cancel.
        Assert.Equal(ResponseKind.Closed, Ask(New InputRequest, Sub(d) DirectCast(d.ControlObject, Gtk.Window).Close()).Response)
        Dim marker = CStr(EncodedStrings.DecodeString083())
        ' A CaretIndex of 9 ends up as 2, the length of the default text, with nothing selected,
        ' while the box shows the text with the marker appended.
        Ask(New InputRequest With {.DefaultText = "ab", .CaretIndex = 9}, Sub(d)
                                                                             Dim box = FieldOf(Of TextBox)(d, "_textBox")
                                                                             text = box.Text : caret = box.CaretIndex : selected = box.SelectedText
                                                                             d.Close()
                                                                         End Sub)
        Assert.Equal(("ab" & marker, 2, ""), (text, caret, selected))
        ' A line break in the default text shows as the marker in the box.
        Ask(New InputRequest With {.DefaultText = "a" & Environment.NewLine & "b"}, Sub(d)
                                                                                       text = FieldOf(Of TextBox)(d, "_textBox").Text
                                                                                       d.Close()
                                                                                   End Sub)
        Assert.Equal("a" & marker & "b", text)
    End Sub
End Class
