Imports Eto.Forms
Namespace App.Controls
''' <summary>
''' Each entry only posts a controller message typed by its target. The view is opened by whatever
''' handles that message, and entries appear in the order they are added.
''' </summary>
Public Class ActionMenu
    Inherits ButtonMenuItem

    ''' <summary>
    ''' Builds the whole submenu once, at construction. Nothing here adds, removes or reorders items
    ''' afterwards, so the list stays fixed for the menu's lifetime.
    ''' </summary>
    Public Sub New()
        ' The caption is whatever the EncodedStrings call returns. DirectCast throws an
        ' InvalidCastException if that result is not a String, which would make construction fail.
        Me.Text = DirectCast(EncodedStrings.DecodeString102(), String)
        ' The lambda goes to the ButtonMenuItem constructor as its click handler, and the With
        ' initializer then sets Text on the same new item.
        Me.Items.Add(New ButtonMenuItem(Sub()
                                            ViewForm.PostControllerMessage(Of EventArgsType)()
                                        End Sub) With {
            .Text = DirectCast(EncodedStrings.DecodeString103(), String)
        })

        Me.Items.Add(New ButtonMenuItem(Sub()
                                            ViewForm.PostControllerMessage(Of OptionsWindow)()
                                        End Sub) With {
            .Text = DirectCast(EncodedStrings.DecodeString104(), String)
        })

        ' The generic type argument is the only thing that sets which message this entry posts.
        Me.Items.Add(New ButtonMenuItem(Sub()
                                            ViewForm.PostControllerMessage(Of ShortcutsWindow)()
                                        End Sub) With {
            .Text = DirectCast(EncodedStrings.DecodeString105(), String)
        })

        Me.Items.Add(New ButtonMenuItem(Sub()
                                            ViewForm.PostControllerMessage(Of Hyphens)()
                                        End Sub) With {
            .Text = DirectCast(EncodedStrings.DecodeString106(), String)
        })

        Me.Items.Add(New ButtonMenuItem(Sub()
                                            ViewForm.PostControllerMessage(Of HelpWindow)()
                                        End Sub) With {
            .Text = DirectCast(EncodedStrings.DecodeString107(), String)
        })

        Me.Items.Add(New ButtonMenuItem(Sub()
                                            ViewForm.PostControllerMessage(Of ExamplesWindow)()
                                        End Sub) With {
            .Text = DirectCast(EncodedStrings.DecodeString108(), String)
        })

        ' In every entry, the caption and the message type are paired only by sharing one
        ' initializer, so editing one without the other mislabels that entry.
        Me.Items.Add(New ButtonMenuItem(Sub()
                                            ViewForm.PostControllerMessage(Of ThemeBridge)()
                                        End Sub) With {
            .Text = DirectCast(EncodedStrings.DecodeString109(), String)
        })
    End Sub
End Class
End Namespace
