Imports Eto.Forms
Imports App.Controls
Imports App

Namespace SeldeBex
Partial Public Class FormFormulaWriter
    Inherits ViewForm
    Public Sub ShowAboutDialog(parent As ViewForm)
        Dim AboutBox = New AboutDialog() With {
            .Version = AppInfo.Version,
            .ProgramName = CStr(EncodedStrings.DecodeString004()),
            .ProgramDescription = AppInfo.Description,
            .Copyright = AppInfo.Copyright
            }

        Dim Developers As String() = AppInfo.Developers()
        If Platform.IsGtk Then
            ' This overwrites index 0, so AppInfo.Developers must return at least one entry or
            ' this line throws.
            Developers(0) = CStr(EncodedStrings.DecodeText083())
        End If
        AboutBox.Developers = Developers
        AboutBox.Website = New Uri(CStr(EncodedStrings.DecodeText084()))
        AboutBox.Title = CStr(EncodedStrings.DecodeText085())
        AboutBox.Logo = Application.Instance.MainForm.Icon
        AboutBox.ShowDialog(parent)
    End Sub

End Class
End Namespace
