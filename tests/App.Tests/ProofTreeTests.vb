Imports System.IO

''' <summary>
''' The proof tree as the program opens it: from the formula writer's ActionMenu.
''' </summary>
Public Class ProofTreeTests
    ' A new formula writer with the given input ("|" between lines) opens the one proof tree of
    ' the process through its ActionMenu; the tree is then rebuilt from that input.
    Private Shared Function Open(input As String) As ProofTreeWindow
        ' The fifth item of the writer's ActionMenu is clicked on the UI thread; the window it
        ' brings up is only found after the UI loop has worked through what the click posted,
        ' hence the wait below.
        Run(Sub()
                Dim writer As New FormFormulaWriter()
                writer.SetInputLines(input.Split("|"c))
                DirectCast(writer.Menu.Items.OfType(Of ActionMenu)().First().Items(4), ButtonMenuItem).PerformClick()
            End Sub)
        ' UI.Wait sleeps in 25 ms steps and pumps the loop after each step, so 100 ms gives four
        ' turns of the loop.
        Wait(100)
        ' The process holds one proof tree window, so the first match is the window that the menu
        ' click just showed.
        Dim window = Run(Function() ViewForm.AllInstances().OfType(Of ProofTreeWindow)().First())
        ' No rows are passed, so the selection is left alone. The window outlives each test, so
        ' without this rebuild the outline could still hold an earlier test's edits.
        Use(window, "Rebuild from input")
        Return window
    End Function

    Private Shared Function Grid(window As ProofTreeWindow) As TreeGridView
        ' FieldOf walks up the base types until it finds the private field, so this works even if
        ' the field is declared on a base class of the window.
        Return FieldOf(Of TreeGridView)(window, "_treeGridView1")
    End Function

    Private Shared Function Shown(window As ProofTreeWindow) As VisualProofNode
        ' The grid's data store is the root node. The root itself has no label in Outline; only
        ' its descendants are listed.
        Return DirectCast(Grid(window).DataStore, VisualProofNode)
    End Function

    Private Shared Sub SetInput(text As String)
        ' The editor reached through EventRaiser is the text that "Rebuild from input" and the
        ' presenter's empty-tree command read.
        Run(Sub() EventRaiser.GetInstance(Of EventArgsType)().InputEditor.Text = text)
    End Sub

    ' The tree as "a(b,c),d".
    Private Shared Function Outline(node As VisualProofNode) As String
        ' Children are joined by commas, and a child with children of its own gets their outline
        ' in parentheses. For example, a root with children a (holding b) and d gives "a(b),d",
        ' and an empty root gives "".
        Return String.Join(",", node.Nodes.Select(Function(n) n.GetLabel() & If(n.Nodes.Any(), "(" & Outline(n) & ")", "")))
    End Function

    ' Selects rows in the grid as a user does, runs the window's menu entry (if any) and gives the
    ' labels of the selected nodes.
    Private Shared Function Use(window As ProofTreeWindow, entry As String, ParamArray rows As Integer()) As String
        Return Run(Function()
                       ' The selection is cleared only when rows are given, so a call with no rows
                       ' runs its entry on whatever the previous call left selected; the tests
                       ' chain entries this way.
                       If rows.Length > 0 Then Grid(window).UnselectAll()
                       For Each row In rows
                           Grid(window).SelectRow(row)
                       Next
                       ' The entry is looked up by exact text across the items of every top-level
                       ' button menu. First throws when no entry matches, so a renamed entry fails
                       ' the test instead of being skipped.
                       If entry IsNot Nothing Then window.Menu.Items.OfType(Of ButtonMenuItem)().SelectMany(Function(m) m.Items).First(Function(i) i.Text = entry).PerformClick()
                       Dim labels = String.Join(",", window.GetSelectedVisualProofNodes().Select(Function(n) n.GetLabel()))
                       ' The rows mapped over the shown nodes are the nodes the grid shows selected.
                       Assert.Equal(String.Join(",", Grid(window).SelectedItems.Cast(Of VisualProofNode)().Select(Function(n) n.GetLabel())), labels)
                       Return labels
                   End Function)
    End Function

    <Fact>
    Public Sub OpensFromActionMenuShowingTheInputOutline()
        ' Each nesting level is two spaces of indent. The empty line between c and d adds no node,
        ' as the expected outline shows.
        Dim window = Open("a|  b|    c||d")
        Run(Sub()
                Assert.Equal("a(b(c)),d", Outline(Shown(window)))
                ' Rows count the shown nodes depth first.
                Grid(window).SelectRow(2)
                ' Depth first, the rows are a=0, b=1, c=2.
                Assert.Equal("c", DirectCast(Grid(window).SelectedItem, VisualProofNode).GetLabel())
            End Sub)
    End Sub

    <Fact>
    Public Sub NodeEntriesChangeTheTreeKeepingTheSelection()
        Dim window = Open("a|b|c")
        ' The returned labels show that b and c are still selected after they are moved under a.
        Assert.Equal("b,c", Use(window, "Indent", 1, 2))
        Assert.Equal("a(b,c)", Outline(Shown(window)))
        Use(window, "Outdent")
        Assert.Equal("a,b,c", Outline(Shown(window)))
        ' b and c were still selected after the outdent, so both move above a.
        Use(window, "Move up")
        Assert.Equal("b,c,a", Outline(Shown(window)))
        ' The selection is already at the top, so the order stays the same and the selection is
        ' kept.
        Assert.Equal("b,c", Use(window, "Move up"))
        Assert.Equal("b,c,a", Outline(Shown(window)))
        Use(window, "Move down")
        Assert.Equal("a,b,c", Outline(Shown(window)))
        Use(window, "Indent", 1)
        Use(window, "Collapse", 0)
        ' With a collapsed, its child b is no longer a row, so row 1 is c.
        Assert.Equal("c", Use(window, Nothing, 1))
        Use(window, "Expand", 0)
        ' Once a is expanded again, row 1 is b; deleting it leaves a and c.
        Use(window, "Delete", 1)
        Assert.Equal("a,c", Outline(Shown(window)))
        ' A selected node under another selected node outdents with it.
        window = Open("a|  b|    c|  d|e")
        ' The input gives rows a=0, b=1, c=2, d=3, e=4. b leaves a and carries c with it, while d
        ' stays under a.
        Use(window, "Outdent", 1, 2)
        Assert.Equal("a(d),b(c),e", Outline(Shown(window)))
        ' A selected node under another selected node indents with it.
        window = Open("a|  b|  d|    c|    f|e")
        ' The rows are a=0, b=1, d=2, c=3, f=4, e=5. d goes under b, and f, which is already under
        ' d, moves with d rather than being indented a level deeper.
        Use(window, "Indent", 2, 4)
        Assert.Equal("a(b(d(c,f))),e", Outline(Shown(window)))
    End Sub

    <Fact>
    Public Sub MarksAndStatusSetTheIcon()
        Dim window = Open("a|b")
        Use(window, "Mark proved", 1)
        ' Column 1 of a node row holds the swatch that shows its icon.
        Run(Sub() Assert.Same(SwatchFactory.GreenSwatch, Shown(window).Nodes(1).Values(1)))
        Use(window, "Mark unproved")
        Assert.Equal(IconKind.Red, Shown(window).Nodes(1).GetIcon())
        Use(window, "Mark goal")
        Assert.Equal(IconKind.Blue, Shown(window).Nodes(1).GetIcon())
        Run(Sub()
                ' The timer is armed before the "Set status…" entry opens its modal InputDialog.
                ' It polls every 0.1 s from the UI loop, types "magenta" into the dialog's private
                ' text box and clicks OK.
                Dim timer As New UITimer With {.Interval = 0.1}
                AddHandler timer.Elapsed,
                    Sub()
                        Dim dialog = Application.Instance.Windows.OfType(Of InputDialog)().FirstOrDefault(Function(d) d.Visible)
                        If dialog Is Nothing Then Return
                        timer.Stop()
                        FieldOf(Of TextBox)(dialog, "_textBox").Text = "magenta"
                        FieldOf(Of Button)(dialog, "_okButton").PerformClick()
                    End Sub
                timer.Start()
            End Sub)
        Use(window, "Set status…")
        Assert.Equal(IconKind.Magenta, Shown(window).Nodes(1).GetIcon())
        ' Node a was never marked, so it keeps the unknown icon.
        Assert.Equal(IconKind.Unknown, Shown(window).Nodes(0).GetIcon())
    End Sub
    <Fact>
    Public Sub TreeEntriesExportRebuildRedrawAndOpenThePage()
        Dim window = Open("a|  b|c")
        ' A GUID in the name keeps runs from sharing a file.
        Dim file = Path.Combine(Path.GetTempPath(), "prooftree-" & Guid.NewGuid().ToString("N") & ".txt")
        ' The chooser answer must be registered before the entry opens the chooser.
        AnswerFileDialog(file)
        Use(window, "Export outline…")
        ' Depth becomes two spaces of indent, and lines are joined with Environment.NewLine with
        ' no trailing newline.
        Assert.Equal(String.Join(Environment.NewLine, "a", "  b", "c"), IO.File.ReadAllText(file))
        ' A second export is pointed at an unwritable path and must end in an error box.
        Assert.True(SaveFailureIsReported(Sub() Use(window, "Export outline…")))
        ' Indenting c makes the tree "a(b,c)", while the input is set back to the exported
        ' "a(b),c".
        Use(window, "Indent", 2)
        SetInput(IO.File.ReadAllText(file))
        Use(window, "Redraw")
        ' Redraw keeps the edited tree even though the input now says otherwise.
        Assert.Equal("a(b,c)", Outline(Shown(window)))
        Use(window, "Rebuild from input")
        ' Rebuild parses the input again, which drops the edit.
        Assert.Equal("a(b),c", Outline(Shown(window)))
        IO.File.Delete(file)

        Dim log = file & ".log"
        ' The variable is set before the entry runs. The log is then polled for up to 50 × 100 ms
        ' = 5 s, until its text ends with a line feed.
        Environment.SetEnvironmentVariable("XDG_OPEN_LOG", log)
        Use(window, "Open web page")
        For i = 1 To 50
            If IO.File.Exists(log) AndAlso IO.File.ReadAllText(log).EndsWith(vbLf) Then Exit For
            Wait(100)
        Next
        Assert.Equal(CStr(EncodedStrings.DecodeString161()), IO.File.ReadAllText(log).Trim())
        IO.File.Delete(log)
    End Sub

    <Fact>
    Public Sub PresenterCommandsShowWhatTheyName()
        Dim window = Open("a|b")
        ' Each message's first element is the command and any later elements are its arguments.
        Dim send = Sub(args As Object()) Run(Sub() window.presenter.View.ProcessControllerMessage(args))
        send({HelpWindow.PresenterCommand.ShowNewRule})
        ' A new rule leaves an empty tree.
        Assert.Equal("", Outline(Shown(window)))
        SetInput("x")
        send({HelpWindow.PresenterCommand.ShowNewHistory})
        ' The input now reads "x", yet the history shows "a,b", so this command does not read the
        ' input.
        Assert.Equal("a,b", Outline(Shown(window)))
        Dim other As New VisualProofNode()
        other.AddChild(New VisualProofNode("z"))
        send({HelpWindow.PresenterCommand.ShowNewTree, other})
        ' The given node itself becomes the data store.
        Assert.Same(other, Shown(window))
        send({HelpWindow.PresenterCommand.ShowNewEmptyTree})
        ' The empty-tree command rebuilds from the current input, "x".
        Assert.Equal("x", Outline(Shown(window)))
        SetInput("a" & vbLf & "b")
        send({HelpWindow.PresenterCommand.ShowNewEmptyTree})
        Use(window, Nothing, 1)
        send({HelpWindow.PresenterCommand.ShowNewEmptyTree})
        ' The selection made on the earlier tree does not survive the tree being replaced.
        Assert.Null(Run(Function() window.FindSelectedItem()))
        ' The rows of the new tree are a=0 and b=1.
        send({HelpWindow.PresenterCommand.SelectRows, New Integer() {1}})
        Dim check = Sub()
                        Assert.Equal("b", window.GetSelectedItems().Single().GetLabel())
                        Assert.Same(window.GetSelectedItems()(0), window.FindSelectedItem())
                    End Sub
        Run(check)
        ' Clear only sets the focus: the tree and its selection stay.
        send({HelpWindow.PresenterCommand.Clear})
        Run(check)
    End Sub

    <Fact>
    Public Sub NodesKeepLabelAndIconAndReportStateChanged()
        Dim window = Open("a")
        Dim posted As Object() = Nothing
        ' Only messages sent with the EventArgsType type as sender are captured.
        Dim handler As EventHandler(Of Object()) = Sub(sender, args) If sender Is GetType(EventArgsType) Then posted = args
        Run(Sub()
                Dim node As App.Controls.ITreeItem = Shown(window).Nodes(0)
                node.ApplyIcon(IconKind.Gray)
                Assert.Same(SwatchFactory.GraySwatch, DirectCast(node, TreeNodeItem).Values(1))
                ' The None kind is reported back as None but is drawn with the yellow swatch.
                node.ApplyIcon(IconKind.None)
                Assert.Equal(IconKind.None, node.GetIcon())
                Assert.Same(SwatchFactory.YellowSwatch, DirectCast(node, TreeNodeItem).Values(1))
                ' A tree node refuses a null child with InvalidOperationException.
                Assert.Throws(Of InvalidOperationException)(Sub() node.AddChild(Nothing))
                ' The handler is removed right after the call, so the message must arrive during
                ' NotifyStateChanged itself and no wait is needed.
                AddHandler EventRaiser.ControllerMessagePosted, handler
                window.NotifyStateChanged()
                RemoveHandler EventRaiser.ControllerMessagePosted, handler
            End Sub)
        ' The message carries the StateChanged status and the window that raised it.
        Assert.Equal(New Object() {EventArgsType.StatusKind.StateChanged, window}, posted)
    End Sub
End Class
