Imports Eto.Forms
Imports App.Controls
Imports App

Namespace SeldeBex
Partial Public Class FormFormulaWriter
    Inherits ViewForm

#Region "Otthont létrehozó metódusok"
    Private Sub Eto_CreateObjects()
        qt = New EventArgsType(Me)
        MyView = DirectCast(qt, EventArgsType)
    End Sub
#End Region

#Region "Command action event handlers"
    Protected Sub UndoEdit()
        If MyView.__n8e420e6f1e821cf567e2ab18() Is Text_Input Then
            Text_Input.PasteNewestImageAsync()
        End If
    End Sub
    Protected Sub RedoEdit()
        If MyView.__n8e420e6f1e821cf567e2ab18() Is Text_Input Then
            Text_Input.PasteOldestImageAsync()
        End If
    End Sub
    Protected Sub CutSelection()
        MyView.__n8e420e6f1e821cf567e2ab18().RequestCut()
    End Sub
    Protected Sub CopySelection()
        MyView.__n8e420e6f1e821cf567e2ab18().RequestCopy()
    End Sub
    Protected Sub PasteIntoFormula()
        MyView.__n8e420e6f1e821cf567e2ab18().RequestPaste()
    End Sub
    Protected Sub DeleteFromFormula()
        MyView.__n8e420e6f1e821cf567e2ab18().__nebed9e03c3dfc927d4fffcaf()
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
                SetInputLines(EventArgsType.__n7572920c2479d86b55ed3d99())
            Case FontSettings.EditorState.Example2
                SetInputLines(EventArgsType.__n7b3b5ae16aef469d9bbc1dc3())
            Case FontSettings.EditorState.Example3
                SetInputLines(EventArgsType.__n2c5e31faaa6afefc38aeb875())
        End Select
    End Sub
#End Region

#Region "Notifications"
    Public Sub NotifyEditorChanged()
        MyView.l()
    End Sub
    Public Sub NotifySelectionChanged()
        MyView.L()
    End Sub
    Public Sub NotifyCursorMoved()
        MyView.m()
    End Sub
    Public Sub NotifyEditorEdited()
        MyView.__nabb8f7029e6b0e7b85ee39d5()
    End Sub
    Public Sub NotifyEditorRefreshed()
        MyView.__n55112ca377cb9d32aedcf686()
    End Sub
    Public Sub NotifyEditorValidated()
        MyView.__n73ca9c97d3f5b0ce42b8737e()
    End Sub
    Public Sub NotifyDirtyChanged()
        MyView.__nb9c4f48a0403f59578945494()
    End Sub
#End Region

#Region "Help pages"
    Public Sub OpenHelpPage()
        HelpLauncher.__na5da9841fa3011b3c456f511(CStr(EncodedStrings.DecodeText082()))
    End Sub
    Public Sub OpenExamplesPage()
        HelpLauncher.__na5da9841fa3011b3c456f511(CStr(EncodedStrings.DecodeText081()))
    End Sub
    Public Sub OpenReleaseNotesPage()
        HelpLauncher.__na5da9841fa3011b3c456f511(CStr(EncodedStrings.DecodeText080()))
    End Sub
#End Region
End Class
End Namespace
