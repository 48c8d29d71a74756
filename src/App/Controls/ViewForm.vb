' Holds one shared instance for each concrete ViewForm subtype and routes controller messages to
' those instances. The shared constructor subscribes once to EventRaiser.ControllerMessagePosted.
' A message from an EventRaiser goes to its own view, while a message keyed by a Type goes to
' every view type bound to it, and missing views are created on demand. Each new form registers
' itself in its constructor. Closing any form other than the main one is turned into a back
' navigation. Show and hide failures are reported as ObjectDisposedException.
Imports System.ComponentModel
Imports Eto.Forms
Imports SeldeBex

Namespace App.Controls

 Partial Public MustInherit Class ViewForm : Inherits Form : Implements HxfMvvcForm

  ''' <summary>
  ''' Keyed by runtime type. Only the first instance constructed for a type is stored, and later
  ''' instances of that type are not registered.
  ''' </summary>
  Private Shared instanceRegistry As Dictionary(Of Type, ViewForm) = New Dictionary(Of Type, ViewForm)

  Public ReadOnly Property IsVisible As Boolean Implements HxfMvvcForm.IsVisible
   Get
    ' A failure while reading Visible, such as on a disposed form, is rethrown as
    ' ObjectDisposedException, and the original exception is not kept.
    Try
     Return Visible
    Catch ex As Exception
     Throw New ObjectDisposedException(CStr(EncodedStrings.DecodeString098()), CStr(EncodedStrings.DecodeString099()))
    End Try
   End Get
  End Property

  Shared Sub New()
   ' A null sender throws. An EventRaiser sender reaches its View cast to ViewForm, a Type sender
   ' fans out to each bound view type, and any other sender is ignored. Exceptions from each view
   ' are swallowed, so one failing view does not stop the rest.
   AddHandler EventRaiser.ControllerMessagePosted, Sub(sender As Object, args As Object())
                                                     If sender Is Nothing Then Throw New ArgumentNullException(CStr(EncodedStrings.DecodeString009()))
                                                     If TypeOf sender Is EventRaiser Then
                                                      Try
                                                       DirectCast(DirectCast(sender, EventRaiser).View, ViewForm).ProcessControllerMessage(args)
                                                      Catch ex As Exception
                                                      End Try
                                                     End If
                                                     If TypeOf sender Is Type Then
                                                      For Each viewType In MvvcBindings.GetBoundViewTypes(DirectCast(sender, Type))
                                                       Try
                                                        ' If no instance of viewType is registered, one is
                                                        ' created here, and its constructor adds it to the
                                                        ' registry for later messages.
                                                        SupplyView(viewType).ProcessControllerMessage(args)
                                                       Catch ex As Exception
                                                       End Try
                                                      Next
                                                     End If
                                                    End Sub
  End Sub

  Public Sub New()
   MyBase.New()
   If Not instanceRegistry.Keys.Contains(Me.GetType) Then instanceRegistry.Add(Me.GetType, Me)

   AddHandler MyBase.Closing, Sub(sender As Object, e As CancelEventArgs)
                               ' Secondary forms are never actually closed. The close is cancelled
                               ' and MainWindowGuard navigates back instead, so the registered
                               ' instance stays reusable.
                               If sender IsNot Application.Instance.MainForm Then
                                e.Cancel = True
                                MainWindowGuard.NavigateBack()
                                Return
                               End If
                               ' On GTK, closing the main form disposes every other window and quits
                               ' once the close is done, as a native dialog left behind would keep the
                               ' application running. The quit closes the main form again, and that
                               ' pass finds the other windows already disposed.
                               If Me.Platform.IsGtk Then
                                For Each u In Application.Instance.Windows
                                 If u IsNot Me AndAlso Not u.IsDisposed Then u.Dispose()
                                Next
                                ' AsyncInvoke defers Quit until after this Closing handler has
                                ' returned.
                                Application.Instance.AsyncInvoke(AddressOf Application.Instance.Quit)
                               End If
                              End Sub
  End Sub

  Private Shared Function SupplyForm(Of T As ViewForm)() As T
   ' Yields Nothing when no instance of T has been registered.
   SupplyForm = Nothing
   Dim found As ViewForm = SupplyForm
   instanceRegistry.TryGetValue(GetType(T), found)
   SupplyForm = DirectCast(found, T)
  End Function

  Private Shared Function SupplyView(Of T As ViewForm)() As T
   ' ViewForm itself is abstract and cannot be created, so Nothing is returned for it.
   If GetType(T) Is GetType(ViewForm) Then Return Nothing
   ' For example, the first call for a subtype A finds nothing, creates an A, and that A registers
   ' itself. A second call then returns the same A.
   Return If(SupplyForm(Of T)(), Activator.CreateInstance(Of T))
  End Function

  Private Shared Function SupplyView(g As Type) As ViewForm
   SupplyView = Nothing
   instanceRegistry.TryGetValue(g, SupplyView)
   ' g must be a concrete ViewForm subtype with a parameterless constructor, or Activator or the
   ' cast throws.
   If SupplyView Is Nothing Then SupplyView = DirectCast(Activator.CreateInstance(g), ViewForm)
  End Function

  Public Shared Function AllInstances() As List(Of ViewForm)
   AllInstances = New List(Of ViewForm)
   ' Returns a copy, so changing the list leaves the registry untouched.
   For Each u In instanceRegistry.Values : AllInstances.Add(u) : Next
  End Function

  Public Sub ShowForm() Implements HxfMvvcForm.ShowForm
   ' A failing Show is reported as ObjectDisposedException. Otherwise the form is shown, focused,
   ' restored if it was minimized, and brought to the front.
   Try : MyBase.Show() : Catch ex As Exception : Throw New ObjectDisposedException(CStr(EncodedStrings.DecodeString098()), CStr(EncodedStrings.DecodeString099())) : End Try
   MyBase.Show() : Focus()
   If WindowState = Eto.Forms.WindowState.Minimized Then WindowState = Eto.Forms.WindowState.Normal
   BringToFront()
  End Sub

  Public Sub HideForm() Implements HxfMvvcForm.HideForm
   Try : Visible = False : Catch ex As Exception : Throw New ObjectDisposedException(CStr(EncodedStrings.DecodeString098()), CStr(EncodedStrings.DecodeString099())) : End Try
  End Sub

  <Obsolete("This method is deprecated because the Mvvc pattern requires that different Mvvc forms do not directly refer to each other in custom code. Use instead method ShowX(Of T As ViewControllerBase)(). It is OK for internal use in class MvvcBindings.")>
  Public Shared Sub ShowOfType(Of T As ViewForm)()
   ' The abstract base type is skipped silently rather than shown.
   If GetType(T) Is GetType(ViewForm) Then Exit Sub
   SupplyView(Of T)().ShowForm()
  End Sub

  Public Shared Sub PostControllerMessage(Of T As EventRaiser)()
   ' Only forwards to EventRaiser.NotifyControllers for T. Delivery to views happens in the shared
   ' handler.
   EventRaiser.NotifyControllers(Of T)()
  End Sub

 End Class

End Namespace
