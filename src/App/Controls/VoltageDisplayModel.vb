Imports System.Xml
Imports App.Controls

Namespace LogicPalet
''' <summary>
''' The palette's model: its tiles, the selected one, and the palette as XML text.
''' </summary>
Public Class VoltageDisplayModel
    Inherits EventRaiser

    Public Enum VoltageDisplayCommands
        SetHourGlassCursor
        CloseHourGlass
    End Enum

    ''' <summary>
    ''' The tiles of the grid; the view adds them as it builds them.
    ''' </summary>
    Public ReadOnly Tiles As New List(Of IDrawingFigureMono)

    Private selected As IDrawingFigureMono

    Public Sub New(view As IView)
        MyBase.New(view)
    End Sub

    Public ReadOnly Property PciDataContainer As PaletteData
        Get
            Return New PaletteData(Tiles.Select(Function(t) (t.XRowNumber, t.XColumnNumber, t.XFigure)))
        End Get
    End Property

    Public Sub SetSelectedFigure(tile As IDrawingFigureMono)
        Dim previous = selected
        selected = tile
        previous?.UpdateImage()
        tile?.UpdateImage()
    End Sub

    Public Function GetSelectedFigure() As IDrawingFigureMono
        Return selected
    End Function

    ''' <summary>
    ''' A selected tile that holds no figure is no longer selected, and is drawn so.
    ''' </summary>
    Public Sub RefreshSelection()
        If selected IsNot Nothing AndAlso selected.XFigure Is Nothing Then
            Dim emptied = selected
            selected = Nothing
            emptied.UpdateImage()
        End If
    End Sub

    ''' <summary>
    ''' Empties the tile.
    ''' </summary>
    Public Shared Sub ReleaseFigure(tile As IDrawingFigureMono)
        tile.XFigure = Nothing
        tile.UpdateImage()
    End Sub

    ''' <summary>
    ''' The palette as XML on one line.
    ''' </summary>
    Public Function GetCompactText() As String
        Return PciDataContainer.GetSnapshot().SerializeToXmlDoc().OuterXml
    End Function

    ''' <summary>
    ''' The palette as indented XML.
    ''' </summary>
    Public Function GetFullText() As String
        Dim text As New IO.StringWriter()
        Using writer = XmlWriter.Create(text, New XmlWriterSettings With {.Indent = True, .OmitXmlDeclaration = True})
            PciDataContainer.GetSnapshot().SerializeToXmlDoc().Save(writer)
        End Using
        Return text.ToString()
    End Function

    ''' <summary>
    ''' Fills the tiles from palette XML, in either form. Text that is not a palette leaves the
    ''' tiles as they are and, unless quiet, is reported in a message box with the given title.
    ''' </summary>
    Public Sub LoadFileXmlToModel(xml As String, parent As Object, title As String, quiet As Boolean, compact As Boolean)
        Raise(VoltageDisplayCommands.SetHourGlassCursor, Nothing)
        Try
            Dim figures = PaletteData.FromXml(xml)
            SetSelectedFigure(Nothing)
            For Each tile In Tiles
                Dim placed = figures.FirstOrDefault(Function(f) f.Row = tile.XRowNumber AndAlso f.Column = tile.XColumnNumber)
                tile.XFigure = placed.Figure
                tile.UpdateImage()
            Next
        Catch ex As Exception When TypeOf ex Is XmlException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is OverflowException OrElse TypeOf ex Is ArgumentException
            If Not quiet Then FileDialogService.ShowMessage(parent, ex.Message, title, FileDialogService.FileDialogMode.Ok, FileDialogService.FileFilterKind.Error, Nothing)
        Finally
            Raise(VoltageDisplayCommands.CloseHourGlass, Nothing)
        End Try
    End Sub
End Class

''' <summary>
''' The figures of a palette by row and column.
''' </summary>
Public Class PaletteData
    Private ReadOnly figures As List(Of (Row As Integer, Column As Integer, Figure As IDrawingFigure))

    Public Sub New(figures As IEnumerable(Of (Row As Integer, Column As Integer, Figure As IDrawingFigure)))
        Me.figures = figures.Where(Function(f) f.Figure IsNot Nothing).ToList()
    End Sub

    ''' <summary>
    ''' A copy whose figures are not shared with the tiles.
    ''' </summary>
    Public Function GetSnapshot() As PaletteData
        Return New PaletteData(figures.Select(Function(f) (f.Row, f.Column, f.Figure.Clone())))
    End Function

    Public Function SerializeToXmlDoc() As XmlDocument
        Dim doc As New XmlDocument()
        Dim root = doc.AppendChild(doc.CreateElement("palette"))
        For Each f In figures
            Dim element = DirectCast(root.AppendChild(doc.CreateElement("figure")), XmlElement)
            element.SetAttribute("row", f.Row.ToString())
            element.SetAttribute("column", f.Column.ToString())
            element.SetAttribute("shape", If(TypeOf f.Figure Is SquareConnector, "square", If(TypeOf f.Figure Is PentagonConnector, "pentagon", "triangle")))
            element.SetAttribute("level", f.Figure.GetLevel().ToString())
            If f.Figure.GetLabel() IsNot Nothing Then element.SetAttribute("label", f.Figure.GetLabel())
        Next
        Return doc
    End Function

    Public Shared Function FromXml(xml As String) As List(Of (Row As Integer, Column As Integer, Figure As IDrawingFigure))
        Dim doc As New XmlDocument()
        doc.LoadXml(xml)
        If doc.DocumentElement.Name <> "palette" Then Throw New XmlException("The text is not a palette.")
        Dim result As New List(Of (Row As Integer, Column As Integer, Figure As IDrawingFigure))
        For Each element As XmlElement In doc.DocumentElement.SelectNodes("figure")
            Dim level = Integer.Parse(element.GetAttribute("level"))
            Dim label = If(element.HasAttribute("label"), element.GetAttribute("label"), Nothing)
            Dim figure As IDrawingFigure
            Select Case element.GetAttribute("shape")
                Case "square" : figure = New SquareConnector(level, label)
                Case "pentagon" : figure = New PentagonConnector(level, label)
                Case Else : figure = New DrawingFigure(level, label)
            End Select
            result.Add((Integer.Parse(element.GetAttribute("row")), Integer.Parse(element.GetAttribute("column")), figure))
        Next
        Return result
    End Function
End Class
End Namespace
