' Extends the Eto rich text area with per-platform behaviour and exposes it through the
' DialogParent interface. The constructor wires drag, text-change and Ctrl+Shift+digit handlers.
' setupchangehandlers then keeps a history of clipboard snapshots: each TextChanged reads a
' payload through ReadClipboardAsync and pushes it into _clipboard. On WPF, Ctrl+Z and Ctrl+Y put
' the newest or oldest snapshot back into the text through TryInsertBytesAsync. The shared
' _internalingest flag keeps those insertions from being recorded as new snapshots. Many
' operations use MvvcBindings native calls rather than Eto members, with the choice made per
' platform.
Imports Eto.Drawing
Imports Eto.Forms

Imports LogicPaletStd
Imports SeldeBex

Namespace App.Controls
Partial Public Class RichTextEditor : Inherits RichTextArea : Implements DialogParent

    Public Sub New()
        ' Drops are allowed in general, but on Gtk the DragOver handler below sets the effect to
        ' None, so the control refuses them there.
        AllowDrop = True

        If Platform.IsGtk Then
            AddHandler DragOver, Sub(sender, e)
                                     e.Effects = DragEffects.None
                                 End Sub
        End If

        ' This runs before the platform TextChanged handlers are added, and .NET events call
        ' handlers in subscription order, so RefreshHistory runs before onchanged and
        ' onselectionchanged.
        setupchangehandlers()

        If Platform.IsWpf Then
            AddHandler TextChanged, Sub()
                                        onchanged()    'ensuring Text property is updated for MVVC binding
                                    End Sub
        End If

        ' On Gtk every text change also issues the native call that onselectionchanged makes.
        ' AppendTextAsync repeats that call after a delay.
        If Platform.IsGtk Then
            AddHandler TextChanged, Sub()
                                        onselectionchanged()
                                    End Sub
        End If

        ' Each Ctrl+Shift+digit from 1 to 8 inserts the CStr of a KeyCommands result at the caret.
        ' The checks are separate Ifs, but one key event can match only one digit.
        AddHandler KeyDown, Sub(sender, e)
                                If e.IsKeyDown(Keys.D1, Keys.Control Or Keys.Shift) Then InsertText(CStr(KeyCommands.Command1()))
                                If e.IsKeyDown(Keys.D2, Keys.Control Or Keys.Shift) Then InsertText(CStr(KeyCommands.Command2()))
                                If e.IsKeyDown(Keys.D3, Keys.Control Or Keys.Shift) Then InsertText(CStr(KeyCommands.Command3()))
                                If e.IsKeyDown(Keys.D4, Keys.Control Or Keys.Shift) Then InsertText(CStr(KeyCommands.Command4()))
                                If e.IsKeyDown(Keys.D5, Keys.Control Or Keys.Shift) Then InsertText(CStr(KeyCommands.Command5()))
                                ' Digits 6 and 7 use the Alternate variant whenever
                                ' FontSettings.UseAlternateGlyphs returns True.
                                If e.IsKeyDown(Keys.D6, Keys.Control Or Keys.Shift) Then InsertText(CStr(If(FontSettings.UseAlternateGlyphs(), KeyCommands.Command6Alternate(), KeyCommands.Command6())))
                                If e.IsKeyDown(Keys.D7, Keys.Control Or Keys.Shift) Then InsertText(CStr(If(FontSettings.UseAlternateGlyphs(), KeyCommands.Command7Alternate(), KeyCommands.Command7())))
                                If e.IsKeyDown(Keys.D8, Keys.Control Or Keys.Shift) Then InsertText(CStr(KeyCommands.Command8()))
                            End Sub
    End Sub

    ''' <summary>
    ''' Snapshot of the three values that ReadClipboardAsync returns: bytes, an integer position and
    ''' a tag. They are later passed back unchanged to TryInsertBytesAsync.
    ''' </summary>
    Private Class ClipboardItem
        Public Content As Byte()
        Public Position As Integer
        Public Tag As Object

        Shared Async Function ReadPayloadAsync(editor As RichTextEditor) As Task(Of ClipboardItem)
            Dim cb As New ClipboardItem
            ' The 50 ms delay puts the read after the handler that triggered it has returned.
            Await Task.Delay(50)
            Dim contents = Await editor.ReadClipboardAsync()
            ' A failed read still yields an item, with Content left as Nothing. The paste methods
            ' skip such items.
            If contents Is Nothing Then Return cb
            cb.Content = contents.Item1
            cb.Position = contents.Item2
            cb.Tag = contents.Item3
            Return cb
        End Function
    End Class
    ''' <summary>
    ''' History of snapshots, constructed with 1000 as its argument.
    ''' </summary>
    Private _clipboard As New BoundedHistory(Of ClipboardItem)(1000)
    ''' <summary>
    ''' Set while a history paste is in progress, so that RefreshHistory ignores the TextChanged
    ''' events the paste causes.
    ''' </summary>
    Private _internalingest As Boolean = False

    Private Shadows Sub setupchangehandlers()
        AddHandler TextChanged, Sub()
                                    RefreshHistory()
                                End Sub
        If Platform.IsWpf Then
            AddHandler KeyDown, Sub(sender, e)
                                    ' On WPF, Ctrl+Z and Ctrl+Y are taken over. Setting e.Handled
                                    ' keeps default handling from seeing them, and they reinsert
                                    ' the newest or oldest snapshot instead.
                                    If e.KeyData = (Keys.Control Or Keys.Z) Then
                                        PasteNewestImageAsync()
                                        e.Handled = True
                                    ElseIf e.KeyData = (Keys.Control Or Keys.Y) Then
                                        PasteOldestImageAsync()
                                        e.Handled = True
                                    End If
                                End Sub
        End If

        AddHandler Shown, Sub()
                              RecordInitialState()
                          End Sub
    End Sub

    ''' <summary>
    ''' This is an Async Sub, so callers do not wait for the push. The flag is checked only on
    ''' entry, before the read's 50 ms delay.
    ''' </summary>
    Private Async Sub RefreshHistory()
        If _internalingest Then Exit Sub
        _clipboard.Push(Await ClipboardItem.ReadPayloadAsync(Me))
    End Sub

    Private Sub onchanged()
        MvvcBindings.InvokeNativeSub(Me, EncodedStrings.DecodeString086())
    End Sub

    Private Sub onselectionchanged()
        MvvcBindings.InvokeNativeSub(Me, EncodedStrings.DecodeString005())
    End Sub

    Private Async Sub RecordInitialState()
        ' Waits 100 ms after Shown and then pushes only if the history is still empty, so a
        ' snapshot already recorded by TextChanged takes precedence.
        Await Task.Delay(100)
        If Not _clipboard.HasItems() Then
            _clipboard.Push(Await ClipboardItem.ReadPayloadAsync(Me))
        End If
        MvvcBindings.InvokeNativeSub(Me, EncodedStrings.DecodeString008())
    End Sub

    ''' <summary>
    ''' Returns the control itself as the host for DialogParent callers.
    ''' </summary>
    Public Function GetSelfObject() As Object Implements DialogParent.GetHostControl
        Return Me
    End Function

    'handling Text property 
    Public Function GetText() As String Implements DialogParent.GetText
        ' Nothing becomes an empty string here, while SetText rejects Nothing with
        ' ArgumentNullException.
        Return If(Text, String.Empty)
    End Function
    Public Sub SetText(value As String) Implements DialogParent.SetText
        If value Is Nothing Then Throw New ArgumentNullException
        Text = value
    End Sub

    Public Function GetSelectedText() As String Implements DialogParent.GetSelectedText
        Return If(SelectedText, String.Empty)
    End Function

    Public Function GetSelectionStart() As Integer Implements DialogParent.GetSelectionStart
        Return Selection.Start
    End Function

    'new variables to handle size-based paragraph formatting
    Private _sizeadjust As FontSettings.EditorMode = 0
    Private _referencefont As Font = Nothing

    Public Function GetTextSize() As FontSettings.EditorMode Implements DialogParent.GetTextSize
        Return _sizeadjust
    End Function

    Public Sub SetTextSize(sizeadjust As FontSettings.EditorMode) Implements DialogParent.SetTextSize
        _sizeadjust = sizeadjust
        ' The reference font is captured on the first call only, so adjustments do not build on
        ' each other. For example, with a 12 pt reference, Plus1 gives 13, a second Plus1 still
        ' gives 13, and Minus1 gives 11.
        If _referencefont Is Nothing Then _referencefont = New Font(Font.Family, Font.Size)
        Select Case sizeadjust
            Case FontSettings.EditorMode.Neutral : Font = New Font(_referencefont.Typeface, _referencefont.Size)
            Case FontSettings.EditorMode.Plus1 : Font = New Font(_referencefont.Typeface, _referencefont.Size + 1)
            Case FontSettings.EditorMode.Minus1 : Font = New Font(_referencefont.Typeface, _referencefont.Size - 1)
            ' Any other mode value falls back to the reference size.
            Case Else : Font = New Font(_referencefont.Typeface, _referencefont.Size)
        End Select
    End Sub

    Private Function GetHasFocus() As Boolean
        Return HasFocus
    End Function

    Public Function GetIsWpfPlatform() As Object Implements DialogParent.GetIsWpfPlatform
        Return Platform.IsWpf
    End Function

    Public Sub InsertLineBreak() Implements DialogParent.InsertLineBreak
        ' WPF inserts its line break through a native call, while the other platforms insert
        ' Environment.NewLine.
        If Platform.IsWpf Then
            MvvcBindings.InvokeNativeSub(Me, EncodedStrings.DecodeString092())
        Else
            InsertText(Environment.NewLine)
        End If
        ' On Mac an extra native call follows the insertion, as in WriteText.
        If Platform.IsMac Then 'fix broken handling by Eto Macintosh cocoa renderer version
            MvvcBindings.InvokeNativeSub(Me, EncodedStrings.DecodeString084())
        End If
    End Sub

    Public Sub FocusEditor()
        Focus()
    End Sub

    Public Sub RequestCopy()
        MvvcBindings.InvokeNativeSub(Me, EncodedStrings.DecodeString091())
    End Sub

    Public Sub RequestCut()
        MvvcBindings.InvokeNativeSub(Me, EncodedStrings.DecodeString090())
    End Sub

    Public Sub RequestPaste()
        MvvcBindings.InvokeNativeSub(Me, EncodedStrings.DecodeString089())
    End Sub

    Public Sub WriteText(text As String) Implements DialogParent.WriteText
        ' Non-WPF platforms write through SmartWriter, while WPF passes the text as an argument to
        ' a native call.
        If Not Platform.IsWpf Then
            SmartWriter.SmartWrite(Me, text)
        Else
            MvvcBindings.InvokeNativeSub(Me, EncodedStrings.DecodeString088(), text)
        End If
        If Platform.IsMac Then 'fix broken handling by Eto Macintosh cocoa renderer version
            MvvcBindings.InvokeNativeSub(Me, EncodedStrings.DecodeString084())
        End If
    End Sub

    Public Async Function TryInsertBytesAsync(pseed() As Byte, Optional byterangestart As Integer? = Nothing, Optional obj As Object = Nothing) As Task(Of Boolean)
        ' The native call gets 200 along with the bytes, the optional position and the tag. The
        ' first returned element is read as the result.
        Dim contents As List(Of Object) = Await MvvcBindings.InvokeNativeFunctionAsync(Me, EncodedStrings.DecodeString007(), 200, pseed, byterangestart, obj)
        Dim contentsunpacked As Boolean
        ' Assigning Nothing to a Boolean gives False, so a missing or non-Boolean result is
        ' reported as failure.
        If contents Is Nothing OrElse contents.Count < 1 OrElse (Not TypeOf contents.Item(0) Is Boolean) Then
            contentsunpacked = Nothing
        Else
            contentsunpacked = DirectCast(contents.Item(0), Boolean)
        End If
        Return contentsunpacked
    End Function

    Public Async Function ReadClipboardAsync() As Task(Of Tuple(Of Byte(), Integer, Object))
        Dim contents As List(Of Object) = Await MvvcBindings.InvokeNativeFunctionAsync(Me, EncodedStrings.DecodeString006(), 200)
        Dim contentsunpacked As Tuple(Of Byte(), Integer, Object)    'Byte(), Integer, Object
        ' A result needs at least three elements, with a Byte() first and an Integer second. The
        ' third may be anything, including Nothing. Any other shape returns Nothing, which
        ' ReadPayloadAsync turns into an empty item.
        If contents Is Nothing OrElse contents.Count < 3 OrElse (Not TypeOf contents.Item(0) Is Byte()) OrElse
            (Not TypeOf contents.Item(1) Is Integer) Then
            contentsunpacked = Nothing
        Else
            contentsunpacked = New Tuple(Of Byte(), Integer, Object)(DirectCast(contents.Item(0), Byte()), DirectCast(contents.Item(1), Integer), contents.Item(2))
        End If
        Return contentsunpacked
    End Function

    Public Async Sub PasteNewestImageAsync()
        ' The flag is set before the insertion, so its TextChanged is not pushed back into the
        ' history. Exceptions are swallowed, so the flag is always cleared afterwards, but any
        ' TextChanged raised during the await is also ignored.
        _internalingest = True
        Try
            Dim item As ClipboardItem = _clipboard.Newest()
            If item?.Content IsNot Nothing Then
                Await TryInsertBytesAsync(item.Content, item.Position, item.Tag)
            End If
        Catch ex As Exception
        End Try
        _internalingest = False
    End Sub

    Public Async Sub PasteOldestImageAsync()
        ' Same as PasteNewestImageAsync, but uses the oldest snapshot.
        _internalingest = True
        Try
            Dim item As ClipboardItem = _clipboard.Oldest()
            If item?.Content IsNot Nothing Then
                Await TryInsertBytesAsync(item.Content, item.Position, item.Tag)
            End If
        Catch ex As Exception
        End Try
        _internalingest = False
    End Sub

    Public Sub PickForegroundColor()
        Dim dlg As New ColorDialog With {
            .Color = SelectionForeground
        }
        ' The colour is applied only when the dialog returns Ok. On Gtk the change is then
        ' recorded by an explicit RefreshHistory call.
        If dlg.ShowDialog(Me) = DialogResult.Ok Then
            SelectionForeground = dlg.Color
            If Platform.IsGtk Then RefreshHistory()
        End If
    End Sub

    Public Sub PickFont()
        ' The selection is captured before the dialog opens so it can be restored afterwards.
        Dim savedSelection = Selection
        Dim dlg As New FontDialog()
        If SelectionFont IsNot Nothing Then dlg.Font = SelectionFont
        Dim dr = dlg.ShowDialog(Me)
        If dr = DialogResult.Ok Then
            If Platform.IsGtk Then Me.Selection = savedSelection  'the Selection property is lost after a certain amount of time if passed to dialogbox on Gtk
            If Not dlg.Font Is Nothing Then SelectionFont = dlg.Font
            If Platform.IsGtk Then RefreshHistory()
        ElseIf dr = DialogResult.None Then
            AddHandler dlg.FontChanged, Sub()
                                            If dlg.Font Is Nothing Then Exit Sub
                                            SelectionFont = dlg.Font
                                            If Platform.IsMac Then RefreshHistory()  'Mac broken refresh routine
                                        End Sub
        End If
    End Sub

    Public Sub ResetForegroundColor()
        ' Resets to the control's TextColor. On Gtk and Mac the change is recorded explicitly.
        SelectionForeground = Me.TextColor
        If Platform.IsGtk OrElse Platform.IsMac Then
            RefreshHistory()
        End If
    End Sub
    Public Sub ResetFont()
        ' Uses the control's current Font, which SetTextSize may have changed, so the reset
        ' follows the active size mode.
        SelectionFont = Font
        If Platform.IsGtk OrElse Platform.IsMac Then
            RefreshHistory()
        End If
    End Sub

    Public Sub SelectAllText() Implements DialogParent.SelectAllText
        MyBase.SelectAll()
    End Sub

    Public Async Sub AppendTextAsync(text As String) Implements DialogParent.AppendText
        Append(text, True)
        ' Places a zero-length selection at Integer.MaxValue, beyond any real text length, so the
        ' caret goes after the appended text.
        SetSelection(Integer.MaxValue, 0)
        If Platform.IsGtk Then
            ' On Gtk, waits 200 ms and then makes the same native call as onselectionchanged.
            Await Task.Delay(200)
            MvvcBindings.InvokeNativeSub(Me, EncodedStrings.DecodeString005())
        End If
    End Sub

End Class
End Namespace
