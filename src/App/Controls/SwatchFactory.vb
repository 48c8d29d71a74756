' Makes 10×5 solid-colour bitmaps. Six shared ones are built once, when the type initialises, and
' GetSwatch hands them out.
Imports Eto.Drawing
Namespace App.Controls
Public Class SwatchFactory
    Public Shared ReadOnly RedSwatch As Bitmap = CreateSwatch(1, 0, 0)
    Public Shared ReadOnly GraySwatch As Bitmap = CreateSwatch(0.5, 0.5, 0.5)
    Public Shared ReadOnly MagentaSwatch As Bitmap = CreateSwatch(1, 0, 1)
    Public Shared ReadOnly BlueSwatch As Bitmap = CreateSwatch(0, 0, 1)
    Public Shared ReadOnly GreenSwatch As Bitmap = CreateSwatch(0, 1, 0)
    Public Shared ReadOnly YellowSwatch As Bitmap = CreateSwatch(1, 1, 0)

    ''' <summary>
    ''' Components run from 0 to 1, and alpha defaults to opaque. Each call returns a new bitmap
    ''' owned by the caller.
    ''' </summary>
    Public Shared Function CreateSwatch(red As Single, green As Single, blue As Single, Optional alpha As Single = 1) As Bitmap
        Dim myBitmap = New Bitmap(10, 5, PixelFormat.Format32bppRgba)
        Dim graphics1 = New Graphics(myBitmap)

        graphics1.Clear(New Color(red, green, blue, alpha))
        graphics1.Flush()
        graphics1.Dispose()
        Return myBitmap
    End Function

    ''' <summary>
    ''' Returns the shared instances, so disposing one would affect every other user. None, and any
    ''' kind not listed, give Nothing.
    ''' </summary>
    Public Shared Function GetSwatch(kind As IconKind) As Image
        Select Case kind
            Case IconKind.None
                Return Nothing
            Case IconKind.Red
                Return RedSwatch
            Case IconKind.Gray
                Return GraySwatch
            Case IconKind.Magenta
                Return MagentaSwatch
            Case IconKind.Blue
                Return BlueSwatch
            Case IconKind.Green
                Return GreenSwatch
            Case Else
                Return Nothing

        End Select
    End Function
End Class
End Namespace
