' Builds the main work form around three rich-text editors for input, output and result, and hands
' them to a view model that is told which editor last received focus. Dropped or pasted text goes
' into the output or result editor after two fixed string replacements. Open and save move the
' input editor's text to and from a file. A controller drives the form through
' ProcessControllerMessage for status messages and through ExecuteCommand for commands.
Imports Eto.Forms
Imports App.Controls
Imports App
Imports System.IO

Namespace SeldeBex
Partial Public Class FormFormulaWriter
    Inherits ViewForm

    ''' <summary>
    ''' Created by the setup call in the constructor; it receives the three editors and tracks which
    ''' one currently has focus.
    ''' </summary>
    Private MyViewModel As EventArgsType

    ''' <summary>
    ''' Assigned only in the constructor and only on GTK, where it loads a document; on other
    ''' platforms it stays Nothing.
    ''' </summary>
    ReadOnly MyShortCuts As DownloadWebView

    Private Text_Input As RichTextEditor
    Private Text_Output As RichTextEditor
    Private Text_Result As RichTextEditor

    Private Row_ToolBars_Normalization As StackLayout
    Private Row_ToolBars_Substitution As StackLayout
    Private Row_ToolBars_Multi_Substitution As StackLayout
    Private Eto_ReadOnly As ToolItem
    Private MyWindow As MenuItem

    ''' <summary>
    ''' Construtor do formulário de trabalho
    ''' </summary>
    Sub New()
        Text_Input = New RichTextEditor With {
                .Style = CStr(EncodedStrings.DecodeText178()),
                .Wrap = False
            }

        ' Output and result start as Nothing but are dereferenced below, so one of the two setup
        ' calls must assign both before the view model receives them.
        Text_Output = Nothing
        Text_Result = Nothing

        Me.Eto_ReadOnly = Nothing

        Me.Row_ToolBars_Normalization = Nothing
        Me.Row_ToolBars_Substitution = Nothing
        Me.Row_ToolBars_Multi_Substitution = Nothing

        Me.MyShortCuts = Nothing

        ' This assigns MyViewModel, so it must run before any MyViewModel call below.
        Eto_CreateObjects()
        InitializeComponent()

        Me.Title = CStr(EncodedStrings.DecodeString049())

        Me.Style = CStr(EncodedStrings.DecodeText179())

        MyViewModel.SetFocusedEditor(Text_Input)
        MyViewModel.OutputEditor = Text_Output
        MyViewModel.ResultEditor = Text_Result
        MyViewModel.InputEditor = Text_Input

        ' Each editor reports its focus to the view model, so actions that depend on the focused
        ' editor follow the last editor the user clicked or tabbed into.
        AddHandler Text_Input.GotFocus, Sub() MyViewModel.SetFocusedEditor(Text_Input)
        AddHandler Text_Output.GotFocus, Sub() MyViewModel.SetFocusedEditor(Text_Output)
        AddHandler Text_Result.GotFocus, Sub() MyViewModel.SetFocusedEditor(Text_Result)
        AddHandler Me.LoadComplete, Sub() Text_Input.Focus()
        AddHandler Me.Shown, Sub() RefreshAsync(False)

        MvvcBindings.InvokeNativeSub(Text_Input, CStr(EncodedStrings.DecodeString093()), New Object() {EncodedStrings.DecodeText180()})
        MvvcBindings.InvokeNativeSub(Text_Output, CStr(EncodedStrings.DecodeString093()), New Object() {EncodedStrings.DecodeText181()})
        MvvcBindings.InvokeNativeSub(Text_Result, CStr(EncodedStrings.DecodeString093()), New Object() {EncodedStrings.DecodeText182()})

        If Me.Platform.IsGtk Then
            MyShortCuts = New DownloadWebView
            MyShortCuts.LoadDocument(CStr(EncodedStrings.DecodeText183()), Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Returns the control of the I-th toolbar item as a StyledButton; an index outside the row or
    ''' a control of another type throws.
    ''' </summary>
    Private Function Row_Normalization(I As Integer) As StyledButton
        Return Row_ToolBars_Normalization.Items(I).Control
    End Function
    Private Function Row_Substitution(I As Integer) As StyledButton
        Return Row_ToolBars_Substitution.Items(I).Control
    End Function
    Private Function Row_Multi_Substitution(I As Integer) As StyledButton
        Return Row_ToolBars_Multi_Substitution.Items(I).Control
    End Function


#Region "drag&drop"
    ''' <summary>
    ''' The null-conditional chain yields Nothing when the drop carries no data or no text, and the
    ''' editor is then left untouched. Otherwise both replacements run in order, so the second also
    ''' sees text produced by the first. Drops here fill the output editor, while drops on the
    ''' output fill the result editor.
    ''' </summary>
    Private Sub ShortCut_DragDrop(sender As Object, e As DragEventArgs)
        Dim S As String = e.Data?.Text?.Replace(CStr(EncodedStrings.DecodeString080()), CStr(EncodedStrings.DecodeString081())).Replace(CStr(EncodedStrings.DecodeString082()), CStr(EncodedStrings.DecodeString083()))
        If S IsNot Nothing Then
            Text_Output.SetText(S)
        End If
    End Sub
    Private Sub Output_DragDrop(sender As Object, e As DragEventArgs)
        Dim S As String = e.Data?.Text?.Replace(CStr(EncodedStrings.DecodeString080()), CStr(EncodedStrings.DecodeString081())).Replace(CStr(EncodedStrings.DecodeString082()), CStr(EncodedStrings.DecodeString083()))
        If S IsNot Nothing Then
            Text_Result.SetText(S)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Saves only the input editor's text and overwrites any existing file at the chosen path;
    ''' cancelling the dialog does nothing.
    ''' </summary>
    Public Sub SaveFile()
        Dim Dialog = New SaveFileDialog With
            {
            .Title = CStr(EncodedStrings.DecodeText086())
            }

        Dim Filter As New FileFilter(CStr(EncodedStrings.DecodeString045()),
                                    CStr(EncodedStrings.DecodeString046()))
        ' GTK gets a different filter display name with the same pattern list, and OpenFileAsync
        ' repeats this setup.
        If Me.Platform.IsGtk Then Filter.Name = CStr(EncodedStrings.DecodeString047())
        Dialog.Filters.Add(Filter)
        Dialog.CurrentFilter = Filter

        If Dialog.ShowDialog(Me) = DialogResult.Ok Then
            Try
                ' A write failure is reported under the dialog's title.
                File.WriteAllText(Dialog.FileName, Text_Input.Text)
            Catch ex As Exception
                FileDialogService.ShowMessage(Me, ex.Message, Dialog.Title, FileDialogService.FileDialogMode.Ok, FileDialogService.FileFilterKind.Error, Nothing)
            End Try
        End If
    End Sub

#Region "SDI window menu management"
    ''' <summary>
    ''' Shows or hides the window menu according to the setting, inserting it at index 9. The
    ''' Contains checks keep it from being added twice or removed when absent. Any exception, such
    ''' as one from a menu with fewer than nine items, is swallowed and the menu stays as it was.
    ''' </summary>
    Private Sub Main_DropDown_Opening()
        Try
            If FontSettings.ShowWindowMenu() Then
                If Not Me.Menu.Items.Contains(MyWindow) Then Me.Menu.Items.Insert(9, MyWindow)
            Else
                If Me.Menu.Items.Contains(MyWindow) Then Me.Menu.Items.Remove(MyWindow)
            End If
        Catch : End Try
    End Sub
