' A tree-grid row with two columns: column 0 holds the label text and column 1 holds an icon
' image. It adds ITreeItem access to its parent, owner, children, expansion and icon on top of
' Eto's TreeGridItem.
Imports Eto.Drawing
Imports Eto.Forms

Namespace App.Controls

 <Reflection.DefaultMember("Child")> Public Class TreeNodeItem : Inherits TreeGridItem : Implements ITreeItem

  Protected ownerItem As ITreeItem = Nothing
  Private currentIcon As IconKind = IconKind.Unknown

  Public Function GetParentItem() As ITreeItem Implements ITreeItem.GetParentItem
   ' Having no parent gives Nothing, but a parent that is not an ITreeItem makes DirectCast throw
   ' an InvalidCastException.
   Return DirectCast(MyBase.Parent, ITreeItem)
  End Function

  Public ReadOnly Property ChildCount As Integer Implements ITreeItem.ChildCount
   Get
    Return Count
   End Get
  End Property

  ''' <summary>
  ''' Item's children are visible.
  ''' </summary>
  Public ReadOnly Property IsExpanded As Boolean Implements ITreeItem.IsExpanded
   Get
    Return MyBase.Expanded
   End Get
  End Property

  Public Function GetOwner() As ITreeItem Implements ITreeItem.GetOwner
   Return ownerItem
  End Function

  Protected Sub SetOwner(value As ITreeItem)
   ownerItem = value
  End Sub

  Sub New()
   ' Sets the initial column values: column 0 is an empty label, so GetLabel never sees Nothing,
   ' and column 1 is an empty image slot.
   MyBase.New(New Object() {String.Empty, Nothing})
  End Sub

  Protected Sub SetLabel(value As String)
   If value = Nothing Then value = String.Empty
   ' On macOS the bullet glyph is shown as ◉ instead, so GetLabel returns the replaced text there.
   If Application.Instance.Platform.IsMac Then value = value.Replace(Glyphs.Bullet, "◉"c)
   SetValue(0, value)
  End Sub

  Public Function GetLabel() As String Implements ITreeItem.GetLabel
   Return GetValue(0).ToString
  End Function

  Public Sub AddChild(item As ITreeItem) Implements ITreeItem.AddChild
   ' Children only holds TreeGridItem instances, so an ITreeItem implemented by any other type is
   ' refused.
   If TypeOf item IsNot TreeGridItem Then Throw New InvalidOperationException(CStr(EncodedStrings.DecodeString096()))
   If item Is Nothing Then Throw New ArgumentNullException(CStr(EncodedStrings.DecodeString097()))
   MyBase.Children.Add(DirectCast(item, TreeGridItem))
  End Sub

  Protected Sub ApplyIcon(value As IconKind) Implements ITreeItem.ApplyIcon
   currentIcon = value
   Dim ImagePicciola As Image =
     SwatchFactory.GetSwatch(value)
   ' A kind with no swatch falls back to the yellow swatch, while currentIcon still records the
   ' requested kind for GetIcon.
   If ImagePicciola Is Nothing Then ImagePicciola = SwatchFactory.YellowSwatch
   SetValue(1, ImagePicciola)
  End Sub

  Function GetIcon() As IconKind Implements ITreeItem.GetIcon
   Return currentIcon
  End Function

 End Class

End Namespace
