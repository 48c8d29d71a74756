' A single-line text box that keeps Environment.NewLine out of its text. Typed, pasted and
' appended newlines are replaced by the string from EncodedStrings.DecodeString083, and inserts go
' through WriteText to LogicPaletStd.SmartWriter.SmartWrite. It implements DialogParent, so
' callers can read the text and selection, insert text and set a font step. The constructor wires
' drag handling by platform and binds Ctrl+Shift+1 to 8 to strings from KeyCommands. The font step
' relies on _BaseFont, which is captured lazily by the first SetFontStep call.
Imports Eto.Drawing
Imports Eto.Forms

Namespace App.Controls

<Obsolete("This class is deprecated for Eto on Wpf or Mac, because of some issues with automatically make the selected text or caret visible by scrolling. Use instead the class XTextField.")>
Partial Public Class SingleLineTextBox
    Inherits TextBox
    Implements DialogParent

    ''' <summary>
    ''' Captured once, on the first SetFontStep call, from the font in effect at that moment and
    ''' never reset, so every later step is measured from that font and steps do not compound.
    ''' </summary>
    Private _BaseFont As Font = Nothing
    ''' <summary>
    ''' Last step passed to SetFontStep and returned by GetFontStep; the initial Normal does not
    ''' change the font.
    ''' </summary>
    Private _XFontEffect As FontSettings.EditorMode = FontSettings.EditorMode.Normal

    Public Sub New()

        'Default
        AutoSelectMode = AutoSelectMode.Never

        ' A change whose incoming text holds Environment.NewLine is cancelled and written again
        ' through WriteText with each newline replaced; for example, "a", NewLine, "b" arrives as
        ' "a", the DecodeString083 string, "b".
        AddHandler TextChanging, Sub(ByVal sender As Object, ByVal e As TextChangingEventArgs)
                                     If e.Text.Contains(Environment.NewLine) Then
                                         e.Cancel = True
                                         WriteText(e.Text.Replace(Environment.NewLine, DirectCast(EncodedStrings.DecodeString083(), String)))
                                     End If

                                 End Sub

        ' On Mac and Gtk dropping stays enabled and DragOver decides per drag, while on Wpf
        ' AllowDrop follows focus; other platforms keep the default.
        If (Me.Platform.IsMac OrElse Me.Platform.IsGtk) Then
            AllowDrop = True
            AddHandler DragOver, Sub(ByVal sender As Object, ByVal e As DragEventArgs)
                                     ' A drag over the focused box is refused; an unfocused box
                                     ' shows it as a copy.
                                     If HasFocus = True Then
                                         e.Effects = DragEffects.None
                                     Else
                                         e.Effects = DragEffects.Copy
                                     End If
                                 End Sub
            AddHandler DragDrop, AddressOf DragDropHandler
        ElseIf (Me.Platform.IsWpf) Then
            ' Starts off and is turned on only while the box has focus, through the two focus
            ' handlers.
            AllowDrop = False
            AddHandler GotFocus, AddressOf GotFocusHandler
            AddHandler LostFocus, AddressOf LostFocusHandler
        End If

        ' Each Ctrl+Shift+digit writes the matching KeyCommands result through WriteText; the
        ' checks are separate Ifs, so each is tested on every key press.
        AddHandler KeyDown, Sub(ByVal sender As Object, ByVal e As KeyEventArgs)
                                If e.IsKeyDown(Keys.D1, Keys.Control Or Keys.Shift) Then
                                    WriteText(CStr(KeyCommands.Command1(Nothing)))
                                End If
                                If e.IsKeyDown(Keys.D2, Keys.Control Or Keys.Shift) Then
                                    WriteText(CStr(KeyCommands.Command2(Nothing)))
                                End If
                                If e.IsKeyDown(Keys.D3, Keys.Control Or Keys.Shift) Then
                                    WriteText(CStr(KeyCommands.Command3(Nothing)))
                                End If
                                If e.IsKeyDown(Keys.D4, Keys.Control Or Keys.Shift) Then
                                    WriteText(CStr(KeyCommands.Command4(Nothing)))
                                End If
                                If e.IsKeyDown(Keys.D5, Keys.Control Or Keys.Shift) Then
                                    WriteText(CStr(KeyCommands.Command5(Nothing)))
                                End If
                                If e.IsKeyDown(Keys.D6, Keys.Control Or Keys.Shift) Then
                                    ' The variant is picked from FontSettings.UseAlternateGlyphs at
                                    ' the moment the key is pressed.
                                    WriteText(CStr(If(FontSettings.UseAlternateGlyphs(), KeyCommands.Command6Alternate(Nothing), KeyCommands.Command6(Nothing))))
                                End If
                                ' As with D6, the variant is chosen by UseAlternateGlyphs when the
                                ' key is pressed.
                                If e.IsKeyDown(Keys.D7, Keys.Control Or Keys.Shift) Then
                                    WriteText(CStr(If(FontSettings.UseAlternateGlyphs(), KeyCommands.Command7Alternate(Nothing), KeyCommands.Command7(Nothing))))
                                End If
                                If e.IsKeyDown(Keys.D8, Keys.Control Or Keys.Shift) Then
                                    WriteText(CStr(KeyCommands.Command8(Nothing)))
                                End If
                            End Sub

    End Sub

