Imports Eto.Drawing
Imports Eto.Forms
Imports LogicPalet

Namespace App.Controls
Partial Public Class PaletteWindow
    Public Const GridRows As Integer = 4
    Public Const GridColumns As Integer = 6

    ''' <summary>
    ''' Must exist before InitializeWidgets runs, since that method sets its padding and spacing and
    ''' fills it.
    ''' </summary>
    Private _Layout As DynamicLayout
    ''' <summary>
    ''' Must be set before InitializeWidgets, which hands it to every tile and adds each grid tile
    ''' to its Tiles list; Nothing here makes that call throw.
    ''' </summary>
    <Binding> Public _viewModel As VoltageDisplayModel
    Private _pvoltageDisplayModel As VoltageDisplayModel

    ''' <summary>
    ''' The source row of placeholder tiles (each shape at levels 1 to 3) from which figures are
    ''' dragged, the grid of tiles, the buttons and the menu.
    ''' </summary>
    Private Sub InitializeWidgets()
        Dim sources As New List(Of Control)
        ' Shape code 4 gives a square connector, 5 a pentagon connector, and any other code, here
        ' 0, a plain drawing figure; three shapes times three levels give nine source tiles, each
        ' labelled with its level as text.
        For Each shape In {0, 4, 5}
            For level = 1 To 3
                Dim figure As IDrawingFigure
                Select Case shape
                    Case 4 : figure = New SquareConnector(level, level.ToString())
                    Case 5 : figure = New PentagonConnector(level, level.ToString())
                    Case Else : figure = New DrawingFigure(level, level.ToString())
                End Select
                ' Row -1 keeps source tiles apart from grid rows 0 to 3, and the column is the
                ' running count, so the pentagon at level 2 gets column 3 + 3 + 1 = 7.
                sources.Add(New FigureView(_viewModel, -1, sources.Count, figure, EImageType.Actual, True))
            Next
        Next
        _Layout.Padding = 5
        _Layout.Spacing = New Size(5, 5)
        ' The empty last cell takes the spare width, so the tiles keep their size.
        sources.Add(Nothing)
        _Layout.AddSeparateRow(sources.ToArray())
        ' The grid rows are grouped with 2-pixel spacing, tighter than the 5-pixel spacing around
        ' them, until EndVertical closes the group.
        _Layout.BeginVertical(spacing:=New Size(2, 2))
        For row = 0 To GridRows - 1
            Dim tiles As New List(Of Control)
            For column = 0 To GridColumns - 1
                ' Grid tiles start empty and are registered in the model's Tiles in row-major
                ' order, 24 in all; the model's XML export and load walk that list, so a tile not
                ' added here is never saved or filled.
                Dim tile As New FigureView(_viewModel, row, column, Nothing)
                _viewModel.Tiles.Add(tile)
                tiles.Add(tile)
            Next
            tiles.Add(Nothing)
            _Layout.AddRow(tiles.ToArray())
        Next
        _Layout.EndVertical()
        _Layout.AddSeparateRow(
            New Button(AddressOf UpdateSelectionButton_Executed) With {.Text = "Copy as text"},
            New Button(AddressOf ExportPaletteButton_Executed) With {.Text = "Read from clipboard"},
            New Button(AddressOf OpenFileButton_Executed) With {.Text = "Open…"},
            New Button(AddressOf SaveFileButton_Executed) With {.Text = "Save…"},
            New Button(AddressOf ShowPaletteOptionsButton_Executed) With {.Text = "Options…"})
        Content = _Layout

        ' The menu repeats four of the five buttons, with its own handlers; Options has no menu
        ' entry.
        Dim paletteMenu As New ButtonMenuItem With {.Text = "&Palette"}
        paletteMenu.Items.Add(New ButtonMenuItem(AddressOf UpdateSelectionMenu_Executed) With {.Text = "Copy as text"})
        paletteMenu.Items.Add(New ButtonMenuItem(AddressOf ExportPaletteMenu_Executed) With {.Text = "Read from clipboard"})
        paletteMenu.Items.Add(New ButtonMenuItem(AddressOf OpenFileMenu_Executed) With {.Text = "Open…"})
        paletteMenu.Items.Add(New ButtonMenuItem(AddressOf SaveFileMenu_Executed) With {.Text = "Save…"})
        Menu = New MenuBar(paletteMenu)
    End Sub

    Partial Public Class FigureView
        Public Enum FrameKind
            Framed
            FramedWide
            FramedTall
            FramedWideTall
            NoFrame
        End Enum

        Private _ownerModel As VoltageDisplayModel
        Private _imageType As EImageType
        Private _isPlaceHolderImage As Boolean
    End Class
End Class
End Namespace
