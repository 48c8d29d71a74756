Imports Eto.Drawing

Public Class EditorTests
    ''' <summary>
    ''' Invokes the control's non-public handler by name through CallPrivate, so tests drive key,
    ''' drag and focus handling without real input.
    ''' </summary>
    Private Shared Sub Raise(control As Control, name As String, e As EventArgs)
        CallPrivate(control, name, e)
    End Sub

    ''' <summary>
    ''' Each press carries Control and Shift together with the key, so only Ctrl+Shift shortcuts are
    ''' exercised.
    ''' </summary>
    Private Shared Sub Press(control As Control, key As Keys)
        Raise(control, "OnKeyDown", New KeyEventArgs(key Or Keys.Control Or Keys.Shift, KeyEventType.KeyDown))
    End Sub

    ''' <summary>
    ''' Mimics a drop. OnDragOver sets e.Effects first, and OnDragDrop runs only if that is not
    ''' None. The effect is returned so a test can tell whether the control accepted.
    ''' </summary>
    Private Shared Function Drop(control As Control, text As String) As DragEffects
        Dim e As New DragEventArgs(Nothing, New DataObject With {.Text = text}, DragEffects.All, PointF.Empty, Keys.None, MouseButtons.None)
        Raise(control, "OnDragOver", e)
        If e.Effects <> DragEffects.None Then Raise(control, "OnDragDrop", e)
        Return e.Effects
    End Function

    ''' <summary>The three editors in a shown window, as DialogParent.</summary>
    Private Shared Function ShownEditors() As DialogParent()
        ' Callers index this array, so the order matters: 0 is the RichTextEditor, 1 the
        ' EditorTextArea, 2 the SingleLineTextBox.
        Dim editors As DialogParent() = {New RichTextEditor(), New EditorTextArea(), New SingleLineTextBox()}
        ' Each editor is laid out through its host control, which for EditorTextArea is a framing
        ' Panel. The form is shown so handlers run on realized controls.
        Dim form As New Form With {.Content = New StackLayout(editors.Select(Function(d) New StackLayoutItem(CType(d.GetHostControl(), Control))).ToArray()), .ClientSize = New Size(300, 300)}
        form.Show()
        Return editors
    End Function

    <Fact>
    Public Sub CtrlShiftKeysInsertKeyCommandTexts()
        ' Digits 1 to 8 go to the three editors and F9 to F16 to the dialog's text box. In both
        ' sets, the nth key maps to the nth command text.
        Dim digits = {Keys.D1, Keys.D2, Keys.D3, Keys.D4, Keys.D5, Keys.D6, Keys.D7, Keys.D8}
        Dim fkeys = {Keys.F9, Keys.F10, Keys.F11, Keys.F12, Keys.F13, Keys.F14, Keys.F15, Keys.F16}
        Run(Sub()
                Dim box = FieldOf(Of TextBox)(New InputDialog(), "_textBox")
                ' One pass uses ordinary glyphs and one uses alternates; only the sixth and
                ' seventh texts change between them.
                For Each alternate In {False, True}
                    FontSettings.UseAlternateGlyphs = alternate
                    Dim texts = {KeyCommands.Command1(), KeyCommands.Command2(), KeyCommands.Command3(), KeyCommands.Command4(), KeyCommands.Command5(),
                                 If(alternate, KeyCommands.Command6Alternate(), KeyCommands.Command6()), If(alternate, KeyCommands.Command7Alternate(), KeyCommands.Command7()), KeyCommands.Command8()}.Select(Function(t) CStr(t)).ToArray()
                    For Each editor In ShownEditors()
                        editor.SetText("")
                        ' After eight presses each editor must hold the eight texts concatenated
                        ' in key order.
                        For Each key In digits : Press(CType(editor, Control), key) : Next
                        ' EditorTextArea chooses 6 and 7 by the platform test (FontSettings.IsWpf).
                        Assert.Equal(String.Concat(texts.Take(5)) & If(TypeOf editor Is EditorTextArea, CStr(KeyCommands.Command6()) & CStr(KeyCommands.Command7()), texts(5) & texts(6)) & texts(7), editor.GetText())
                    Next
                    ' The box belongs to the single InputDialog created before the loop, so it is
                    ' emptied before each pass.
                    box.Text = ""
                    For Each key In fkeys : Press(box, key) : Next
                    Assert.Equal(String.Concat(texts), box.Text)
                Next
                ' Restores the shared setting so later tests see ordinary glyphs.
                FontSettings.UseAlternateGlyphs = False
            End Sub)
    End Sub

    <Fact>
    Public Sub InputEditorHistoryStopsAtItsFirstAndLastState()
        ' The waits after showing, editing and each command let queued UI work finish before the
        ' text is read.
        Dim form = Run(Function() New FormFormulaWriter())
        Dim input = FieldOf(Of RichTextEditor)(form, "Text_Input")
        Run(Sub() form.Show())
        Wait(500)
        Run(Sub() input.SetText("one"))
        Wait(800)
        Dim states As New List(Of String)
        ' One edit followed by two undos and two redos. The extra step each way must leave the
        ' text unchanged, giving "", "", "one", "one".
        For Each command In {"UndoEdit", "UndoEdit", "RedoEdit", "RedoEdit"}
            Run(Sub() CallPrivate(form, command))
            Wait(300)
            states.Add(Run(Function() input.GetText()))
        Next
        Assert.Equal({"", "", "one", "one"}, states)
        Run(Sub() form.Visible = False)
    End Sub

    <Fact>
    Public Sub TextSizeStepsStayRelativeToTheFirstFont()
        Run(Sub()
                For Each editor In ShownEditors()
                    Dim control = CType(editor, CommonControl)
                    Dim size = control.Font.Size
                    ' Sizes are absolute from the first font, not cumulative. A 12-point font goes
                    ' 13, 13, 11, 12 for Plus1, Plus1, Minus1, Neutral.
                    For Each stepAndSize In {(FontSettings.EditorMode.Plus1, 1), (FontSettings.EditorMode.Plus1, 1), (FontSettings.EditorMode.Minus1, -1), (FontSettings.EditorMode.Neutral, 0)}
                        editor.SetTextSize(stepAndSize.Item1)
                        Assert.Equal(stepAndSize.Item1, editor.GetTextSize())
                        Assert.Equal(size + stepAndSize.Item2, control.Font.Size)
                    Next
                Next
            End Sub)
    End Sub

    <Fact>
    Public Sub SingleLineTextBoxKeepsOneLine()
        Run(Sub()
                Dim box = CType(ShownEditors()(2), SingleLineTextBox)
                ' marker is what the box writes in place of every line break.
                Dim marker = CStr(EncodedStrings.DecodeString083())
                box.WriteText("a" & Environment.NewLine & "b")
                Assert.Equal("a" & marker & "b", box.Text)
                Clipboard.Instance.Text = "c" & Environment.NewLine & "d"
                box.PasteSingleLine()
                Assert.Equal("a" & marker & "bc" & marker & "d", box.Text)
                box.Text = "x"
                ' InsertNewLine also writes the marker. So "x" becomes "x"+marker, and appending
                ' "y", newline, "z" adds "y"+marker+"z".
                box.InsertNewLine()
                box.AppendSingleLine("y" & Environment.NewLine & "z")
                Assert.Equal("x" & marker & "y" & marker & "z", box.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub EditorTextAreaClipboardPlatformTextAndFocusFrame()
        Run(Sub()
                Dim area = CType(ShownEditors()(1), EditorTextArea)
                ' The strings pair up: s(0) and s(2) on the clipboard come out as s(1) and s(3).
                ' InsertPlatformText then appends one more s(3).
                Dim s = {EncodedStrings.DecodeString080(), EncodedStrings.DecodeString081(), EncodedStrings.DecodeString082(), EncodedStrings.DecodeString083()}.Select(Function(x) CStr(x)).ToArray()
                Clipboard.Instance.Text = "<" & s(0) & "|" & s(2) & ">"
                area.ReplaceWithClipboard()
                area.InsertPlatformText()
                Assert.Equal("<" & s(1) & "|" & s(3) & ">" & s(3), area.GetText())
                ' The focus frame is the hosting Panel. Gaining focus paints it a 70% opaque blue;
                ' losing focus sets its alpha to 0.
                Dim frame = CType(area.GetHostControl(), Panel)
                Raise(area, "OnGotFocus", EventArgs.Empty)
                Assert.Equal(New Color(0.0F, 0.5F, 1.0F, 0.7F), frame.BackgroundColor)
                Raise(area, "OnLostFocus", EventArgs.Empty)
                Assert.Equal(0.0F, frame.BackgroundColor.A)
            End Sub)
    End Sub

    <Fact>
    Public Sub DropsAreTakenAsTheHandlersSay()
        Run(Sub()
                Dim editors = ShownEditors()
                ' The RichTextEditor refuses the drop at drag-over. The other two accept it as a
                ' copy, and their whole text becomes the dropped string.
                Assert.Equal(DragEffects.None, Drop(CType(editors(0), Control), "x"))
                For Each editor In editors.Skip(1)
                    Assert.Equal(DragEffects.Copy, Drop(CType(editor, Control), "dropped"))
                    Assert.Equal("dropped", editor.GetText())
                Next
            End Sub)
    End Sub

    <Fact>
    Public Sub RichTextEditorPicksAndResetsSelectionFontAndColour()
        Dim editor = Run(Function() CType(ShownEditors()(0), RichTextEditor))
        Run(Sub()
                editor.SetText("abcdef")
                editor.SetSelection(1, 3)
            End Sub)
        ' The reply is armed before the call that opens the dialog. The callback picks a 21-point
        ' font.
        AnswerNextDialog(Of Gtk.FontChooserDialog)(Gtk.ResponseType.Ok, Sub(d) d.Font = "DejaVu Serif Bold 21")
        Run(Sub() editor.PickFont())
        AnswerNextDialog(Of Gtk.ColorChooserDialog)(Gtk.ResponseType.Ok, Sub(d) d.Rgba = New Gdk.RGBA With {.Red = 1, .Alpha = 1})
        Run(Sub() editor.PickForegroundColor())
        Run(Sub()
                ' Picking font and colour must leave the 1..3 selection in place.
                Assert.Equal(New Range(Of Integer)(1, 3), editor.Selection)
                Assert.Equal(21.0F, editor.SelectionFont.Size)
                Assert.Equal(Colors.Red, editor.SelectionForeground)
                ' Resetting brings the selection back to the editor's own font size and text
                ' colour.
                editor.ResetFont()
                editor.ResetForegroundColor()
                Assert.Equal(editor.Font.Size, editor.SelectionFont.Size)
                Assert.Equal(editor.TextColor, editor.SelectionForeground)
            End Sub)
    End Sub

    <Fact>
    Public Sub AppendTextMovesTheCaretToTheEnd()
        Run(Sub()
                Dim editor = CType(ShownEditors()(0), RichTextEditor)
                ' A selection is set first to show that appending ignores it. The caret ends at 4,
                ' the end of "abcd", with nothing selected.
                editor.SetText("ab") : editor.SetSelection(0, 1)
                editor.AppendTextAsync("cd")
                Assert.Equal("abcd", editor.GetText())
                Assert.Equal(4, editor.CaretIndex)
                Assert.Equal(0, editor.Selection.Length())
            End Sub)
    End Sub
End Class
