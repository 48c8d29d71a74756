Imports System.IO
Imports App
Imports App.Controls.EventArgsType
Imports App.Controls.FontSettings

Public Class FormulaWriterTests
    ''' <summary>
    ''' Shared by every test in the class; Form creates and shows it once.
    ''' </summary>
    Private Shared shownForm As FormFormulaWriter

    ' The registered formula writer, shown as the main form as the program runs it; never closed.
    Private Shared Function Form() As FormFormulaWriter
        If shownForm Is Nothing Then
            ' Reuses a formula writer already registered with ViewForm, as another test class may
            ' have made one; otherwise it creates a new one.
            shownForm = Run(Function() If(ViewForm.AllInstances().OfType(Of FormFormulaWriter)().FirstOrDefault(), New FormFormulaWriter()))
            Run(Sub()
                    Application.Instance.MainForm = shownForm
                    shownForm.Show()
                End Sub)
            Wait(500)
        End If
        Return shownForm
    End Function

    Private Shared Function Ed(name As String) As RichTextEditor
        ' Editor fields are named "Text_" followed by Input, Output or Result.
        Return FieldOf(Of RichTextEditor)(Form(), "Text_" & name)
    End Function

    Private Shared Function Current() As RichTextEditor
        Return Run(Function() Form().ViewModel.GetFocusedEditor())
    End Function

    Private Shared Sub Click(menu As String, entry As String)
        Dim f = Form()
        ' Menu captions are compared with "&" removed, but entry captions exactly, so entries such
        ' as "Open…" must keep their ellipsis character.
        Run(Sub() CType(f.Menu.Items.First(Function(i) i.Text.Replace("&", "") = menu), ButtonMenuItem).Items.First(Function(i) i.Text = entry).PerformClick())
    End Sub

    Private Shared Function TextOf(editor As RichTextEditor) As String
        Return Run(Function() editor.Text)
    End Function

    <Fact>
    Public Sub ToolbarWritesIntoTheCurrentEditorAndMenuOpensThePalette()
        Dim f = Form()
        Run(Sub()
                ' Buttons of the three toolbar rows. rows(2)(1), the second button of the last
                ' row, must write the Command8 text into the focused editor.
                Dim rows = {"Normalization", "Substitution", "Multi_Substitution"}.Select(Function(n) FieldOf(Of StackLayout)(f, "Row_ToolBars_" & n).Items.Select(Function(i) i.Control).OfType(Of StyledButton)().ToArray()).ToArray()
                Ed("Result").Text = ""
                f.ViewModel.SetFocusedEditor(Ed("Result"))
                rows(2)(1).PerformClick()
                Assert.Equal(CStr(KeyCommands.Command8()), Ed("Result").Text)
            End Sub)
        Click("Palette", "Open palette")
        Wait(300)
        Run(Sub()
                ' The exact-type filter skips PaletteWindow subclasses such as the test's
                ' RecordingPalette, so Single finds just the real palette.
                Dim palette = ViewForm.AllInstances().OfType(Of PaletteWindow)().Single(Function(v) v.GetType() Is GetType(PaletteWindow))
                Assert.True(palette.Visible)
                palette.HideForm()
            End Sub)
    End Sub

    <Fact>
    Public Sub FileOpenReadsTheChosenFileOnYesOnly()
        Dim path = IO.Path.GetTempFileName()
        File.WriteAllText(path, "from file")
        ' Both dialog replies are armed before the click. Only Yes replaces "before" with the
        ' file's text; No keeps it.
        For Each answer In {Gtk.ResponseType.No, Gtk.ResponseType.Yes}
            Run(Sub() Ed("Input").Text = "before")
            AnswerFileDialog(path)
            AnswerNextDialog(Of Gtk.MessageDialog)(answer)
            Click("File", "Open…")
            Wait(500)
            Assert.Equal(If(answer = Gtk.ResponseType.Yes, "from file", "before"), TextOf(Ed("Input")))
        Next
    End Sub

    <Fact>
    Public Sub FileSaveWritesTheInput()
        Dim dir = Directory.CreateTempSubdirectory().FullName
        Run(Sub() Ed("Input").Text = "to save")
        AnswerFileDialog(Path.Combine(dir, "saved.txt"))
        Click("File", "Save input…")
        Assert.Equal("to save", File.ReadAllText(Path.Combine(dir, "saved.txt")))
        Assert.True(SaveFailureIsReported(Sub() Click("File", "Save input…")))
    End Sub

    <Fact>
    Public Sub PasteIntoOutputAndResultReplacesMarkers()
        ' Pasting into output or result replaces marker 080 with 081 and 082 with 083. Pasting
        ' from an empty clipboard leaves the text as it was.
        Dim marked = $"a {EncodedStrings.DecodeString080} b {EncodedStrings.DecodeString082}"
        Dim expected = $"a {EncodedStrings.DecodeString081} b {EncodedStrings.DecodeString083}"
        For Each name In {"Output", "Result"}
            Run(Sub() Clipboard2.SetClipboardText(marked))
            Click("Paste", "Paste into " & name.ToLower())
            Assert.Equal(expected, TextOf(Ed(name)))
            Run(Sub()
                    Ed(name).Text = "kept"
                    Clipboard.Instance.Clear()
                End Sub)
            Click("Paste", "Paste into " & name.ToLower())
            Assert.Equal("kept", TextOf(Ed(name)))
        Next
    End Sub

    <Fact>
    Public Sub EditCommandsActOnTheFocusedEditor()
        Dim input = Ed("Input"), output = Ed("Output")
        Run(Sub()
                input.Text = "in"
                Form().ShowForm()
                output.Focus()
            End Sub)
        Wait(200)
        Run(Sub()
                output.Text = "abc def"
                Assert.Same(output, Current())
                output.SetSelection(0, 3)
                ' Trace on output: copy "abc"; cut leaves " def"; paste at 4 gives " defabc";
                ' deleting index 0 gives "defabc". "Undo in input" acts only on input, so output
                ' stays "defabc".
                Click("Edit", "Copy")
                Assert.Equal("abc", Clipboard2.GetClipboardText())
                Click("Edit", "Cut")
                output.SetSelection(4, 0)
                Click("Edit", "Paste")
                output.SetSelection(0, 1)
                Click("Edit", "Delete")
                Click("Edit", "Undo in input")
                Assert.Equal("defabc", output.Text)
                input.Focus()
            End Sub)
        Wait(300)
        Assert.Equal("in", TextOf(input))
        ' Two edits 600 ms apart become two history steps, so one undo shows "one" and a redo
        ' shows "two".
        For Each value In {"one", "two"}
            Run(Sub() input.Text = value)
            Wait(600)
        Next
        Click("Edit", "Undo in input")
        Wait(500)
        Assert.Equal("one", TextOf(input))
        Click("Edit", "Redo in input")
        Wait(500)
        Assert.Equal("two", TextOf(input))
    End Sub

    <Fact>
    Public Sub TextSizeStepsNeutralBiggerSmallerNeutral()
        Dim output = Ed("Output"), result = Ed("Result")
        ' Each click steps both editors from Neutral to Bigger to Smaller and back to Neutral; the
        ' test assumes they start Neutral.
        For Each mode In {EditorMode.Bigger, EditorMode.Smaller, EditorMode.Neutral}
            Click("Text", "Next text size of output and result")
            Run(Sub()
                    Assert.Equal(mode, output.GetTextSize())
                    Assert.Equal(mode, result.GetTextSize())
                End Sub)
        Next
    End Sub

    <Fact>
    Public Sub ExamplesFillTheInput()
        Dim examples = {Example1Lines(), Example2Lines(), Example3Lines()}
        ' Example i must fill the input with its lines joined by Environment.NewLine.
        For i = 1 To 3
            Click("Examples", $"Example {i} into input")
            Assert.Equal(String.Join(Environment.NewLine, examples(i - 1)), TextOf(Ed("Input")))
        Next
    End Sub

    <Fact>
    Public Sub HelpEntriesHandTheirAddressToTheLauncher()
        Dim log = Path.Combine(Directory.CreateTempSubdirectory().FullName, "open.log")
        ' The test relies on the launcher appending each address it receives to the file named by
        ' XDG_OPEN_LOG.
        Environment.SetEnvironmentVariable("XDG_OPEN_LOG", log)
        For Each entry In {"Help page", "Examples page", "Release notes page"}
            Click("Help", entry)
        Next
        ' Launches finish asynchronously, so this polls up to 50 × 100 ms = 5 s for three lines.
        ' Sorting before comparing makes launch order irrelevant.
        For i = 1 To 50
            If File.Exists(log) AndAlso File.ReadAllLines(log).Length = 3 Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.Equal({EncodedStrings.DecodeText080(), EncodedStrings.DecodeText081(), EncodedStrings.DecodeText082()}, File.ReadAllLines(log).Order())
    End Sub

    <Fact>
    Public Sub AboutShowsAppInfoThroughTheShowAboutMessage()
        Dim shown As String() = Nothing
        ' The callback copies four fields of the About dialog before it is closed.
        AnswerNextDialog(Of Gtk.AboutDialog)(Gtk.ResponseType.Close, Sub(d) shown = {d.Version, d.Comments, d.Copyright, d.Authors(0)})
        Click("About", "About…")
        Wait(800)
        Assert.Equal({AppInfo.Version, AppInfo.Description, AppInfo.Copyright, EncodedStrings.DecodeText083()}, shown)
    End Sub

    <Fact>
    Public Sub CommandLineFilesFillTheInputSkippingOnesThatCannotBeRead()
        Dim input = Ed("Input")
        Dim path = IO.Path.GetTempFileName()
        File.WriteAllLines(path, {"l1", "l2"})
        ' The missing file comes first and is skipped, so the input holds only "l1" and "l2"
        ' joined by a newline.
        Program.PostFiles({path & ".missing", path})
        Wait(300)
        Assert.Equal("l1" & Environment.NewLine & "l2", TextOf(input))
    End Sub

    <Fact>
    Public Sub CommandFunctionAnswersItsKindsOnly()
        Dim model = Form().ViewModel
        Run(Sub()
                ' GetCaption returns the caption, and InitNative and InitCursors return True. A
                ' value of an unrelated enum type throws ArgumentException.
                Assert.Equal(EncodedStrings.DecodeText079(), model.Raise(CommandKind.GetCaption, Nothing))
                Assert.Equal(True, model.Raise(CommandKind.InitNative, Nothing))
                Assert.Equal(True, model.Raise(CommandKind.InitCursors, Nothing))
                Assert.Throws(Of ArgumentException)(Function() model.Raise(EditorState.Example1, Nothing))
            End Sub)
    End Sub

    <Fact>
    Public Sub WindowMenuFollowsItsSetting()
        Dim f = Form()
        Dim window = FieldOf(Of MenuItem)(f, "MyWindow")
        ' The test shows and hides the first menu's GTK submenu before checking, so the menu
        ' reflects the current ShowWindowMenu value.
        Dim submenu = Run(Function() CType(CType(f.Menu.Items(0), SubMenuItem).ControlObject, Gtk.MenuItem).Submenu)
        Dim setting = ShowWindowMenu
        ' True is used twice to check the item is not added twice. When shown, the item is at 9 of
        ' 10; when hidden, it is absent (-1) of 9.
        For Each shown In {True, True, False}
            ShowWindowMenu = shown
            Run(Sub()
                    submenu.Show()
                    submenu.Hide()
                End Sub)
            Run(Sub() Assert.Equal(If(shown, {9, 10}, {-1, 9}), {f.Menu.Items.IndexOf(window), f.Menu.Items.Count}))
        Next
        ' Restores the shared setting for later tests.
        ShowWindowMenu = setting
    End Sub

    <Fact>
    Public Sub NotificationsAndRefreshActOnTheForm()
        Dim f = Form(), model = f.ViewModel
        Dim input = Ed("Input"), output = Ed("Output"), result = Ed("Result")
        ' Across the three rows in order, the button captions must be Command1 to Command8.
        Dim captions = {"Normalization", "Substitution", "Multi_Substitution"}.SelectMany(Function(n) Run(Function() FieldOf(Of StackLayout)(f, "Row_ToolBars_" & n).Items.Select(Function(i) CType(i.Control, StyledButton).GetCaption()).ToArray()))
        Assert.Equal({KeyCommands.Command1(), KeyCommands.Command2(), KeyCommands.Command3(), KeyCommands.Command4(),
                      KeyCommands.Command5(), KeyCommands.Command6(), KeyCommands.Command7(), KeyCommands.Command8()}, captions)
        Run(Sub() output.Focus())
        Wait(200)
        Run(Sub()
                ' After focus is moved to result, editing output's text or caret makes output the
                ' current editor again.
                model.SetFocusedEditor(result)
                output.Text = "changed"
                Assert.Same(output, Current())
                model.SetFocusedEditor(result)
                output.CaretIndex = 2
                Assert.Same(output, Current())
                ' Editing the input marks the title, so "t" becomes "t *".
                f.Title = "t"
                input.Text = "edited"
                Assert.Equal("t *", f.Title)
                model.SetFocusedEditor(result)
                ' After the refresh, result, the model's focused editor, must hold real keyboard
                ' focus.
                f.NotifyEditorRefreshed()
            End Sub)
        Wait(200)
        Assert.True(Run(Function() result.HasFocus))
    End Sub
End Class
