Namespace App.Controls
Public Interface IConnector
    Function GetLevel() As Integer
    Function GetLabel() As String
End Interface

''' <summary>
''' A figure that a palette tile holds.
''' </summary>
Public Interface IDrawingFigure
    Inherits IConnector
    Function Clone() As IDrawingFigure
End Interface

''' <summary>
''' A tile of the palette.
''' </summary>
Public Interface IDrawingFigureMono
    Property XFigure As IDrawingFigure
    ReadOnly Property XRowNumber As Integer
    ReadOnly Property XColumnNumber As Integer
    Sub UpdateImage()
End Interface

Public Enum EImageType
    Actual
End Enum

''' <summary>
''' A figure of a level with a label, drawn as a triangle.
''' </summary>
Public Class DrawingFigure
    Implements IDrawingFigure

    Private ReadOnly level As Integer
    Private ReadOnly label As String

    Public Sub New(level As Integer, label As String)
        Me.level = level
        Me.label = label
    End Sub

    Public Function GetLevel() As Integer Implements IConnector.GetLevel
        Return level
    End Function

    Public Function GetLabel() As String Implements IConnector.GetLabel
        Return label
    End Function

    Public Function Clone() As IDrawingFigure Implements IDrawingFigure.Clone
        Return DirectCast(MemberwiseClone(), IDrawingFigure)
    End Function
End Class

''' <summary>
''' Drawn as a square.
''' </summary>
Public Class SquareConnector : Inherits DrawingFigure
    Public Sub New(level As Integer, label As String)
        MyBase.New(level, label)
    End Sub
End Class

''' <summary>
''' Drawn as a pentagon.
''' </summary>
Public Class PentagonConnector : Inherits DrawingFigure
    Public Sub New(level As Integer, label As String)
        MyBase.New(level, label)
    End Sub
End Class
End Namespace
