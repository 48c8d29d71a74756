Imports Eto.Forms

Namespace App.Controls
Public Interface ITreeItem
    Function GetParentItem() As ITreeItem
    ReadOnly Property ChildCount As Integer
    ReadOnly Property IsExpanded As Boolean
    Function GetOwner() As ITreeItem
    Function GetLabel() As String
    Sub AddChild(item As ITreeItem)
    Sub ApplyIcon(value As IconKind)
    Function GetIcon() As IconKind
End Interface

Public Enum IconKind
    None
    Unknown
    Red
    Gray
    Magenta
    Blue
    Green
End Enum

Public NotInheritable Class Glyphs
    Public Const Bullet As Char = "•"c
End Class

''' <summary>
''' A node of the proof tree: a line of the outline.
''' </summary>
Public Class VisualProofNode
    Inherits TreeNodeItem

    ''' <summary>
    ''' Kept in step with the rows selected in the tree view.
    ''' </summary>
    Public Property Selected As Boolean

    Public Sub New(Optional label As String = "")
        SetLabel(label)
        ApplyIcon(IconKind.Unknown)
        Expanded = True
    End Sub

    Public ReadOnly Property Nodes As IEnumerable(Of VisualProofNode)
        Get
            Return Children.OfType(Of VisualProofNode)()
        End Get
    End Property

    ''' <summary>
    ''' This node's descendants, depth first; under a collapsed node only when all is set.
    ''' </summary>
    Public Function Descendants(all As Boolean) As List(Of VisualProofNode)
        Dim result As New List(Of VisualProofNode)
        For Each child In Nodes
            result.Add(child)
            If all OrElse child.Expanded Then result.AddRange(child.Descendants(all))
        Next
        Return result
    End Function
End Class

Public NotInheritable Class TreeItemExtensions
    ''' <summary>
    ''' The nodes shown in the given rows, rows counted over the nodes that the expanded nodes
    ''' under root show; rows past the end are skipped.
    ''' </summary>
    Public Shared Function GetSelectedVisualProofNodes(root As TreeNodeItem, rows As Integer(), shownOnly As Boolean) As ITreeItem()
        Dim shown = DirectCast(root, VisualProofNode).Descendants(Not shownOnly)
        Return rows.Where(Function(r) r >= 0 AndAlso r < shown.Count).Select(Function(r) DirectCast(shown(r), ITreeItem)).ToArray()
    End Function

    ''' <summary>
    ''' The first selected node under root, or Nothing.
    ''' </summary>
    Public Shared Function GetSelectedVisualProofNode(Of T As Class)(root As ITreeItem, shownOnly As Boolean) As T
        Return TryCast(DirectCast(root, VisualProofNode).Descendants(Not shownOnly).FirstOrDefault(Function(n) n.Selected), T)
    End Function
End Class

