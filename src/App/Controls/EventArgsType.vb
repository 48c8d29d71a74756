Namespace App.Controls
''' <summary>
''' The formula writer's view model: its three editors, the one that has focus, and the notices
''' that the form's editors send.
''' </summary>
Public Class EventArgsType
    Inherits EventRaiser

    Public Enum StatusKind
        CopyText
        ShowAbout
        OpenFiles
        StateChanged
        ShowOptions
    End Enum

    Public Enum CommandKind
        GetCaption
        InitNative
        InitCursors
        Initialize
    End Enum

    ''' <summary>
    ''' The input editor.
    ''' </summary>
    Public InputEditor As RichTextEditor
    ''' <summary>
    ''' The output editor.
    ''' </summary>
    Public OutputEditor As RichTextEditor
    ''' <summary>
    ''' The result editor.
    ''' </summary>
    Public ResultEditor As RichTextEditor

    Private focusedEditor As RichTextEditor

    Public Sub New(view As IView)
        MyBase.New(view)
    End Sub

    ''' <summary>
    ''' Sets the editor that the edit commands act on.
    ''' </summary>
    Public Sub SetFocusedEditor(editor As RichTextEditor)
        focusedEditor = editor
    End Sub

    Public Function GetFocusedEditor() As RichTextEditor
        Return focusedEditor
    End Function

    ' The example lines are hidden data, like EncodedStrings.
    Public Shared Function Example1Lines() As String()
        Return {"hidden:Example1Lines"}
    End Function
    Public Shared Function Example2Lines() As String()
        Return {"hidden:Example2Lines"}
    End Function
    Public Shared Function Example3Lines() As String()
        Return {"hidden:Example3Lines"}
    End Function

    ''' <summary>
    ''' An editor changed: the editor that has focus becomes the one the commands act on.
    ''' </summary>
    Public Sub OnEditorChanged()
        For Each editor In {InputEditor, OutputEditor, ResultEditor}
            If editor IsNot Nothing AndAlso editor.HasFocus Then focusedEditor = editor
        Next
    End Sub

    ''' <summary>
    ''' The caret moved: it moves in the editor the user is in, which becomes the current one.
    ''' </summary>
    Public Sub OnCursorMoved()
        OnEditorChanged()
    End Sub

    ''' <summary>
    ''' The input was edited: the views bound to this model are told its state changed.
    ''' </summary>
    Public Sub OnEditorEdited()
        Post(Of EventArgsType)({StatusKind.StateChanged, View})
    End Sub

    ''' <summary>
    ''' The editors were refreshed: the current editor takes the keyboard focus.
    ''' </summary>
    Public Sub OnEditorRefreshed()
        focusedEditor?.Focus()
    End Sub

    ''' <summary>
    ''' An editor was left: once the focus has moved on, the editor that has it becomes current.
    ''' </summary>
    Public Sub OnEditorValidated()
        Eto.Forms.Application.Instance.AsyncInvoke(AddressOf OnEditorChanged)
    End Sub

    ''' <summary>
    ''' The input changed since the window opened: the view's title shows a marker.
    ''' </summary>
    Public Sub OnDirtyChanged()
        Dim form = TryCast(View, Eto.Forms.Window)
        If form IsNot Nothing AndAlso Not form.Title.EndsWith(" *") Then form.Title &= " *"
    End Sub
End Class
End Namespace
