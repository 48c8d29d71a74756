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
    Public __n3fa3454d96333fde8d620741 As RichTextEditor
    ''' <summary>
    ''' The output editor.
    ''' </summary>
    Public __nfeded4beb3111c85686fc794 As RichTextEditor
    ''' <summary>
    ''' The result editor.
    ''' </summary>
    Public __n63c094373a4b57e1d7c51a7a As RichTextEditor

    Private focusedEditor As RichTextEditor

    Public Sub New(view As IView)
        MyBase.New(view)
    End Sub

    ''' <summary>
    ''' Sets the editor that the edit commands act on.
    ''' </summary>
    Public Sub __na55547628cbe661056833dd1(editor As RichTextEditor)
        focusedEditor = editor
    End Sub

    Public Function __n8e420e6f1e821cf567e2ab18() As RichTextEditor
        Return focusedEditor
    End Function

    ' The example lines are hidden data, like EncodedStrings.
    Public Shared Function __n7572920c2479d86b55ed3d99() As String()
        Return {"hidden:__n7572920c2479d86b55ed3d99"}
    End Function
    Public Shared Function __n7b3b5ae16aef469d9bbc1dc3() As String()
        Return {"hidden:__n7b3b5ae16aef469d9bbc1dc3"}
    End Function
    Public Shared Function __n2c5e31faaa6afefc38aeb875() As String()
        Return {"hidden:__n2c5e31faaa6afefc38aeb875"}
    End Function

    ''' <summary>
    ''' An editor changed: the editor that has focus becomes the one the commands act on.
    ''' </summary>
    Public Sub l()
        For Each editor In {__n3fa3454d96333fde8d620741, __nfeded4beb3111c85686fc794, __n63c094373a4b57e1d7c51a7a}
            If editor IsNot Nothing AndAlso editor.HasFocus Then focusedEditor = editor
        Next
    End Sub

    ''' <summary>
    ''' The caret moved: it moves in the editor the user is in, which becomes the current one.
    ''' </summary>
    Public Sub m()
        l()
    End Sub

    ''' <summary>
    ''' The input was edited: the views bound to this model are told its state changed.
    ''' </summary>
    Public Sub __nabb8f7029e6b0e7b85ee39d5()
        Post(Of EventArgsType)({StatusKind.StateChanged, View})
    End Sub

    ''' <summary>
    ''' The editors were refreshed: the current editor takes the keyboard focus.
    ''' </summary>
    Public Sub __n55112ca377cb9d32aedcf686()
        focusedEditor?.Focus()
    End Sub

    ''' <summary>
    ''' An editor was left: once the focus has moved on, the editor that has it becomes current.
    ''' </summary>
    Public Sub __n73ca9c97d3f5b0ce42b8737e()
        Eto.Forms.Application.Instance.AsyncInvoke(AddressOf l)
    End Sub

    ''' <summary>
    ''' The input changed since the window opened: the view's title shows a marker.
    ''' </summary>
    Public Sub __nb9c4f48a0403f59578945494()
        Dim form = TryCast(View, Eto.Forms.Window)
        If form IsNot Nothing AndAlso Not form.Title.EndsWith(" *") Then form.Title &= " *"
    End Sub
End Class
End Namespace