''' <summary>
''' The proof tree's presenter. The tree is the outline of the formula writer's input: a node for
''' each line that is not blank, its depth given by the line's indentation.
''' </summary>
Public Class HelpWindow
    Inherits EventRaiser

    Public Enum PresenterCommand
        Clear
        ShowNewRule
        ShowNewEmptyTree
        ShowNewHistory
        ShowNewTree
        SelectRows
    End Enum

    Public ReadOnly Property Model As New ProofModel

    Public Sub New(view As IView)
        MyBase.New(view)
    End Sub

    ''' <summary>
    ''' Builds the tree anew from the input and shows it.
    ''' </summary>
    Public Sub Reset()
        View.ProcessControllerMessage({PresenterCommand.ShowNewEmptyTree})
    End Sub

    Public Sub Refresh()
        View.ProcessControllerMessage({PresenterCommand.ShowNewHistory})
    End Sub

    Public Sub ExpandSelected(nodes As VisualProofNode())
        For Each node In nodes
            node.Expanded = True
        Next
        ShowKeepingSelection(nodes)
    End Sub

    Public Sub CollapseSelected(nodes As VisualProofNode())
        For Each node In nodes
            node.Expanded = False
        Next
        ShowKeepingSelection(nodes)
    End Sub

    ''' <summary>
    ''' Each node becomes the last child of the sibling before it.
    ''' A node under another of the nodes moves with that one.
    ''' </summary>
    Public Sub Indent(nodes As VisualProofNode())
        For Each node In nodes
            Dim siblings = DirectCast(node.Parent, TreeGridItem).Children
            Dim index = siblings.IndexOf(node)
            If index > 0 AndAlso Not nodes.Any(Function(n) n.Descendants(True).Contains(node)) Then
                Dim previous = DirectCast(siblings(index - 1), VisualProofNode)
                siblings.RemoveAt(index)
                previous.AddChild(node)
                previous.Expanded = True
            End If
        Next
        ShowKeepingSelection(nodes)
    End Sub

    ''' <summary>
    ''' Each node moves up a level, just after its parent; the last first, so siblings keep their order.
    ''' A node under another of the nodes moves with that one.
    ''' </summary>
    Public Sub Outdent(nodes As VisualProofNode())
        For Each node In nodes.Reverse()
            Dim parent = DirectCast(node.Parent, TreeGridItem)
            Dim grandParent = TryCast(parent.Parent, TreeGridItem)
            If grandParent IsNot Nothing AndAlso Not nodes.Any(Function(n) n.Descendants(True).Contains(node)) Then
                parent.Children.Remove(node)
                grandParent.Children.Insert(grandParent.Children.IndexOf(parent) + 1, node)
            End If
        Next
        ShowKeepingSelection(nodes)
    End Sub

    Public Sub MoveUp(nodes As VisualProofNode())
        For Each node In nodes
            MoveAmongSiblings(node, -1, nodes)
        Next
        ShowKeepingSelection(nodes)
    End Sub

    Public Sub MoveDown(nodes As VisualProofNode())
        For Each node In nodes.Reverse()
            MoveAmongSiblings(node, 1, nodes)
        Next
        ShowKeepingSelection(nodes)
    End Sub

    ''' <summary>
    ''' A node does not pass a selected sibling that could not move, so a selected block keeps its order.
    ''' </summary>
    Private Shared Sub MoveAmongSiblings(node As VisualProofNode, offset As Integer, nodes As VisualProofNode())
        Dim siblings = DirectCast(node.Parent, TreeGridItem).Children
        Dim index = siblings.IndexOf(node)
        If index + offset >= 0 AndAlso index + offset < siblings.Count AndAlso Not nodes.Contains(siblings(index + offset)) Then
            siblings.RemoveAt(index)
            siblings.Insert(index + offset, node)
        End If
    End Sub

    Public Sub DeleteSelected(nodes As VisualProofNode())
        For Each node In nodes
            DirectCast(node.Parent, TreeGridItem)?.Children.Remove(node)
        Next
        ShowKeepingSelection({})
    End Sub

    Public Sub MarkProved(nodes As VisualProofNode())
        Mark(nodes, IconKind.Green)
    End Sub

    Public Sub MarkUnproved(nodes As VisualProofNode())
        Mark(nodes, IconKind.Red)
    End Sub

    Public Sub MarkGoal(nodes As VisualProofNode())
        Mark(nodes, IconKind.Blue)
    End Sub

    ''' <summary>
    ''' Asks for the status, by the name of its mark, and gives it to the nodes.
    ''' </summary>
    Public Sub SetStatus(nodes As VisualProofNode())
        If nodes.Length = 0 Then Return
        Dim request As New InputRequest With {
            .Owner = View, .Title = "Status",
            .Message = "Status of the selected nodes (" & String.Join(", ", [Enum].GetNames(GetType(IconKind))) & "):",
            .DefaultText = nodes(0).GetIcon().ToString()}
        Dim answer = request.Ask()
        Dim kind As IconKind
        If answer.Response = InputRequest.ResponseKind.Ok AndAlso [Enum].TryParse(answer.ResponseText, True, kind) Then Mark(nodes, kind)
    End Sub

    Private Sub Mark(nodes As VisualProofNode(), kind As IconKind)
        For Each node As ITreeItem In nodes
            node.ApplyIcon(kind)
        Next
        ShowKeepingSelection(nodes)
    End Sub

    ''' <summary>
    ''' Shows the model's tree again with the given nodes selected.
    ''' </summary>
    Private Sub ShowKeepingSelection(nodes As VisualProofNode())
        Dim root = Model.GetRoot()
        View.ProcessControllerMessage({PresenterCommand.ShowNewTree, root})
        Dim shown = root.Descendants(False)
        View.ProcessControllerMessage({PresenterCommand.SelectRows, nodes.Select(Function(n) shown.IndexOf(n)).Where(Function(r) r >= 0).ToArray()})
    End Sub
End Class

''' <summary>
''' The tree that the proof tree shows.
''' </summary>
Public Class ProofModel
    Private current As VisualProofNode

    ''' <summary>
    ''' Builds the tree from the formula writer's input and makes it the current one.
    ''' </summary>
    Public Function GetTypeCalculusTerm() As VisualProofNode
        current = New VisualProofNode()
        Dim text = If(EventRaiser.GetInstance(Of EventArgsType)()?.InputEditor?.Text, String.Empty)
        Dim open As New Stack(Of (Indent As Integer, Node As VisualProofNode))
        For Each line In text.Split({ControlChars.CrLf, ControlChars.Lf, ControlChars.Cr}, StringSplitOptions.None)
            If line.Trim() = String.Empty Then Continue For
            Dim indent = line.Length - line.TrimStart().Length
            While open.Count > 0 AndAlso open.Peek().Indent >= indent
                open.Pop()
            End While
            Dim node As New VisualProofNode(line.Trim())
            If open.Count = 0 Then current.AddChild(node) Else open.Peek().Node.AddChild(node)
            open.Push((indent, node))
        Next
        Return current
    End Function

    Public Function GetCurrentProofNode() As VisualProofNode
        Return If(current, GetTypeCalculusTerm())
    End Function

    Public Function GetRoot() As VisualProofNode
        Return GetCurrentProofNode()
    End Function

    ''' <summary>
    ''' The tree as an outline: a line for each node, indented two spaces a level.
    ''' </summary>
    Public Function ExportText() As String
        Return String.Join(Environment.NewLine, GetRoot().Descendants(True).Select(Function(n) New String(" "c, 2 * Depth(n)) & n.GetLabel()))
    End Function

    Private Function Depth(node As VisualProofNode) As Integer
        Return If(node.Parent Is current OrElse node.Parent Is Nothing, 0, 1 + Depth(DirectCast(node.Parent, VisualProofNode)))
    End Function
End Class
End Namespace
