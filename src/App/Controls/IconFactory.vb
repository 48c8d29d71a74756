' Draws small square bitmaps showing a triangle, square or pentagon whose size follows a level,
' with an optional frame and text label. The connector overload turns the connector's type into a
' side count, reads its level and label, and hands off to the numeric overload, which does all the
' drawing. GetImage passes through to the connector overload with the plain framed kind. Each
' drawing method creates and disposes its own Graphics and returns the bitmap to the caller.
Imports Eto.Drawing
Namespace App.Controls
Public Class IconFactory

    Public Const DefaultSize As Integer = 56
    Public Const SmallSize As Integer = 28

    ''' <summary>
    ''' Any connector that is neither a square nor a pentagon connector is drawn with three sides,
    ''' and so is a null one. A null connector gives level 0 and no label, so only the background
    ''' and frame are drawn.
    ''' </summary>
    Public Shared Function CreateIcon(connector As IConnector, Optional iconSize As Integer = DefaultSize, Optional kind As PaletteWindow.FigureView.FrameKind = PaletteWindow.FigureView.FrameKind.Framed, Optional background As Color? = Nothing) As Bitmap
        Dim sides = 3
        If TypeOf connector Is SquareConnector Then sides = 4
        If TypeOf connector Is PentagonConnector Then sides = 5

        Return CreateIcon(
            If(connector?.GetLevel(), 0),
            sides,
            iconSize,
            kind,
            connector?.GetLabel(),
            background)

    End Function

    ''' <summary>
    ''' The wide and tall kinds add one pixel column or row to the bitmap. After that, boxx and boxy
    ''' are reused as the label position.
    ''' </summary>
    Public Shared Function CreateIcon(level As Integer, sides As Integer, Optional iconSize As Integer = DefaultSize, Optional kind As PaletteWindow.FigureView.FrameKind = PaletteWindow.FigureView.FrameKind.Framed, Optional label As String = Nothing, Optional background As Color? = Nothing) As Bitmap
        Dim boxx As Integer = 0 ' offset for label
        Dim boxy As Integer = 0 ' offset for label
        If kind = PaletteWindow.FigureView.FrameKind.FramedWide Then boxx = 1
        If kind = PaletteWindow.FigureView.FrameKind.FramedTall Then boxy = 1
        If kind = PaletteWindow.FigureView.FrameKind.FramedWideTall Then
            boxx = 1
            boxy = 1
        End If
        Dim bmp = New Bitmap(iconSize + boxx, iconSize + boxy, PixelFormat.Format32bppRgba)

        Dim g = New Graphics(bmp)
        If background IsNot Nothing Then
            g.Clear(CType(background, Color))
        Else
            ' The default background is white at 0.6 alpha.
            g.Clear(New Color(1, 1, 1, 0.6))
        End If
        ' This is the distance from the centre to each vertex. At size 56 it is 25. Level 2 scales
        ' it to about 16.7, level 1 to about 11.1, and level 3 keeps the full value. The two
        ' level-1 lines apply the same factor, so the size test makes no difference there.
        Dim scale As Single = CSng(iconSize / 2 - 3)
        If level = 2 Then scale = scale * 2 / 3
        If iconSize >= 30 AndAlso level = 1 Then scale = scale * 4 / 9
        If iconSize < 30 AndAlso level = 1 Then scale = scale * 4 / 9
        ' With y growing downward, upShift moves the centre down. For a triangle at size 56 and
        ' level 3 it is CInt(5.1) = 5. At size 28 and level 3 it is CInt(1.67) = 2.
        Dim upShift = 2
        If sides = 3 Then upShift = CInt(1.7 * level)
        If iconSize < 30 AndAlso sides = 3 Then upShift = CInt(level / 1.8)

        If sides = 4 Then upShift = 0
        Dim center = New Point(CInt(iconSize / 2), CInt(iconSize / 2 + upShift))
        Dim pts(sides - 1) As PointF
        Dim theta As Single = 0
        ' Turning the square by a quarter of pi gives it horizontal and vertical edges.
        If sides = 4 Then theta = CSng(Math.PI / 4)
        For i = 0 To sides - 1

            ' The extra three-quarter turn puts vertex 0 straight above the centre. Example:
            ' triangle, size 56, level 3: centre (28,33), scale 25, vertex 0 (28,8), vertex 1
            ' (50,45), vertex 2 (6,45).
            pts(i) = New PointF(center + New Point(CInt(scale * Math.Cos(theta + 2 * Math.PI * (i / sides + 3 / 4))), CInt(scale * Math.Sin(theta + 2 * Math.PI * (i / sides + 3 / 4)))))

        Next

        ' Rounding can leave the two lower triangle vertices a pixel apart, so this copies one Y
        ' to the other to keep the base level.
        If sides = 3 Then
            pts(1).Y = pts(2).Y
        End If

        Dim pen = New Pen(New Color(0, 1, 1, 1), 2)
        ' The frame is 2 pixels wide and drawn for every kind except NoFrame.
        If kind <> PaletteWindow.FigureView.FrameKind.NoFrame Then
            g.DrawRectangle(pen, 0, 0, iconSize, iconSize)
        End If
        ' The fill colour depends on the side count: red for pentagons, green for squares,
        ' translucent blue for triangles. Level 0 draws neither fill nor outline.
        If level > 0 AndAlso sides = 5 Then
            g.FillPolygon(New Color(1, 0, 0, 1), pts)
        End If
        If level > 0 AndAlso sides = 4 Then
            g.FillPolygon(New Color(0, 1, 0, 1), pts)
        End If
        If level > 0 AndAlso sides = 3 Then
            g.FillPolygon(New Color(0, 0, 1, 0.7), pts)
        End If
        pen.Dispose()
        pen = New Pen(New Color(0, 0, 0, 1), If(sides = 3, 0.8, 0.7))
        If level > 0 Then
            g.DrawPolygon(pen, pts)
        End If
        pen.Dispose()
        ' A level-3 square puts its label inside the figure, near the centre. At size 56 that is
        ' (24,19). Every other figure puts it at the top left, (4,1).
        If level = 3 AndAlso sides = 4 Then
            boxx = center.X - 4
            boxy = center.Y - 9
        Else
            boxx = 4
            boxy = 1
        End If
        If label IsNot Nothing Then
            Using labelFont As New Font(SystemFont.Default)
                g.DrawText(labelFont, New Color(0, 0, 0, 1), boxx, boxy, label)
            End Using
        End If
        g.Flush()
        g.Dispose()
        Return bmp
    End Function

    ''' <summary>
    ''' The image of a tile: its figure drawn framed at the given size, on the given background.
    ''' A tile without a figure gets the empty frame.
    ''' </summary>
    Public Shared Function GetImage(figure As IDrawingFigure, iconSize As Integer, imageType As EImageType, background As Color?) As Image
        Return CreateIcon(figure, iconSize, PaletteWindow.FigureView.FrameKind.Framed, background)
    End Function

    ''' <summary>
    ''' Draws a 50×50 white glyph with two 4-pixel black horizontal bars across x 10 to 40.
    ''' </summary>
    Private Shared Function CreateMenuGlyph() As Bitmap
        Dim image = New Bitmap(50, 50, PixelFormat.Format32bppRgba)
        Dim g = New Graphics(image)
        g.Clear(New Color(1, 1, 1, 1))
        Dim pen = New Pen(New Color(0, 0, 0, 1), 4)
        g.DrawLine(pen, 10, 19, 40, 19)
        g.DrawLine(pen, 10, 30, 40, 30)
        pen.Dispose()
        g.Flush()
        g.Dispose()
        Return image
    End Function

End Class

End Namespace
