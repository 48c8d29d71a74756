Imports Eto.Drawing
Imports Eto.Forms

Namespace App.Controls
Partial Public Class ProofTreeWindow
    ''' <summary>
    ''' The tree (a label column and an icon column) and the menus that call the window's methods;
    ''' the tree starts as the outline of the formula writer's input.
    ''' </summary>
    Private Sub InitializeComponents()
        treeGridView1 = New TreeGridView With {.AllowMultipleSelection = True}
        treeGridView1.Columns.Add(New GridColumn With {.HeaderText = "Node", .DataCell = New TextBoxCell(0), .Expand = True})
        treeGridView1.Columns.Add(New GridColumn With {.HeaderText = "Status", .DataCell = New ImageViewCell(1)})
        AddHandler treeGridView1.SelectedItemsChanged,
            Sub()
                Dim root = TryCast(treeGridView1.DataStore, VisualProofNode)
                If root Is Nothing Then Return
                Dim selected = treeGridView1.SelectedItems.ToList()
                For Each node In root.Descendants(True)
                    node.Selected = selected.Contains(node)
                Next
            End Sub
        Content = treeGridView1
        ClientSize = New Size(500, 450)

        Dim treeMenu As New ButtonMenuItem With {.Text = "&Tree"}
        treeMenu.Items.Add(New ButtonMenuItem(Sub() ExportToFile()) With {.Text = "Export outline…"})
        treeMenu.Items.Add(New ButtonMenuItem(Sub() Reset()) With {.Text = "Rebuild from input"})
        treeMenu.Items.Add(New ButtonMenuItem(Sub() Refresh()) With {.Text = "Redraw"})
        treeMenu.Items.Add(New ButtonMenuItem(Sub() OpenUrl()) With {.Text = "Open web page"})
        Dim nodeMenu As New ButtonMenuItem With {.Text = "&Node"}
        nodeMenu.Items.Add(New ButtonMenuItem(Sub() ExpandSelected()) With {.Text = "Expand"})
        nodeMenu.Items.Add(New ButtonMenuItem(Sub() CollapseSelected()) With {.Text = "Collapse"})
        nodeMenu.Items.Add(New ButtonMenuItem(Sub() Indent()) With {.Text = "Indent"})
        nodeMenu.Items.Add(New ButtonMenuItem(Sub() Outdent()) With {.Text = "Outdent"})
        nodeMenu.Items.Add(New ButtonMenuItem(Sub() MoveUp()) With {.Text = "Move up"})
        nodeMenu.Items.Add(New ButtonMenuItem(Sub() MoveDown()) With {.Text = "Move down"})
        nodeMenu.Items.Add(New ButtonMenuItem(Sub() DeleteSelected()) With {.Text = "Delete"})
        nodeMenu.Items.Add(New ButtonMenuItem(Sub() MarkProved()) With {.Text = "Mark proved"})
        nodeMenu.Items.Add(New ButtonMenuItem(Sub() MarkUnproved()) With {.Text = "Mark unproved"})
        nodeMenu.Items.Add(New ButtonMenuItem(Sub() MarkGoal()) With {.Text = "Mark goal"})
        nodeMenu.Items.Add(New ButtonMenuItem(Sub() SetStatus()) With {.Text = "Set status…"})
        Menu = New MenuBar(treeMenu, nodeMenu)

        presenter.Reset()
    End Sub

    ''' <summary>
    ''' Shows the tree under node; Nothing shows an empty tree.
    ''' </summary>
    Public Sub ExecuteAsync(node As VisualProofNode)
        ' Cleared through the grid's selection event first: a new DataStore drops the selection
        ' without that event, leaving the nodes' Selected flags and the grid's last rows stale.
        treeGridView1.UnselectAll()
        treeGridView1.DataStore = If(node, New VisualProofNode())
    End Sub

    Public Function GetSelectedVisualProofNodes() As VisualProofNode()
        Return GetSelectedItems().OfType(Of VisualProofNode)().ToArray()
    End Function
End Class
End Namespace
