' Reads and writes plain text on the shared Eto clipboard, clearing it first on GTK before each
' write.
Imports Eto
Namespace App.Controls
Public Class Clipboard2
    Public Shared Sub SetClipboardText(text As String)
        If Platform.Detect.IsGtk Then Forms.Clipboard.Instance.Clear()
        Forms.Clipboard.Instance.Text = text
    End Sub

    Public Shared Function GetClipboardText() As String
        Return Forms.Clipboard.Instance.Text
    End Function
End Class
End Namespace
