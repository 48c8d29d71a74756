Imports Eto.Forms
Imports App.Controls
Imports __n5feceb66ffc86f38d952786c

Namespace SeldeBex
Partial Public Class FormFormulaWriter
    Inherits ViewForm
    Public Sub ShowAboutDialog(parent As ViewForm)
        Dim AboutBox = New AboutDialog() With {
            .Version = AppInfo.__nfeded4beb3111c85686fc794,
            .ProgramName = CStr(EncodedStrings.DecodeString004()),
            .ProgramDescription = AppInfo.__n63c094373a4b57e1d7c51a7a,
            .Copyright = AppInfo.__n3fa3454d96333fde8d620741
            }

        ' On GTK the first entry is overwritten, so this array must hold at least one element
        ' there, or the assignment throws.
        Dim Developers As String() = AppInfo.__n8d74f8808690aadc498be491()
        If Platform.IsGtk Then
            Developers(0) = CStr(EncodedStrings.DecodeText083())
        End If
        AboutBox.Developers = Developers
        AboutBox.Website = New Uri(CStr(EncodedStrings.DecodeText084()))
        AboutBox.Title = CStr(EncodedStrings.DecodeText085())
        ' Application.Instance.MainForm must be set before the dialog opens, since its icon is
        ' read here.
        AboutBox.Logo = Application.Instance.MainForm.Icon
        AboutBox.ShowDialog(parent)
    End Sub

End Class
End Namespace
