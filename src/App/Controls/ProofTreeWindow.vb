Imports Eto.Drawing
Imports Eto.Forms

Namespace App.Controls
Partial Public Class ProofTreeWindow
	Inherits ViewForm
	
	<Binding> Public presenter As HelpWindow
	
	'The tree grid; its Expanded and Collapsed events are handled
	Private WithEvents treeGridView1 As TreeGridView
	
	'Declare the presenter
	Private Sub InitializePresenter()
		' The presenter is created with this view.
		presenter = New HelpWindow(Me)
	End Sub
	
	Public Sub New ()
		' This constructor does initializations which must take place always
		' The order of the calls to Initialize<XXX> is not meaningful.
		' In each initialization method the required content of this class is initialized,
		' depending on the structure of the GUI. E.g. for Eto menus and toolbars different initialization methods shall be called
		InitializePresenter() 'the view's presenter shall be initialized
		InitializeComponents() 'the components are defined, and most of the content is and their layout is made 
		Me.Title = DirectCast(EncodedStrings.DecodeString233(), String)
		Me.Style = DirectCast(EncodedStrings.DecodeString234(), String) 'enables skinning
		treeGridView1.Focus
		
	End Sub
	
	''' <summary>
	''' Sets the focus on the tree
	''' </summary>
	''' <remarks></remarks>
	Public sub FocusTree()
		treeGridView1.Focus()
	End Sub
	
	#Region "Tree methods"
	
	Public Sub ClearSelection()
		treeGridView1.UnselectAll()
	End Sub
	
	Public Sub SelectRows(rws as integer()) 'Select all leafs in the tree that were selected in the graphview
		' The old selection is cleared first, so afterwards only the given rows are selected.
		treeGridView1.UnselectAll()
		For Each rw as integer In rws
			' A row number the grid rejects is skipped, and the remaining rows are still selected.
			Try
				treeGridView1.SelectRow(rw)
			Catch
			End Try
		Next
	End Sub
	
	Public Function GetSelectedItems() As TreeNodeItem()
		' The row numbers are copied before the lookup, so the array stays fixed even if the
		' selection changes afterwards.
		Dim rws As Integer() = treeGridView1.SelectedRows.ToArray  'get selected rows from the grid
		Dim ruls() As ITreeItem
		Try
			' If the lookup throws, an empty array is returned rather than Nothing, so callers can
			' always loop over the result.
			ruls = TreeItemExtensions.GetSelectedVisualProofNodes(DirectCast(treeGridView1.DataStore, TreeNodeItem), rws, true)
		Catch e As Exception
			Return (new List(Of TreeNodeItem)).ToArray
		End Try
		Dim rulls As New List(Of TreeNodeItem)
		For Each rul As ITreeItem In ruls
			try
				' Null entries are skipped, and any entry that fails the cast is dropped by the
				' empty Catch, so the result only holds TreeNodeItem instances.
				If rul IsNot nothing Then
					rulls.Add(DirectCast(rul, TreeNodeItem))
				End If
			Catch e as Exception
				
			End try
		Next
			
		Return rulls.ToArray
	End Function
	
	<Obsolete("Is not used anymore, but works well. Instead method GetSelectedVisualProofNodes() is used", false)> _
	Public Function GetSelectedItemsByRowSelect() As TreeNodeItem()
		Dim Colls As New List(Of TreeNodeItem)
		Dim rws As Integer() = treeGridView1.SelectedRows.ToArray  'get selected rows from the grid
		For Each rw As Integer In rws 'for every row-number
			' Each row is selected on its own so that SelectedItem returns exactly that row's
			' item; the row numbers were captured first because this loop replaces the selection.
			treeGridView1.UnselectAll()
			treeGridView1.SelectRow(rw)
			Dim VPN As TreeNodeItem = Nothing
			Try
				VPN = DirectCast(treeGridView1.SelectedItem, TreeNodeItem)
			Catch e As Exception
				VPN= Nothing
			End Try
			If Not VPN Is Nothing
				Colls.Add(VPN)
			End If
		Next
		' This puts back every originally selected row, since the loop above leaves only the last
		' row selected.
		For Each rw As Integer In rws 'reset selection to original
			treeGridView1.SelectRow(rw)
		Next
		
		Return Colls.ToArray
	End Function
	
	#end Region
	
	
	#Region "document-methods"
	'		execute Save
	Public Sub ExportToFile()
		Dim sfd As New SaveFileDialog()
		sfd.Title = DirectCast(EncodedStrings.DecodeString162(), String)
		Dim filt=new FileFilter(DirectCast(EncodedStrings.DecodeString045(), String), New String() {DirectCast(EncodedStrings.DecodeString046(), String)})
		If Me.Platform.IsGtk Then
			filt.Name = DirectCast(EncodedStrings.DecodeString047(), String)
		End If
		sfd.Filters.Add(filt)
		sfd.CurrentFilter=filt
		' Nothing is written when the dialog is cancelled, and a failed write is reported under
		' the dialog's title.
		If DialogResult.Ok = sfd.ShowDialog(Me) Then
			Try
				System.IO.File.WriteAllText(sfd.FileName, presenter.Model.ExportText())
			Catch ex As Exception
				FileDialogService.ShowMessage(Me, ex.Message, sfd.Title, FileDialogService.FileDialogMode.Ok, FileDialogService.FileFilterKind.Error, Nothing)
				Return
			End Try
		End If
	End Sub
	
	Public Sub Reset()
		presenter.Reset()
	End Sub
	Public Sub ExpandSelected()
		presenter.ExpandSelected(GetSelectedVisualProofNodes())
	End Sub
	Public Sub CollapseSelected()
		presenter.CollapseSelected(GetSelectedVisualProofNodes())
	End Sub
	Public Sub Indent()
		presenter.Indent(GetSelectedVisualProofNodes())
	End Sub
	Public Sub Outdent()
		presenter.Outdent(GetSelectedVisualProofNodes())
	End Sub
	Public Sub MoveUp()
		presenter.MoveUp(GetSelectedVisualProofNodes())
	End Sub
	Public Sub MoveDown()
		presenter.MoveDown(GetSelectedVisualProofNodes())
	End Sub
	Public Sub DeleteSelected()
		presenter.DeleteSelected(GetSelectedVisualProofNodes())
	End Sub
	Public Sub MarkProved()
		presenter.MarkProved(GetSelectedVisualProofNodes())
	End Sub
	Public Sub MarkUnproved()
		presenter.MarkUnproved(GetSelectedVisualProofNodes())
	End Sub
	Public Sub MarkGoal()
		presenter.MarkGoal(GetSelectedVisualProofNodes())
	End Sub
	Public Sub SetStatus()
		presenter.SetStatus(GetSelectedVisualProofNodes())
	End Sub
	Public Sub Refresh()
		presenter.Refresh()
	End Sub
	Public Function FindSelectedItem() as TreeNodeItem
		' The selection is looked up from the model's root, not from the grid's DataStore.
		Return TreeItemExtensions.GetSelectedVisualProofNode(Of TreeNodeItem)(presenter.Model.GetRoot(), true)
	End Function
	Public Sub OpenUrl()
		HelpLauncher.Open(DirectCast(EncodedStrings.DecodeString161(), String))
	End Sub
	Public Sub NotifyStateChanged()
		EventRaiser.Raise(Of EventArgsType)(New Object() {EventArgsType.StatusKind.StateChanged, Me})
	End Sub
	
	#END Region
	
	''' <summary>
	''' Handles the IView demands
	''' What to do when sent a command?
	''' </summary>
	''' <param name="args"></param>
	''' <remarks></remarks>
	#Disable Warning BC42105 ' Function doesn't return a value on all code paths
	Public Overrides Sub ProcessControllerMessage(args as Object())
		' A call with no arguments, or whose first argument is not a PresenterCommand, is ignored
		' without even setting the focus.
		If args.Count <> 0 AndAlso TypeOf args(0) Is HelpWindow.PresenterCommand Then
			Select Case DirectCast(args(0), HelpWindow.PresenterCommand)
				Case HelpWindow.PresenterCommand.Clear
					FocusTree																			'first set focus
				Case HelpWindow.PresenterCommand.ShowNewRule
					FocusTree																			'first set focus
					ExecuteAsync(Nothing)
				Case HelpWindow.PresenterCommand.ShowNewEmptyTree
					FocusTree																			'first set focus
					ExecuteAsync(presenter.Model.GetTypeCalculusTerm())
				Case HelpWindow.PresenterCommand.ShowNewHistory
					FocusTree																			'first set focus
					ExecuteAsync(presenter.Model.GetCurrentProofNode())
				Case HelpWindow.PresenterCommand.ShowNewTree
					FocusTree																			'first set focus
					' The second argument is used only when it is a VisualProofNode; otherwise
					' ExecuteAsync is called with Nothing.
					If args.Count > 1 AndAlso TypeOf args(1) Is VisualProofNode Then
						ExecuteAsync(CType(args(1), VisualProofNode))
					Else
						ExecuteAsync(Nothing)
					End If
				Case HelpWindow.PresenterCommand.SelectRows
					FocusTree																			'first set focus
					' Without an Integer() as the second argument, this command only sets the
					' focus.
					If args.Count > 1 AndAlso TypeOf args(1) Is Integer() Then
						SelectRows(CType(args(1), Integer()))
					End If
				Case Else
					FocusTree
			End Select
		End If
	End Sub
	#Enable Warning BC42105 ' Function doesn't return a value on all code paths
	''' <summary>
	''' Handles the IView events
	''' What to do when sent an event to return?
	''' </summary>
	''' <param name="command"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Overrides Function ExecuteCommand(ByVal command As [Enum], ByVal args() As Object) As Object
		' This always returns Nothing, whatever the event or arguments.
		Return Nothing
	End Function
	
End Class

End Namespace
