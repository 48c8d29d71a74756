Imports Eto.Forms

Namespace App.Controls
Partial Public Class InputDialog
    ''' <summary>
    ''' Button fields share the dialog's lifetime; the constructor creates them, then wires them as
    ''' the default and abort buttons and to their Click handlers.
    ''' </summary>
    Private _okButton As Button
    Private _cancelButton As Button
    Private _response As InputRequest.InputResponse

    Public Sub New()
        _textBox = New TextBox()
        _messageLabel = New Label()
        _okButton = New Button With {.Text = "OK"}
        _cancelButton = New Button With {.Text = "Cancel"}
        ' Setting DefaultButton and AbortButton lets Enter and Escape act as OK and Cancel, so
        ' every way out of the dialog reaches AcceptInput, CancelInput or the Closed handler.
        DefaultButton = _okButton
        AbortButton = _cancelButton
        BuildLayout()
        AddHandler _okButton.Click, Sub() AcceptInput()
        AddHandler _cancelButton.Click, Sub() CancelInput()
        AddHandler Closed, Sub() MarkClosed()
        AddHandler _textBox.KeyDown, AddressOf OnTextBoxKeyDown
        AddHandler _textBox.TextChanging, AddressOf OnTextBoxTextChanging
    End Sub
End Class
End Namespace
