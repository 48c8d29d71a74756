Imports Eto.Forms

Namespace App.Controls
Partial Public Class SingleLineTextBox
    Private Sub DragDropHandler(sender As Object, e As DragEventArgs)
        ' A drop with no data, or data that carries no text, is ignored; dropped text goes in
        ' through WriteText.
        If e.Data?.Text IsNot Nothing Then WriteText(e.Data.Text)
    End Sub

    Public ReadOnly Property _UIC_Get_Window_Size_W As Integer Implements DialogParent._UIC_Get_Window_Size_W
        Get
            ' Reports 0 while the box is not inside a window, and the height below does the same.
            Return If(ParentWindow?.Width, 0)
        End Get
    End Property

    Public ReadOnly Property _UIC_Get_Window_Size_H As Integer Implements DialogParent._UIC_Get_Window_Size_H
        Get
            Return If(ParentWindow?.Height, 0)
        End Get
    End Property

    Public Sub _UIC_Resize_Window_Child(width As Integer, height As Integer) Implements DialogParent._UIC_Resize_Window_Child
        ' Resizes the hosting window rather than the text box; without a window the call does
        ' nothing.
        If ParentWindow IsNot Nothing Then ParentWindow.Size = New Eto.Drawing.Size(width, height)
    End Sub

    ''' <summary>
    ''' Holds the window at its present size.
    ''' </summary>
    Public Sub _UIC_Resize_Window_Silent() Implements DialogParent._UIC_Resize_Window_Silent
        If ParentWindow IsNot Nothing Then ParentWindow.Size = ParentWindow.Size
    End Sub
End Class
End Namespace
