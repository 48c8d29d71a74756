Imports System.IO

''' <summary>
''' The proof tree as the program opens it: from the formula writer's ActionMenu.
''' </summary>
Public Class ProofTreeTests
    ' A new formula writer with the given input ("|" between lines) opens the one proof tree of
    ' the process through its ActionMenu; the tree is then rebuilt from that input.
    Private Shared Function Open(input As String) As ProofTreeWindow
        Run(Sub()
                Dim writer As New FormFormulaWriter()
                writer.SetInputLines(input.Split("|"c))
                DirectCast(writer.Menu.Items.OfType(Of ActionMenu)().First().Items(4), ButtonMenuItem).PerformClick()
            End Sub)
        Wait(100)
        Return Run(Function()
                       Dim window = ViewForm.AllInstances().OfType(Of ProofTreeWindow)().First()
                       window.Reset()
                       Return window
                   End Function)
    End Function

    Private Shared Function Grid(window As ProofTreeWindow) As TreeGridView
        Return FieldOf(Of TreeGridView)(window, "_treeGridView1")
    End Function

    Private Shared Function Shown(window As ProofTreeWindow) As VisualProofNode
        Return DirectCast(Grid(window).DataStore, VisualProofNode)
    End Function

    ' The tree as "a(b,c),d".
    Private Shared Function Outline(node As VisualProofNode) As String
        Return String.Join(",", node.Nodes.Select(Function(n) n.GetLabel() & If(n.Nodes.Any(), "(" & Outline(n) & ")", "")))
    End Function

    ' Selects rows in the grid as a user does, runs the window's menu entry (if any) and gives the
    ' labels of the selected nodes.
    Private Shared Function Use(window As ProofTreeWindow, entry As String, ParamArray rows As Integer()) As String
        Return Run(Function()
                       If rows.Length > 0 Then Grid(window).UnselectAll()
                       For Each row In rows
                           Grid(window).SelectRow(row)
                       Next
                       If entry IsNot Nothing Then window.Menu.Items.OfType(Of ButtonMenuItem)().SelectMany(Function(m) m.Items).First(Function(i) i.Text = entry).PerformClick()
                       Dim labels = String.Join(",", window.GetSelectedVisualProofNodes().Select(Function(n) n.GetLabel()))
                       ' The rows mapped over the shown nodes are the nodes the grid shows selected.
                       Assert.Equal(String.Join(",", Grid(window).SelectedItems.Cast(Of VisualProofNode)().Select(Function(n) n.GetLabel())), labels)
                       Return labels
                   End Function)
    End Function

    <Fact>
    Public Sub OpensFromActionMenuShowingTheInputOutline()
        Dim window = Open("a|  b|    c||d")
        Run(Sub()
                Assert.True(window.Visible)
                Assert.Equal("a(b(c)),d", Outline(Shown(window)))
                Assert.IsType(Of TextBoxCell)(Grid(window).Columns(0).DataCell)
                Assert.IsType(Of ImageViewCell)(Grid(window).Columns(1).DataCell)
                ' Rows count the shown nodes depth first.
                Grid(window).SelectRow(2)
                Assert.Equal("c", DirectCast(Grid(window).SelectedItem, VisualProofNode).GetLabel())
            End Sub)
    End Sub

    <Fact>
    Public Sub NodeEntriesChangeTheTreeKeepingTheSelection()
        Dim window = Open("a|b|c")
        Assert.Equal("b,c", Use(window, "Indent", 1, 2))
        Assert.Equal("a(b,c)", Outline(Shown(window)))
        Use(window, "Outdent")
        Assert.Equal("a,b,c", Outline(Shown(window)))
        Use(window, "Move up")
        Assert.Equal("b,c,a", Outline(Shown(window)))
        Assert.Equal("b,c", Use(window, "Move up"))
        Assert.Equal("b,c,a", Outline(Shown(window)))
        Use(window, "Move down")
        Assert.Equal("a,b,c", Outline(Shown(window)))
        Use(window, "Indent", 1)
        Use(window, "Collapse", 0)
        Assert.Equal("c", Use(window, Nothing, 1))
        Use(window, "Expand", 0)
        Use(window, "Delete", 1)
        Assert.Equal("a,c", Outline(Shown(window)))
    End Sub

    <Fact>
    Public Sub MarksAndStatusSetTheIcon()
        Dim window = Open("a|b")
        Use(window, "Mark proved", 1)
        Run(Sub() Assert.Same(SwatchFactory.GreenSwatch, Shown(window).Nodes(1).Values(1)))
        Use(window, "Mark unproved")
        Assert.Equal(IconKind.Red, Shown(window).Nodes(1).GetIcon())
        Use(window, "Mark goal")
        Assert.Equal(IconKind.Blue, Shown(window).Nodes(1).GetIcon())
        Run(Sub()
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
        Assert.Equal(IconKind.Unknown, Shown(window).Nodes(0).GetIcon())
    End Sub
End Class
