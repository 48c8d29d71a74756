' A button that exposes its text as a caption through ICaptionedControl, passes each new caption
' on to a native method through MvvcBindings, and exposes its Style as CssStyle.
Imports Eto.Forms
Imports SeldeBex

Namespace App.Controls
 Public Class StyledButton : Inherits Button : Implements ICaptionedControl

  Public Function GetCaption() As String Implements ICaptionedControl.GetCaption
   Return Me.Text
  End Function

  Public Sub SetCaption(ByVal value As String) Implements ICaptionedControl.SetCaption
   Me.Text = value
   ' Text gets the raw value, but the native call gets a single argument. When the trimmed value
   ' equals one encoded string, a second encoded string is passed; otherwise the value is passed
   ' with every occurrence of that second string removed.
   MvvcBindings.InvokeNativeSub(Me, CStr(EncodedStrings.DecodeString093()), New Object() {If(value.Trim() = CStr(EncodedStrings.DecodeString039()), EncodedStrings.DecodeString038(), value.Replace(CStr(EncodedStrings.DecodeString038()), String.Empty))})
  End Sub

  Public Property CssStyle() As String
   Get
    Return MyBase.Style
   End Get
   Set(value As String)
    MyBase.Style = value
   End Set
  End Property

  Public Sub New()
  End Sub

  Public Sub New(ByVal p As EventHandler(Of EventArgs))
   MyBase.New(p)
  End Sub

 End Class

End Namespace
