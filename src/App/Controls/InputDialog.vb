' A modal single-field text entry dialog that answers InputRequest events. The shared constructor
' subscribes to InputRequest.DialogDisplayRequested, so calling the empty EmptyHook is enough to
' run it and register the handler. ShowInputDialog builds a dialog, copies the request's message,
' title and default text into it, places the caret through a one-shot timer, and shows it modally.
' Accepting, cancelling or closing writes the outcome into the response object taken from the
' request.
Imports Eto.Drawing
Imports Eto.Forms
Imports SeldeBex
Namespace App.Controls
Partial Public Class InputDialog
    Inherits Dialog

    Private _textBox As TextBox
    Private _messageLabel As Label

    Shared Sub New()
        AddHandler InputRequest.DialogDisplayRequested, Sub(sender As Object, request As InputRequest)
                                                            ShowInputDialog(request)
                                                        End Sub
    End Sub

    Friend Shared Sub EmptyHook()
    End Sub

    ''' <summary>
    ''' Replaces the selection with the given text and puts the caret just after it. Example: with
    ''' the selection starting at 3, inserting "ab" leaves the caret at 5 with the empty range
    ''' (5,4). Nothing does nothing.
    ''' </summary>
    Private Sub InsertText(character As String)
        If character IsNot Nothing Then
            Dim loc = _textBox.Selection.Start
            _textBox.SelectedText = character
            _textBox.Selection = New Range(Of Integer)(loc + character.Length, loc + character.Length - 1)
        End If
    End Sub

    ''' <summary>
    ''' The message row stretches, the text box and buttons keep their natural size, and the
    ''' trailing Nothing takes up the leftover width in the button row.
    ''' </summary>
    Private Sub BuildLayout()
        If Platform.IsMac Then
            Me.Menu = New MenuBar()
        End If
        Dim mainMenu = New DynamicLayout()

        With mainMenu
            .BeginVertical(padding:=New Padding(10, 10), spacing:=New Size(0, 10), xscale:=True, yscale:=True)
            .AddRow(_messageLabel)
            .EndVertical()
            .BeginVertical(padding:=New Padding(10, 10), spacing:=New Size(0, 10), xscale:=False, yscale:=False)
            .AddRow(_textBox)
            .EndVertical()
            .BeginVertical(padding:=New Padding(10, 10), spacing:=New Size(10, 10), xscale:=False, yscale:=False)
            .AddRow(_okButton, _cancelButton, Nothing)
            .EndVertical()
        End With
        Me.Content = mainMenu
    End Sub

    ''' <summary>
    ''' The response is set before Close, so MarkClosed, which only fills an unset response, leaves
    ''' it as Ok.
    ''' </summary>
    Private Sub AcceptInput()
        _response.ResponseText = _textBox.Text.Trim()
        _response.Response = InputRequest.ResponseKind.Ok

        Me.Close()

    End Sub

    Private Sub CancelInput()
        _response.Response = InputRequest.ResponseKind.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' A null owner, or one that is not a Window, leaves the dialog without a parent. A failed cast
    ''' is caught.
    ''' </summary>
    Private Shared Sub ShowInputDialog(request As InputRequest)
        Dim parent As Window = Nothing
        Try
            parent = DirectCast(request.Owner, Window)
        Catch ex As Exception
            parent = Nothing
        End Try

        Dim dialog = New InputDialog() With {
            ._response = request.Response
        }

        dialog.Owner = parent
        dialog._messageLabel.Text = request.Message
        MvvcBindings.InvokeNativeSub(dialog._textBox, DirectCast(EncodedStrings.DecodeString093(), String), New Object() {dialog._messageLabel.Text})

        dialog.Title = request.Title
        If MessageDisplayBridge.NeedsTitleSuffix() Then
            dialog.Title &= DirectCast(EncodedStrings.DecodeString101(), String)
        End If
        dialog._textBox.Text = request.DefaultText
        dialog._messageLabel.Tag = dialog._textBox
        ' The wide layout is used only off GTK, when the default text is longer than 63 characters
        ' and a parent exists. The dialog then takes the parent's width.
        If Not dialog.Platform.IsGtk AndAlso request.DefaultText.Length > 63 AndAlso parent IsNot Nothing Then
            dialog.Width = parent.Width
            dialog._messageLabel.Style = DirectCast(EncodedStrings.DecodeText217(), String)
            dialog.Style = DirectCast(EncodedStrings.DecodeText218(), String)
        Else
            dialog._messageLabel.Style = DirectCast(EncodedStrings.DecodeText219(), String)
            dialog.Style = DirectCast(EncodedStrings.DecodeText220(), String)
        End If
        ' A caret index beyond the text or below zero falls back to the end of the default text.
        ' For "abc" with index 7, it becomes 3.
        Dim caretPosition As Integer? = request.CaretIndex
        If caretPosition.HasValue Then
            If caretPosition.Value > dialog._textBox.Text.Length OrElse request.CaretIndex.Value < 0 Then
                caretPosition = request.DefaultText.Length
            End If
        End If
        ' With no caret index, the comparison yields Nothing and counts as false, so nothing is
        ' appended. When text is appended, the caret still goes to the original length, before the
        ' appended part.
        Dim atEnd = caretPosition = request.DefaultText.Length
        If atEnd Then
            dialog._textBox.Text &= DirectCast(EncodedStrings.DecodeString083(), String)
        End If
        ' ShowModal blocks until the dialog closes, so the caret is placed by a timer started
        ' beforehand. The timer stops itself on its first tick.
        Dim caretTimer = New UITimer()
        caretTimer.Interval = 0.05
        AddHandler caretTimer.Elapsed, Sub()
                                           If caretPosition.HasValue Then
                                               dialog._textBox.CaretIndex = caretPosition.Value
                                           End If
                                           If caretPosition.HasValue Then
                                               ' An end one less than the start is an empty range: the caret, no selection.
                                               dialog._textBox.Selection = New Range(Of Integer)(caretPosition.Value, caretPosition.Value - 1)
                                           End If

                                           caretTimer.Stop()
                                       End Sub
        caretTimer.Start()
        dialog.ShowModal()
    End Sub

    ''' <summary>
    ''' Records Closed only when Ok or Cancel has not already been recorded.
    ''' </summary>
    Private Sub MarkClosed()
        If Not _response.Response.HasValue Then
            _response.Response = InputRequest.ResponseKind.Closed
        End If
    End Sub

    ''' <summary>
    ''' Ctrl+Shift+F9 through F16 each insert a string from KeyCommands at the caret. F14 and F15
    ''' switch to the alternate variant when FontSettings.UseAlternateGlyphs is true.
    ''' </summary>
    Private Sub OnTextBoxKeyDown(sender As Object, e As KeyEventArgs)
        If e.IsKeyDown(Keys.F9, Keys.Control Or Keys.Shift) Then InsertText(CStr(KeyCommands.Command1(Nothing)))
        If e.IsKeyDown(Keys.F10, Keys.Control Or Keys.Shift) Then InsertText(CStr(KeyCommands.Command2(Nothing)))
        If e.IsKeyDown(Keys.F11, Keys.Control Or Keys.Shift) Then InsertText(CStr(KeyCommands.Command3(Nothing)))
        If e.IsKeyDown(Keys.F12, Keys.Control Or Keys.Shift) Then InsertText(CStr(KeyCommands.Command4(Nothing)))
        If e.IsKeyDown(Keys.F13, Keys.Control Or Keys.Shift) Then InsertText(CStr(KeyCommands.Command5(Nothing)))
        If e.IsKeyDown(Keys.F14, Keys.Control Or Keys.Shift) Then InsertText(CStr(If(FontSettings.UseAlternateGlyphs(), KeyCommands.Command6Alternate(Nothing), KeyCommands.Command6(Nothing))))
        If e.IsKeyDown(Keys.F15, Keys.Control Or Keys.Shift) Then InsertText(CStr(If(FontSettings.UseAlternateGlyphs(), KeyCommands.Command7Alternate(Nothing), KeyCommands.Command7(Nothing))))
        If e.IsKeyDown(Keys.F16, Keys.Control Or Keys.Shift) Then InsertText(CStr(KeyCommands.Command8(Nothing)))
    End Sub

    ''' <summary>
    ''' Any incoming text containing Environment.NewLine is cancelled and inserted again with every
    ''' such sequence replaced. A lone line feed on a platform whose NewLine is two characters does
    ''' not match.
    ''' </summary>
    Private Sub OnTextBoxTextChanging(sender As Object, e As TextChangingEventArgs)
        If e.Text.Contains(Environment.NewLine) Then
            e.Cancel = True
            InsertText(e.Text.Replace(Environment.NewLine, DirectCast(EncodedStrings.DecodeString083(), String)))
        End If
    End Sub

End Class
End Namespace
