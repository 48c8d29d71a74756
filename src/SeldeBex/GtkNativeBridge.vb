Imports System.Text
Imports Eto.Forms
Imports App.Controls
Imports LogicPaletStd

Namespace SeldeBex
''' <summary>
''' The GTK side of MvvcBindings' native calls: serves the editors' clipboard requests and the
''' state reads and writes of their history. Other names are left to the platforms that have them.
''' </summary>
Public NotInheritable Class GtkNativeBridge
    ''' <summary>
    ''' Subscribes both handlers to MvvcBindings' shared events. Program calls this only on GTK, and
    ''' only after MvvcBindings.Initialize.
    ''' </summary>
    Public Shared Sub Attach()
        AddHandler MvvcBindings.InvocationOfNativeSubRequested, AddressOf OnSubRequested
        AddHandler MvvcBindings.InvocationOfNativeFunctionRequested, AddressOf OnFunctionRequested
    End Sub

    ''' <summary>
    ''' p(0) holds the operation name. Senders that are not a TextArea are ignored, and a name
    ''' matching none of the four branches has no effect here.
    ''' </summary>
    Private Shared Sub OnSubRequested(sender As Object, p As Object())
        Dim editor = TryCast(sender, TextArea)
        If editor Is Nothing Then Return
        Dim name = CStr(p(0))
        If name = CStr(EncodedStrings.DecodeString091()) Then
            Clipboard2.SetClipboardText(editor.SelectedText)
        ElseIf name = CStr(EncodedStrings.DecodeString090()) Then
            ' Puts the selection on the clipboard and then clears it, so the selected text moves
            ' out of the editor.
            Clipboard2.SetClipboardText(editor.SelectedText)
            editor.SelectedText = String.Empty
        ElseIf name = CStr(EncodedStrings.DecodeString089()) Then
            Dim text = Clipboard2.GetClipboardText()
            ' A Nothing from the clipboard leaves the editor untouched.
            If text IsNot Nothing Then SmartWriter.SmartWrite(editor, text)
        ElseIf name = CStr(EncodedStrings.DecodeString087()) Then
            editor.SelectedText = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' The answer goes into the list passed in p(1). Setting p(0) to Nothing marks the request as
    ''' handled, and the raiser sees both changes through the shared array.
    ''' </summary>
    Private Shared Sub OnFunctionRequested(sender As Object, p As Object())
        Dim editor = TryCast(sender, TextArea)
        If editor Is Nothing Then Return
        Dim name = CStr(p(0))
        Dim answer = DirectCast(p(1), List(Of Object))
        If name = CStr(EncodedStrings.DecodeString006()) Then
            ' Three entries in this order: the text as UTF-8 bytes (a Nothing text gives empty
            ' bytes), the caret index, then Nothing.
            answer.AddRange({Encoding.UTF8.GetBytes(If(editor.Text, String.Empty)), editor.CaretIndex, Nothing})
            p(0) = Nothing
        ElseIf name = CStr(EncodedStrings.DecodeString007()) Then
            editor.Text = Encoding.UTF8.GetString(DirectCast(p(2), Byte()))
            ' The caret is clamped to the new length, so caret 10 on a 4-character text becomes 4.
            ' A Nothing in p(3) leaves the caret alone.
            If p(3) IsNot Nothing Then editor.CaretIndex = Math.Min(CInt(p(3)), editor.Text.Length)
            answer.Add(True)
            p(0) = Nothing
        End If
    End Sub
End Class
End Namespace
