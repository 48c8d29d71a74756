Imports Eto.Forms

Namespace App.Controls
''' <summary>
''' What the editors have in common, and the size of the window that holds them.
''' </summary>
Public Interface DialogParent
    Function GetHostControl() As Object
    Function GetText() As String
    Sub SetText(text As String)
    Function GetSelectedText() As String
    Function GetSelectionStart() As Integer
    Function GetTextSize() As FontSettings.EditorMode
    Sub SetTextSize(mode As FontSettings.EditorMode)
    Function GetIsWpfPlatform() As Object
    Sub InsertLineBreak()
    Sub WriteText(text As String)
    Sub SelectAllText()
    Sub AppendText(text As String)
    ReadOnly Property _UIC_Get_Window_Size_W As Integer
    ReadOnly Property _UIC_Get_Window_Size_H As Integer
    Sub _UIC_Resize_Window_Child(width As Integer, height As Integer)
    Sub _UIC_Resize_Window_Silent()
End Interface
End Namespace

Namespace LogicPaletStd
Public NotInheritable Class SmartWriter
    ''' <summary>
    ''' Writes text at the caret of a text box or text area, replacing the selection, and leaves
    ''' the caret after it.
    ''' </summary>
    Public Shared Sub SmartWrite(editor As Object, text As String)
        Dim start As Integer = editor.Selection.Start
        ' The length left without the selection: the editor may write other text than given
        ' (SingleLineTextBox turns line breaks into the marker), so the caret follows the growth.
        Dim rest As Integer = editor.Text.Length - editor.SelectedText.Length
        editor.SelectedText = text
        editor.CaretIndex = start + editor.Text.Length - rest
    End Sub
End Class

''' <summary>
''' A history of at most bound states, with a position that steps back and forward through it.
''' </summary>
Public Class BoundedHistory(Of T)
    Private ReadOnly items As New List(Of T)
    Private ReadOnly bound As Integer
    Private position As Integer = -1

    Public Sub New(bound As Integer)
        Me.bound = bound
    End Sub

    ''' <summary>
    ''' Adds a state after the current one; the states that were stepped back over are dropped.
    ''' </summary>
    Public Sub Push(item As T)
        items.RemoveRange(position + 1, items.Count - position - 1)
        items.Add(item)
        If items.Count > bound Then items.RemoveAt(0)
        position = items.Count - 1
    End Sub

    Public Function HasItems() As Boolean
        Return items.Count > 0
    End Function

    ''' <summary>
    ''' Steps back and gives the earlier state, or Nothing at the first one.
    ''' </summary>
    Public Function Newest() As T
        If position <= 0 Then Return Nothing
        position -= 1
        Return items(position)
    End Function

    ''' <summary>
    ''' Steps forward again and gives that state, or Nothing at the last one.
    ''' </summary>
    Public Function Oldest() As T
        If position >= items.Count - 1 Then Return Nothing
        position += 1
        Return items(position)
    End Function
End Class
End Namespace