#End Region

    Private Function HasMoreWindows() As Boolean
        Return (Application.Instance.Windows.Count > 1)
    End Function

    ''' <summary>
    ''' This is an Async Sub, so callers cannot await it. After a file is picked the user must
    ''' confirm with Yes in a prompt titled like the form itself. Any other answer or a read failure
    ''' leaves the input editor unchanged, and read errors are not reported.
    ''' </summary>
    Public Async Sub OpenFileAsync()
        Dim Openfile = New OpenFileDialog With
            {
            .Title = CStr(EncodedStrings.DecodeString044())
            }

        Dim Filter As New FileFilter(CStr(EncodedStrings.DecodeString045()),
                                    CStr(EncodedStrings.DecodeString046()))
        If Me.Platform.IsGtk Then Filter.Name = CStr(EncodedStrings.DecodeString047())
        Openfile.Filters.Add(Filter)
        Openfile.CurrentFilter = Filter
        Openfile.CheckFileExists = True

        If Openfile.ShowDialog(Me) = DialogResult.Ok Then
            Dim Question As String = CStr(EncodedStrings.DecodeString048())
            Select Case Await FileDialogService.ShowMessageAsync(Me, Question, CStr(EncodedStrings.DecodeString049()),
                                  FileDialogService.FileDialogMode.YesNo, FileDialogService.FileFilterKind.Question,
                                  Nothing)
                Case FileDialogService.DialogOutcome.Yes
                    Try
                        Text_Input.Text = File.ReadAllText(Openfile.FileName)
                    Catch
                    End Try
            End Select
        End If
    End Sub

#Region "Clipboard"
    ''' <summary>
    ''' Applies the same two replacements as the drop handlers; when the clipboard holds no text,
    ''' the editor is left as it is.
    ''' </summary>
    Private Sub PasteIntoOutput()
        Dim S As String = Clipboard2.GetClipboardText()
        If S IsNot Nothing Then
            Text_Output.SetText(S.Replace(CStr(EncodedStrings.DecodeString080()), CStr(EncodedStrings.DecodeString081())).Replace(CStr(EncodedStrings.DecodeString082()), CStr(EncodedStrings.DecodeString083())))
        End If
    End Sub
    Private Sub PasteIntoResult()
        Dim S As String = Clipboard2.GetClipboardText()
        If S IsNot Nothing Then
            Text_Result.SetText(S.Replace(CStr(EncodedStrings.DecodeString080()), CStr(EncodedStrings.DecodeString081())).Replace(CStr(EncodedStrings.DecodeString082()), CStr(EncodedStrings.DecodeString083())))
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Args(0) selects the action and Args(1) carries its payload. A missing or wrongly typed
    ''' payload raises inside the Try and is swallowed. Unknown kinds and a first element that is
    ''' not a StatusKind are ignored.
    ''' </summary>
    Public Overrides Sub ProcessControllerMessage(Args As Object())
        If Args.Count <> 0 AndAlso TypeOf Args(0) Is EventArgsType.StatusKind Then
            Select Case CType(Args(0), EventArgsType.StatusKind)
                Case EventArgsType.StatusKind.CopyText
                    Try
                        Clipboard2.SetClipboardText(CStr(Args(1)))
                    Catch
                    End Try
                Case EventArgsType.StatusKind.ShowAbout
                    Try
                        ShowAboutDialog(CType(Args(1), ViewForm))
                    Catch
                    End Try
                Case EventArgsType.StatusKind.OpenFiles
                    Try
                        SetInputLines(CType(Args(1), String()))
                    Catch ex As Exception
                    End Try
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Returns True for the two setup commands even when they are skipped off WPF, and returns
    ''' Nothing for any other CommandKind, so a caller can tell an unhandled command apart.
    ''' </summary>
    Public Overrides Function ExecuteCommand(Kind As [Enum], Args As Object()) As Object
        If Not TypeOf Kind Is EventArgsType.CommandKind Then
            Throw New ArgumentException(CStr(EncodedStrings.DecodeText078()))
        End If
        Select Case DirectCast(Kind, EventArgsType.CommandKind)
            Case EventArgsType.CommandKind.GetCaption
                Return EncodedStrings.DecodeText079()
            Case EventArgsType.CommandKind.InitNative
                If Not Platform.IsWpf Then Return True
                MvvcBindings.InvokeNativeSub(Me, CStr(EncodedStrings.DecodeText023()), New Object() {})
                MvvcBindings.InvokeNativeSub(Text_Input, CStr(EncodedStrings.DecodeText023()), New Object() {})
                MvvcBindings.InvokeNativeSub(Text_Output, CStr(EncodedStrings.DecodeText023()), New Object() {})
                MvvcBindings.InvokeNativeSub(Text_Result, CStr(EncodedStrings.DecodeText023()), New Object() {})
                Return True
            Case EventArgsType.CommandKind.InitCursors
                If Not Platform.IsWpf Then Return True
                Me.Cursor = Cursors.Cached(CursorType.Arrow)
                Text_Input.Cursor = Cursors.Cached(CursorType.IBeam)
                Text_Output.Cursor = Cursors.Cached(CursorType.IBeam)
                Text_Result.Cursor = Cursors.Cached(CursorType.IBeam)
                Return True
            Case Else
                Return Nothing
        End Select
    End Function
End Class


End Namespace
