' Picks the Eto color for an overlay from a background choice, with channels given as fractions
' from 0 to 1. On GTK, black, red and blue come back with 0.6 alpha so what lies beneath stays
' partly visible; elsewhere they are opaque. Green and white are opaque on every platform.
#If Eto Then

Namespace App.Controls
    Public Class OverlayColors


        Public Shared Function GetOverlayColor(bg As Defaults.Colors) As Eto.Drawing.Color

            Select Case bg

                Case Defaults.Colors.Black
                    If Eto.Platform.Instance.IsGtk Then
                        Return New Eto.Drawing.Color(0, 0, 0, 0.6F)
                    Else
                        Return New Eto.Drawing.Color(0, 0, 0, 1)
                    End If

                Case Defaults.Colors.Red
                    If Eto.Platform.Instance.IsGtk Then
                        Return New Eto.Drawing.Color(1, 0, 0, 0.6F)
                    Else
                        Return New Eto.Drawing.Color(1, 0, 0, 1)
                    End If


                Case Defaults.Colors.Green
                    Return New Eto.Drawing.Color(0, 1, 0, 1)

                Case Defaults.Colors.Blue
                    If Eto.Platform.Instance.IsGtk Then
                        Return New Eto.Drawing.Color(0, 0, 1, 0.6F)
                    Else
                        Return New Eto.Drawing.Color(0, 0, 1, 1)
                    End If

                Case Defaults.Colors.White
                    Return New Eto.Drawing.Color(1, 1, 1, 1)


            End Select

            ' Reached only for values outside the five listed cases, which all get opaque black.
            Return New Eto.Drawing.Color(0, 0, 0, 1)

        End Function

    End Class
End Namespace
#End If
