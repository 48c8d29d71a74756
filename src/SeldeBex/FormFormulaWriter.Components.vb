Imports Eto.Drawing
Imports Eto.Forms
Imports App.Controls
Imports LogicPalet

Namespace SeldeBex
Partial Public Class FormFormulaWriter
    <Binding> Public ViewModel As EventArgsType

    Private Sub InitializeComponent()
        Text_Output = New RichTextEditor With {.Wrap = False}
        Text_Result = New RichTextEditor With {.Wrap = False}
        Row_ToolBars_Normalization = ShortcutRow(1, 3)
        Row_ToolBars_Substitution = ShortcutRow(4, 6)
        Row_ToolBars_Multi_Substitution = ShortcutRow(7, 8)

        Content = New TableLayout(Row_ToolBars_Normalization, Row_ToolBars_Substitution, Row_ToolBars_Multi_Substitution,
                                  New TableRow(Text_Input) With {.ScaleHeight = True},
                                  New TableRow(Text_Output) With {.ScaleHeight = True},
                                  New TableRow(Text_Result) With {.ScaleHeight = True}) With {.Padding = 5, .Spacing = New Size(5, 5)}
        ClientSize = New Size(900, 650)

        Dim fileMenu As New SubMenuItem With {.Text = "&File"}
        fileMenu.Items.Add(New ButtonMenuItem(Sub() OpenFileAsync()) With {.Text = "Open…"})
        fileMenu.Items.Add(New ButtonMenuItem(Sub() SaveFile()) With {.Text = "Save input…"})
        Dim editMenu As New SubMenuItem With {.Text = "&Edit"}
        editMenu.Items.Add(New ButtonMenuItem(Sub() CopySelection()) With {.Text = "Copy"})
        editMenu.Items.Add(New ButtonMenuItem(Sub() CutSelection()) With {.Text = "Cut"})
        editMenu.Items.Add(New ButtonMenuItem(Sub() PasteIntoFormula()) With {.Text = "Paste"})
        editMenu.Items.Add(New ButtonMenuItem(Sub() DeleteFromFormula()) With {.Text = "Delete"})
        editMenu.Items.Add(New ButtonMenuItem(Sub() UndoEdit()) With {.Text = "Undo in input"})
        editMenu.Items.Add(New ButtonMenuItem(Sub() RedoEdit()) With {.Text = "Redo in input"})
        Dim pasteMenu As New SubMenuItem With {.Text = "&Paste"}
        pasteMenu.Items.Add(New ButtonMenuItem(Sub() PasteIntoOutput()) With {.Text = "Paste into output"})
        pasteMenu.Items.Add(New ButtonMenuItem(Sub() PasteIntoResult()) With {.Text = "Paste into result"})
        Dim textMenu As New SubMenuItem With {.Text = "&Text"}
        textMenu.Items.Add(New ButtonMenuItem(Sub() CycleEditorMode()) With {.Text = "Next text size of output and result"})
        Dim examplesMenu As New SubMenuItem With {.Text = "E&xamples"}
        examplesMenu.Items.Add(New ButtonMenuItem(Sub() ApplyEditorState(FontSettings.EditorState.Example1)) With {.Text = "Example 1 into input"})
        examplesMenu.Items.Add(New ButtonMenuItem(Sub() ApplyEditorState(FontSettings.EditorState.Example2)) With {.Text = "Example 2 into input"})
        examplesMenu.Items.Add(New ButtonMenuItem(Sub() ApplyEditorState(FontSettings.EditorState.Example3)) With {.Text = "Example 3 into input"})
        Dim paletteMenu As New SubMenuItem With {.Text = "Pa&lette"}
        paletteMenu.Items.Add(New ButtonMenuItem(Sub() PostControllerMessage(Of VoltageDisplayModel)()) With {.Text = "Open palette"})
        Dim helpMenu As New SubMenuItem With {.Text = "&Help"}
        helpMenu.Items.Add(New ButtonMenuItem(Sub() OpenHelpPage()) With {.Text = "Help page"})
        helpMenu.Items.Add(New ButtonMenuItem(Sub() OpenExamplesPage()) With {.Text = "Examples page"})
        helpMenu.Items.Add(New ButtonMenuItem(Sub() OpenReleaseNotesPage()) With {.Text = "Release notes page"})
        Dim aboutMenu As New SubMenuItem With {.Text = "&About"}
        aboutMenu.Items.Add(New ButtonMenuItem(Sub() EventRaiser.Post(Of EventArgsType)({EventArgsType.StatusKind.ShowAbout, Me})) With {.Text = "About…"})
        Menu = New MenuBar(fileMenu, editMenu, pasteMenu, textMenu, examplesMenu, New ActionMenu(), paletteMenu, helpMenu, aboutMenu)

        Dim windowMenu As New SubMenuItem With {.Text = "&Window"}
        windowMenu.Items.Add(New ButtonMenuItem(Sub() PostControllerMessage(Of EventArgsType)()) With {.Text = "Formula writer"})
        windowMenu.Items.Add(New ButtonMenuItem(Sub() PostControllerMessage(Of VoltageDisplayModel)()) With {.Text = "Palette"})
        windowMenu.Items.Add(New ButtonMenuItem(Sub() PostControllerMessage(Of HelpWindow)()) With {.Text = "Proof tree"})
        MyWindow = windowMenu
        For Each item In Menu.Items.OfType(Of SubMenuItem)()
            AddHandler item.Opening, Sub() Main_DropDown_Opening()
        Next

        AddHandler Text_Output.DragDrop, AddressOf ShortCut_DragDrop
        AddHandler Text_Result.DragDrop, AddressOf Output_DragDrop
        For Each editor In {Text_Input, Text_Output, Text_Result}
            AddHandler editor.TextChanged, Sub() NotifyEditorChanged()
            AddHandler editor.SelectionChanged, Sub() NotifySelectionChanged()
            AddHandler editor.CaretIndexChanged, Sub() NotifyCursorMoved()
        Next
        AddHandler Text_Input.TextChanged, Sub() NotifyEditorEdited()
        AddHandler Text_Input.TextChanged, Sub() NotifyDirtyChanged()
        AddHandler Text_Input.LostFocus, Sub() NotifyEditorValidated()
        AddHandler Shown, Sub() NotifyEditorRefreshed()
    End Sub

    ''' <summary>
    ''' A row of buttons that write the shortcut texts first to last into the focused editor.
    ''' </summary>
    Private Function ShortcutRow(first As Integer, last As Integer) As StackLayout
        Dim row As New StackLayout With {.Orientation = Orientation.Horizontal, .Spacing = 5}
        For number = first To last
            ' VB lambdas share the For variable, so without this copy every button would see its
            ' final value, last + 1; for example, ShortcutRow(1, 3) would make all three buttons
            ' write shortcut 4.
            Dim shortcut = number
            ' The target editor is looked up at click time, so the text goes to whichever editor
            ' has focus when the button is pressed.
            row.Items.Add(New StyledButton(Sub() MyViewModel.GetFocusedEditor().WriteText(ShortcutText(shortcut))))
        Next
        Return row
    End Function

    ''' <summary>
    ''' The text of Ctrl+Shift+number; 6 and 7 follow the alternate-glyph setting.
    ''' </summary>
    Private Shared Function ShortcutText(number As Integer) As String
        ' Case Else serves 8 and any other number; the rows only ask for 1 to 8.
        Select Case number
            Case 1 : Return CStr(KeyCommands.Command1())
            Case 2 : Return CStr(KeyCommands.Command2())
            Case 3 : Return CStr(KeyCommands.Command3())
            Case 4 : Return CStr(KeyCommands.Command4())
            Case 5 : Return CStr(KeyCommands.Command5())
            ' The alternate-glyph setting is read on every call, so captions refreshed later and
            ' text written on click both follow its current value.
            Case 6 : Return CStr(If(FontSettings.UseAlternateGlyphs(), KeyCommands.Command6Alternate(), KeyCommands.Command6()))
            Case 7 : Return CStr(If(FontSettings.UseAlternateGlyphs(), KeyCommands.Command7Alternate(), KeyCommands.Command7()))
            Case Else : Return CStr(KeyCommands.Command8())
        End Select
    End Function

    ''' <summary>
    ''' Brings the toolbar captions up to date.
    ''' </summary>
    Public Sub RefreshAsync(focusInput As Boolean)
        ' Index i maps to shortcuts 1 to 3 and 4 to 6 here, and to 7 and 8 below, matching the
        ' ranges given to ShortcutRow.
        For i = 0 To 2
            Row_Normalization(i).SetCaption(ShortcutText(i + 1))
            Row_Substitution(i).SetCaption(ShortcutText(i + 4))
        Next
        For i = 0 To 1
            Row_Multi_Substitution(i).SetCaption(ShortcutText(i + 7))
        Next
    End Sub

    Public Sub SetInputLines(lines As String())
        ' Lines are joined with the platform newline; an empty array leaves the input empty.
        Text_Input.Text = String.Join(Environment.NewLine, lines)
    End Sub
End Class
End Namespace
