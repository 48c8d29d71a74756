Imports Eto.Forms
Imports LogicPaletStd
Imports SeldeBex

Namespace App.Controls
Partial Public Class RichTextEditor
    Public Sub InsertText(text As String)
        SmartWriter.SmartWrite(Me, text)
    End Sub

    ''' <summary>
    ''' Selects length characters from start; both are brought inside the text.
    ''' </summary>
    Public Sub SetSelection(start As Integer, length As Integer)
        ' Worked example: text length 10, start 8, length 5 gives start 8 and length Min(5, 10 -
        ' 8) = 2, so characters 8 and 9; a negative start becomes 0.
        Dim textLength As Integer = GetText().Length
        start = Math.Min(Math.Max(start, 0), textLength)
        length = Math.Min(Math.Max(length, 0), textLength - start)
        ' The range end is inclusive, hence start + length - 1; a length of 0 gives an end one
        ' before the start.
        Selection = New Range(Of Integer)(start, start + length - 1)
    End Sub

    Public Sub RequestDelete()
        MvvcBindings.InvokeNativeSub(Me, EncodedStrings.DecodeString087())
    End Sub

    Public ReadOnly Property _UIC_Get_Window_Size_W As Integer Implements DialogParent._UIC_Get_Window_Size_W
        Get
            ' Reports 0 while the editor is not inside a window, and the height below does the
            ' same.
            Return If(ParentWindow?.Width, 0)
        End Get
    End Property

    Public ReadOnly Property _UIC_Get_Window_Size_H As Integer Implements DialogParent._UIC_Get_Window_Size_H
        Get
            Return If(ParentWindow?.Height, 0)
        End Get
    End Property

    ''' <summary>
    ''' Resizes the hosting window, not the editor, and does nothing when there is no window yet.
    ''' </summary>
    Public Sub _UIC_Resize_Window_Child(width As Integer, height As Integer) Implements DialogParent._UIC_Resize_Window_Child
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
