Imports Eto.Drawing
Imports LogicPalet
Imports FigureView = App.Controls.PaletteWindow.FigureView

Public Class PaletteTests
    ''' <summary>
    ''' Shared across tests; Open creates it once per process.
    ''' </summary>
    Shared palette As PaletteWindow

    ' The palette as the formula writer's menu entry opens it (one per process).
    Shared Function Open() As PaletteWindow
        If palette Is Nothing Then
            Dim writer As New FormFormulaWriter()
            ' The "Open palette" entry is searched across all submenus. The palette is then taken
            ' from ViewForm's instances by exact type.
            writer.Menu.Items.OfType(Of SubMenuItem).SelectMany(Function(m) m.Items).OfType(Of ButtonMenuItem).First(Function(i) i.Text = "Open palette").PerformClick()
            palette = ViewForm.AllInstances().OfType(Of PaletteWindow).First(Function(v) v.GetType() Is GetType(PaletteWindow))
        End If
        ' Every call releases all tiles, so each test starts on an empty grid even when it reuses
        ' the palette.
        For Each t In palette._viewModel.Tiles : VoltageDisplayModel.ReleaseFigure(t) : Next
        Return palette
    End Function

    Shared Function Tiles(p As PaletteWindow) As List(Of FigureView)
        Return p._viewModel.Tiles.Cast(Of FigureView).ToList()
    End Function

    Shared Function Sources(p As PaletteWindow) As List(Of FigureView)
        ' Source-row figures are the children whose XRowNumber is negative; grid tiles come from
        ' the view model instead.
        Return p.Children.OfType(Of FigureView).Where(Function(v) v.XRowNumber < 0).ToList()
    End Function

    Shared Sub Click(tile As FigureView)
        CallPrivate(tile, "OnMouseDown", New MouseEventArgs(MouseButtons.Primary, Keys.None, New PointF(5, 5)))
    End Sub

    Shared Sub Drop(source As FigureView, target As FigureView)
        CallPrivate(target, "OnDragDrop", New DragEventArgs(source, New DataObject(), DragEffects.All, PointF.Empty, Keys.None, MouseButtons.Primary))
    End Sub

    Shared Sub Press(p As PaletteWindow, text As String)
        p.Children.OfType(Of Button).First(Function(b) b.Text = text).PerformClick()
    End Sub

    Shared Sub Entry(p As PaletteWindow, text As String)
        DirectCast(p.Menu.Items(0), ButtonMenuItem).Items.First(Function(i) i.Text = text).PerformClick()
    End Sub

    Shared Function Px(image As Image, x As Integer, y As Integer) As Color
        Return DirectCast(image, Bitmap).GetPixel(x, y)
    End Function

    Shared Function Shape(f As IDrawingFigure) As String
        ' First letter of the figure's type name, then level, then label; for example "S33".
        Return $"{f.GetType().Name(0)}{f.GetLevel()}{f.GetLabel()}"
    End Function

    <Fact>
    Public Sub ClickSelectsAndClipboardCopiesAndReadsBack()
        Run(Sub()
                Dim p = Open(), t = Tiles(p), s = Sources(p)
                Drop(s(5), t(0)) : Drop(s(7), t(7))
                Click(t(0))
                Assert.Same(t(0), p._viewModel.GetSelectedFigure())
                ' The selected tile shows a pixel at (8,48) with red below 0.8. Once selection
                ' moves away, that pixel's red is back above 0.9.
                Assert.True(Px(t(0).Image, 8, 48).R < 0.8F)
                ' Clicking a source figure after t(7) leaves t(7) selected.
                Click(t(7)) : Click(s(0))
                Assert.Same(t(7), p._viewModel.GetSelectedFigure())
                Assert.True(Px(t(0).Image, 8, 48).R > 0.9F)
                ' The compact copy has no line feeds and the full copy does. Reparsing the full
                ' copy without formatting must equal the compact one, so both carry the same XML.
                FontSettings.IsCompact = True
                Entry(p, "Copy as text")
                Dim compact = Clipboard2.GetClipboardText()
                FontSettings.IsCompact = False
                Entry(p, "Copy as text")
                Dim full = Clipboard2.GetClipboardText()
                Assert.DoesNotContain(vbLf, compact)
                Assert.Contains(vbLf, full)
                Assert.Equal(compact, Xml.Linq.XElement.Parse(full).ToString(Xml.Linq.SaveOptions.DisableFormatting))
                ' Open empties the tiles, so reading the clipboard, which holds the full copy,
                ' must restore t(0) and t(7).
                Open()
                Entry(p, "Read from clipboard")
                Assert.Equal("S33", Shape(t(0).XFigure))
                Assert.Equal("P22", Shape(t(7).XFigure))
                Dim reported = False
                AnswerNextDialog(Of Gtk.MessageDialog)(Gtk.ResponseType.Ok, Sub(d) reported = True)
                ' An oversized level must raise a message dialog and leave t(0) exactly as it was.
                Clipboard2.SetClipboardText("<palette><figure row=""0"" column=""0"" level=""99999999999"" /></palette>")
                Entry(p, "Read from clipboard")
                Assert.True(reported)
                Assert.Equal("S33", Shape(t(0).XFigure))
            End Sub)
    End Sub

    <Fact>
    Public Sub SaveWritesXmlAndOpenReadsItBack()
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), "palette-tests.xml")
        IO.File.Delete(path) ' else the save dialog asks to replace it
        Dim p As PaletteWindow = Nothing
        Run(Sub()
                p = Open()
                Drop(Sources(p)(8), Tiles(p)(3))
            End Sub)
        AnswerFileDialog(path)
        Run(Sub() Press(p, "Save…"))
        ' One figure at row 0, column 3, saved as a pentagon with level 3 and label 3; it reads
        ' back as "P33".
        Assert.Contains("<palette><figure row=""0"" column=""3"" shape=""pentagon"" level=""3"" label=""3"" /></palette>", IO.File.ReadAllText(path))
        Assert.True(SaveFailureIsReported(Sub() Run(Sub() Press(p, "Save…"))))
        Run(Sub() Open())
        AnswerFileDialog(path)
        Run(Sub() Entry(p, "Open…"))
        Assert.Equal("P33", Run(Function() Shape(Tiles(p)(3).XFigure)))
        ' A root other than palette must be reported, and tile 3 must keep its figure.
        IO.File.WriteAllText(path, "<list><figure row=""0"" column=""3"" /></list>")
        Dim reported = False
        AnswerFileDialog(path)
        AnswerNextDialog(Of Gtk.MessageDialog)(Gtk.ResponseType.Ok, Sub(d) reported = True)
        Run(Sub() Press(p, "Open…"))
        Assert.True(reported)
        Assert.Equal("P33", Run(Function() Shape(Tiles(p)(3).XFigure)))
    End Sub

    <Fact>
    Public Sub DragCopiesFromSourceRowAndMovesBetweenTiles()
        Run(Sub()
                Dim p = Open(), t = Tiles(p), s = Sources(p)
                ' A drop from the source row copies: the tile gets a new figure and the source
                ' keeps its own. The tile's pixel at (28,33) is fully blue to one decimal place.
                Drop(s(2), t(0))
                Assert.Equal("D33", Shape(t(0).XFigure))
                Assert.NotSame(s(2).XFigure, t(0).XFigure)
                Assert.NotNull(s(2).XFigure)
                Assert.Equal(1.0F, Px(t(0).Image, 28, 33).B, 1)
                ' A drop between tiles moves the figure, so t(0) empties and its pixel turns red
                ' again.
                Drop(t(0), t(1))
                Assert.Null(t(0).XFigure)
                Assert.Equal("D33", Shape(t(1).XFigure))
                Assert.True(Px(t(0).Image, 28, 33).R > 0.9F)
                Dim kept = t(1).XFigure, placeholder = s(4).XFigure
                ' Dropping a tile on itself or onto the source row must change neither figure.
                Drop(t(1), t(1)) : Drop(t(1), s(4))
                Assert.Same(kept, t(1).XFigure)
                Assert.Same(placeholder, s(4).XFigure)
            End Sub)
    End Sub

    Private Class RecordingPalette : Inherits PaletteWindow
        Public ReadOnly Answers As New List(Of String)
        ''' <summary>
        ''' Records each command with its answer as "command=answer", then passes the answer on.
        ''' </summary>
        Public Overrides Function ExecuteCommand(command As [Enum], args As Object()) As Object
            Dim answer = MyBase.ExecuteCommand(command, args)
            Answers.Add($"{command}={answer}")
            Return answer
        End Function
    End Class

    <Fact>
    Public Sub LoadRaisesHourGlassAndOptionsPostsShowOptions()
        Dim posted As Object() = Nothing
        ' Only messages whose sender is the EventArgsType type are kept.
        Dim watch As EventHandler(Of Object()) = Sub(sender, args) If sender Is GetType(EventArgsType) Then posted = args
        AddHandler EventRaiser.ControllerMessagePosted, watch
        Try
            Run(Sub()
                    Dim w As New RecordingPalette()
                    Clipboard2.SetClipboardText("<palette />")
                    Entry(w, "Read from clipboard")
                    ' Reading the clipboard brackets the load with SetHourGlassCursor and
                    ' CloseHourGlass, each answered True. An unrelated enum value throws.
                    Assert.Equal({"SetHourGlassCursor=True", "CloseHourGlass=True"}, w.Answers)
                    Assert.Throws(Of ArgumentException)(Function() w.ExecuteCommand(DayOfWeek.Monday, Nothing))
                    Press(Open(), "Options…")
                    ' Options posts its message rather than raising it, so posted is still Nothing
                    ' inside Run. It is filled only after the wait, carrying ShowOptions and the
                    ' palette.
                    Assert.Null(posted)
                End Sub)
            Wait(200)
        Finally
            RemoveHandler EventRaiser.ControllerMessagePosted, watch
        End Try
        Assert.Equal(EventArgsType.StatusKind.ShowOptions, posted(0))
        Assert.Same(palette, posted(1))
    End Sub

    <Fact>
    Public Sub FactoriesDrawAndAnswerAsDocumented()
        Run(Sub()
                Dim square As New SquareConnector(3, Nothing)
                ' A level-3 square has green at (42,28); a level-1 square does not.
                Assert.Equal(New Color(0, 1, 0), Px(IconFactory.CreateIcon(square), 42, 28))
                Assert.NotEqual(New Color(0, 1, 0), Px(IconFactory.CreateIcon(New SquareConnector(1, Nothing)), 42, 28))
                ' Size 56 with FramedWideTall produces a 57×57 image.
                Assert.Equal(New Size(57, 57), IconFactory.CreateIcon(square, 56, FigureView.FrameKind.FramedWideTall).Size)
                Assert.NotEqual(New Color(0, 1, 1), Px(IconFactory.CreateIcon(square, 56, FigureView.FrameKind.NoFrame), 0, 28))
                Assert.Equal(New Color(0, 1, 0), Px(SwatchFactory.GetSwatch(IconKind.Green), 5, 2))
                Assert.Equal(New Color(1, 1, 0), Px(SwatchFactory.YellowSwatch, 5, 2))
                Assert.Null(SwatchFactory.GetSwatch(IconKind.None))
                Assert.Null(SwatchFactory.GetSwatch(IconKind.Unknown))
                ' Black maps to black at 0.6 alpha, and undefined value 9 falls back to opaque
                ' black.
                Assert.Equal(New Color(0, 0, 0, 0.6F), OverlayColors.GetOverlayColor(Defaults.Colors.Black))
                Assert.Equal(New Color(0, 1, 0), OverlayColors.GetOverlayColor(Defaults.Colors.Green))
                Assert.Equal(New Color(0, 0, 0), OverlayColors.GetOverlayColor(CType(9, Defaults.Colors)))
            End Sub)
    End Sub
End Class