#Region "Properties"

    Public Function AsControl() As Object Implements DialogParent.GetHostControl
        Return Me
    End Function

    ''' <summary>
    ''' An unset Text reads as String.Empty, so callers never receive Nothing.
    ''' </summary>
    Public Function ReadText() As String Implements DialogParent.GetText
        Return If(Me.Text, String.Empty)
    End Function

    ''' <summary>
    ''' Nothing is rejected, and the value is assigned straight to Text rather than passed through
    ''' WriteText.
    ''' </summary>
    Public Sub AssignText(value As String) Implements DialogParent.SetText
        If value Is Nothing Then
            Throw New ArgumentNullException()
        End If
        Me.Text = value
    End Sub

    Public Function ReadSelectedText() As String Implements DialogParent.GetSelectedText
        Return If(MyBase.SelectedText, String.Empty)
    End Function

    ''' <summary>
    ''' Index where the current selection begins, taken from the base Selection range.
    ''' </summary>
    Public Function GetSelectionStart() As Integer Implements DialogParent.GetSelectionStart
        Return MyBase.Selection.Start
    End Function

    Public Function GetFontStep() As FontSettings.EditorMode Implements DialogParent.GetTextSize
        Return _XFontEffect
    End Function

    ''' <summary>
    ''' Every size is derived from _BaseFont, so with a base of 10, Bigger gives 11, Smaller gives
    ''' 9, and Normal or any other value gives 10, and repeating Bigger stays at 11.
    ''' </summary>
    Public Sub SetFontStep(value As FontSettings.EditorMode) Implements DialogParent.SetTextSize
        _XFontEffect = value
        ' FontStyle.None drops any bold or italic style from the captured font, so later steps are
        ' built without it.
        If _BaseFont Is Nothing Then _BaseFont = New Font(Me.Font.Family, Me.Font.Size, FontStyle.None)
        Select Case value
            Case FontSettings.EditorMode.Normal
                Me.Font = New Font(_BaseFont.Typeface, _BaseFont.Size, FontDecoration.None)
            Case FontSettings.EditorMode.Bigger
                Me.Font = New Font(_BaseFont.Typeface, _BaseFont.Size + 1, FontDecoration.None)
            Case FontSettings.EditorMode.Smaller
                Me.Font = New Font(_BaseFont.Typeface, _BaseFont.Size - 1, FontDecoration.None)
            Case Else
                Me.Font = New Font(_BaseFont.Typeface, _BaseFont.Size, FontDecoration.None)

        End Select
    End Sub

    ''' <summary>
    ''' Answers False to DialogParent.GetIsWpfPlatform on every platform.
    ''' </summary>
    Public Function AcceptsReturn() As Object Implements DialogParent.GetIsWpfPlatform
        Return False
    End Function

    ''' <summary>
    ''' The inherited HasFocus, under a private name; it implements no interface member.
    ''' </summary>
    Private ReadOnly Property iHasFocus As Boolean
        Get
            Return Me.HasFocus
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' A line break is inserted as the DecodeString083 string, never as Environment.NewLine.
    ''' </summary>
    Public Sub InsertNewLine() Implements DialogParent.InsertLineBreak
        WriteText(DirectCast(EncodedStrings.DecodeString083(), String))
    End Sub

    ''' <summary>
    ''' Newlines in the clipboard text are replaced before the insert, so TextChanging has nothing
    ''' to cancel.
    ''' </summary>
    Public Sub PasteSingleLine()
        Dim r As String = Clipboard2.GetClipboardText()
        r = r.Replace(Environment.NewLine, DirectCast(EncodedStrings.DecodeString083(), String))
        WriteText(r)
    End Sub

    ''' <summary>
    ''' Inserts made by the other methods and handlers here pass through this one point, and
    ''' SmartWrite receives the box itself.
    ''' </summary>
    Public Sub WriteText(TextToInsert As String) Implements DialogParent.WriteText
        LogicPaletStd.SmartWriter.SmartWrite(Me, TextToInsert)
    End Sub

    ''' <summary>
    ''' Shadows the base SelectAll so the interface member can map to it, then defers to the base
    ''' behaviour.
    ''' </summary>
    Public Shadows Sub SelectAll() Implements DialogParent.SelectAllText
        MyBase.SelectAll()
    End Sub

    ''' <summary>
    ''' Assigns Text directly, so the text always lands at the end, unlike WriteText.
    ''' </summary>
    Public Sub AppendSingleLine(s As String) Implements DialogParent.AppendText
        Me.Text = Me.Text & s.Replace(Environment.NewLine, DirectCast(EncodedStrings.DecodeString083(), String))
    End Sub

#End Region

#Region "Eventhandlers"

    ''' <summary>
    ''' Used only on Wpf: drops are accepted only while the box has focus.
    ''' </summary>
    Private Sub GotFocusHandler()
        AllowDrop = True
    End Sub

    Private Sub LostFocusHandler()
        AllowDrop = False
    End Sub

#End Region


End Class


End Namespace
