' An Eto TextArea subclass that serves as the editor behind the DialogParent interface. Callers
' use it to read and replace text, query the selection, switch size modes and insert text. On
' non-WPF platforms the control sits inside a padded panel, and GetHostControl returns that panel,
' whose background turns translucent blue while the editor has focus. The constructor wires the
' change handlers, drag-drop on GTK only, the focus colouring and Ctrl+Shift+1 to 8 insertion
' shortcuts. Font sizes are always computed from the first captured font, so repeated mode changes
' do not add up.
Imports Eto.Forms
Imports Eto.Drawing
Imports LogicPaletStd
Imports SeldeBex

Namespace App.Controls
Partial Public Class EditorTextArea
    Inherits TextArea
    Implements DialogParent

    ''' <summary>
    ''' Setting Content to Me makes this panel the control's parent. The 1-pixel padding leaves a
    ''' frame where the focus colour shows, and the starting alpha of 0 keeps that frame invisible.
    ''' </summary>
    Private WrapPanel As Panel = New Panel With {.BackgroundColor = New Color(1.0F, 1.0F, 1.0F, 0.0F), .Content = Me, .Padding = New Padding(1, 1, 1, 1)}
    ''' <summary>
    ''' Filled on the first SetFontSize call and never replaced afterwards, so every size mode is
    ''' measured against the same original font.
    ''' </summary>
    Private BaseFont As Font = Nothing
    ''' <summary>
    ''' Only records the last mode passed in; the initial value does not change the font until
    ''' SetFontSize runs.
    ''' </summary>
    Private FontMode As FontSettings.EditorMode = FontSettings.EditorMode.StartGr

    Public Sub New()
        MyBase.New()
        Wrap = False
        ' Runs with a decoded string before any event handler is attached.
        MvvcBindings.InvokeNativeSub(Me, DirectCast(EncodedStrings.DecodeString085(), String))
        AddHandler MyBase.TextChanged, AddressOf TxtChan
        AddHandler MyBase.SelectionChanged, Sub() CaretSelChg()

        If MyBase.Platform.IsGtk Then
            AllowDrop = True
            ' Drops are refused while the editor itself has focus and offered as copies otherwise.
            AddHandler MyBase.DragOver, Sub(sender As Object, e As DragEventArgs)
                                            If Me.HasFocus Then
                                                e.Effects = DragEffects.None
                                            Else
                                                e.Effects = DragEffects.Copy
                                            End If
                                        End Sub
            AddHandler MyBase.DragDrop, AddressOf HandleDrop
        End If

        ' WPF gets neither focus handler because on WPF the panel is never handed out as host, so
        ' its colour would not be seen.
        If MyBase.Platform.IsWpf = False Then AddHandler MyBase.LostFocus, AddressOf ResetFocusColor

        If MyBase.Platform.IsWpf = False Then AddHandler MyBase.GotFocus, AddressOf ShowFocusColor

        ' Each IsKeyDown check requires both Control and Shift together with the digit key, and
        ' the checks are independent of one another.
        AddHandler MyBase.KeyDown, Sub(sender As Object, e As KeyEventArgs)
                                       If e.IsKeyDown(Keys.D1, Keys.Control Or Keys.Shift) Then
                                           InsertText(CStr(KeyCommands.Command1()))
                                       End If
                                       If e.IsKeyDown(Keys.D2, Keys.Control Or Keys.Shift) Then
                                           InsertText(CStr(KeyCommands.Command2()))
                                       End If
                                       If e.IsKeyDown(Keys.D3, Keys.Control Or Keys.Shift) Then
                                           InsertText(CStr(KeyCommands.Command3()))
                                       End If
                                       If e.IsKeyDown(Keys.D4, Keys.Control Or Keys.Shift) Then
                                           InsertText(CStr(KeyCommands.Command4()))
                                       End If
                                       If e.IsKeyDown(Keys.D5, Keys.Control Or Keys.Shift) Then
                                           InsertText(CStr(KeyCommands.Command5()))
                                       End If
                                       If e.IsKeyDown(Keys.D6, Keys.Control Or Keys.Shift) Then
                                           ' For keys 6 and 7, the Alternate command is used when
                                           ' FontSettings.IsWpf() is true.
                                           InsertText(CStr(If(FontSettings.IsWpf(), KeyCommands.Command6Alternate(), KeyCommands.Command6())))
                                       End If
                                       If e.IsKeyDown(Keys.D7, Keys.Control Or Keys.Shift) Then
                                           InsertText(CStr(If(FontSettings.IsWpf(), KeyCommands.Command7Alternate(), KeyCommands.Command7())))
                                       End If
                                       If e.IsKeyDown(Keys.D8, Keys.Control Or Keys.Shift) Then
                                           InsertText(CStr(KeyCommands.Command8()))
                                       End If
                                   End Sub
    End Sub

    Public Function GetHostControl() As Object Implements DialogParent.GetHostControl
        If MyBase.Platform.IsWpf Then Return Me Else Return WrapPanel
    End Function

    Public Function GetText() As String Implements DialogParent.GetText
        ' Never returns Nothing; a null Text becomes an empty string.
        Return If(Text Is Nothing, String.Empty, Text)
    End Function

    Public Sub SetText(Wert As String) Implements DialogParent.SetText
        ' Nothing is rejected instead of clearing the text, so callers must pass String.Empty to
        ' clear.
        If Wert Is Nothing Then Throw New ArgumentNullException
        Text = Wert
    End Sub

    Public Function GetSelectedText() As String Implements DialogParent.GetSelectedText
        Return If(MyBase.SelectedText Is Nothing, String.Empty, MyBase.SelectedText)
    End Function

    Public Function GetSelectionStart() As Integer Implements DialogParent.GetSelectionStart
        Return MyBase.Selection.Start
    End Function

    Public Function GetFontSize() As FontSettings.EditorMode Implements DialogParent.GetTextSize
        Return FontMode
    End Function

    Public Sub SetFontSize(Value As FontSettings.EditorMode) Implements DialogParent.SetTextSize
        FontMode = Value
        If BaseFont Is Nothing Then BaseFont = New Font(MyBase.Font.Family, MyBase.Font.Size)
        Select Case Value
            Case FontSettings.EditorMode.StartGr
                ' StartGr restores the base size. Gross adds one point and Klein subtracts one.
                ' With a base of 10, Gross gives 11, and switching to Klein then gives 9 rather
                ' than 10, because both are derived from BaseFont.
                MyBase.Font = New Font(BaseFont.Typeface, BaseFont.Size)
            Case FontSettings.EditorMode.Gross
                MyBase.Font = New Font(BaseFont.Typeface, BaseFont.Size + 1)
            Case FontSettings.EditorMode.Klein
                MyBase.Font = New Font(BaseFont.Typeface, BaseFont.Size - 1)
            ' Any other value falls back to the base size.
            Case Else
                MyBase.Font = New Font(BaseFont.Typeface, BaseFont.Size)
        End Select
    End Sub

    Public Function GetNullValue() As Object Implements DialogParent.GetIsWpfPlatform
        ' Returns False on every platform, whatever Platform reports.
        Return False
    End Function

    Private Function HatFocus() As Boolean

        Return Me.HasFocus

    End Function

    Public Sub InsertPlatformText() Implements DialogParent.InsertLineBreak
        ' Picks one of two decoded strings by platform; they match the replacement targets used in
        ' ReplaceWithClipboard.
        If MyBase.Platform.IsWpf Then
            InsertText(DirectCast(EncodedStrings.DecodeString081(), String))
        Else
            InsertText(DirectCast(EncodedStrings.DecodeString083(), String))
        End If
    End Sub

    Public Sub FocusEditor()
        Focus()
        MvvcBindings.InvokeNativeSub(Me, DirectCast(EncodedStrings.DecodeString084(), String))
    End Sub

    Public Sub ReplaceWithClipboard()
        Dim Str = Clipboard2.GetClipboardText()
        ' The second Replace works on the output of the first, so text produced by the first
        ' replacement can be changed again by the second. The result is then inserted through
        ' InsertText.
        Str = Str.Replace(DirectCast(EncodedStrings.DecodeString080(), String), DirectCast(EncodedStrings.DecodeString081(), String)).Replace(DirectCast(EncodedStrings.DecodeString082(), String), DirectCast(EncodedStrings.DecodeString083(), String))
        InsertText(Str)
    End Sub

    Public Sub WriteText(str As String) Implements DialogParent.WriteText
        ' All writing is delegated to SmartWriter, which receives this control itself.
        SmartWriter.SmartWrite(Me, str)
    End Sub

    Public Sub SelectAllText() Implements DialogParent.SelectAllText
        MyBase.SelectAll()
    End Sub

    Public Sub AppendText(value As String) Implements DialogParent.AppendText
        ' The True argument is Eto's scrollToCursor flag, so the view scrolls to the appended
        ' text.
        MyBase.Append(value, True)
    End Sub

    Private Sub ResetFocusColor()
        WrapPanel.BackgroundColor = New Color(1.0F, 1.0F, 1.0F, 0.0F)
    End Sub

    Private Sub ShowFocusColor()
        ' A partly opaque blue, visible only in the one-pixel padding around the control.
        WrapPanel.BackgroundColor = New Color(0.0F, 0.5F, 1.0F, 0.7F)
    End Sub

End Class

End Namespace
