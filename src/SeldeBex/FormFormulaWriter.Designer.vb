Imports Eto.Forms
Imports App.Controls
Imports App

Namespace SeldeBex
Partial Public Class FormFormulaWriter
    Inherits ViewForm

#Region "Otthont létrehozó metódusok"
    Private Sub Eto_CreateObjects()
        ViewModel = New EventArgsType(Me)
        MyViewModel = ViewModel
    End Sub
#End Region

#Region "Command action event handlers"
    Protected Sub UndoEdit()
        If MyViewModel.GetFocusedEditor() Is Text_Input Then
            Text_Input.PasteNewestImageAsync()
        End If
    End Sub
    Protected Sub RedoEdit()
        If MyViewModel.GetFocusedEditor() Is Text_Input Then
            Text_Input.PasteOldestImageAsync()
        End If
    End Sub
    Protected Sub CutSelection()
        MyViewModel.GetFocusedEditor().RequestCut()
    End Sub
    Protected Sub CopySelection()
        MyViewModel.GetFocusedEditor().RequestCopy()
    End Sub
    Protected Sub PasteIntoFormula()
        MyViewModel.GetFocusedEditor().RequestPaste()
    End Sub
    Protected Sub DeleteFromFormula()
        MyViewModel.GetFocusedEditor().RequestDelete()
    End Sub
#End Region

#Region "Editor modes"
    Public Sub CycleEditorMode()
        Dim Mode As FontSettings.EditorMode = FontSettings.EditorMode.Small
        If Text_Output.GetTextSize() = FontSettings.EditorMode.Small Then
            Mode = FontSettings.EditorMode.Medium
        ElseIf Text_Output.GetTextSize() = FontSettings.EditorMode.Medium Then
            Mode = FontSettings.EditorMode.Large
        End If
        Text_Output.SetTextSize(Mode)
        Text_Result.SetTextSize(Mode)
    End Sub

    Public Sub ApplyEditorState(State As FontSettings.EditorState)
        Select Case State
            Case FontSettings.EditorState.Example1
                SetInputLines(EventArgsType.Example1Lines())
            Case FontSettings.EditorState.Example2
                SetInputLines(EventArgsType.Example2Lines())
            Case FontSettings.EditorState.Example3
                SetInputLines(EventArgsType.Example3Lines())
        End Select
    End Sub
#End Region

#Region "Notifications"
    Public Sub NotifyEditorChanged()
        MyViewModel.OnEditorChanged()
    End Sub
    Public Sub NotifySelectionChanged()
        MyViewModel.OnEditorChanged()
    End Sub
    Public Sub NotifyCursorMoved()
        MyViewModel.OnCursorMoved()
    End Sub
    Public Sub NotifyEditorEdited()
        MyViewModel.OnEditorEdited()
    End Sub
    Public Sub NotifyEditorRefreshed()
        MyViewModel.OnEditorRefreshed()
    End Sub
    Public Sub NotifyEditorValidated()
        MyViewModel.OnEditorValidated()
    End Sub
    Public Sub NotifyDirtyChanged()
        MyViewModel.OnDirtyChanged()
    End Sub
#End Region

#Region "Help pages"
    Public Sub OpenHelpPage()
        HelpLauncher.Open(CStr(EncodedStrings.DecodeText082()))
    End Sub
    Public Sub OpenExamplesPage()
        HelpLauncher.Open(CStr(EncodedStrings.DecodeText081()))
    End Sub
    Public Sub OpenReleaseNotesPage()
        HelpLauncher.Open(CStr(EncodedStrings.DecodeText080()))
    End Sub
#End Region
End Class
End Namespace
