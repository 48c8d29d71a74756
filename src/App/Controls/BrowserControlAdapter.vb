Imports Eto.Forms

Namespace App.Controls
''' <summary>
''' What the program asks of a web view.
''' </summary>
Public Interface BrowserControlAdapter
    Event XStartsDownloading As EventHandler(Of EventArgs)
    Event XEndsDownloading As EventHandler(Of EventArgs)
    Event XDocumentLoadedOrCancelled As EventHandler(Of EventArgs)
    ReadOnly Property CanGoBack As Boolean
    ReadOnly Property CanGoForward As Boolean
    Function GetUrl() As Uri
    Sub SetUrl(url As Uri)
    Sub StopLoading()
    Sub LoadDocument(html As String, Optional url As Uri = Nothing)
    Sub Reload()
    Sub GoBack()
    Sub GoForward()
    Function GetDivContent(id As String) As String
End Interface

Partial Public Class LegacyWebView
    ''' <summary>
    ''' Forwards the view's loaded notice to this class's own event, passing this control as sender
    ''' and empty arguments in place of the view's WebViewLoadedEventArgs.
    ''' </summary>
    Private Sub HandleDocumentLoaded(sender As Object, e As WebViewLoadedEventArgs)
        RaiseEvent XDocumentLoaded(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Shadows hides the base view's CanGoBack so that a member declared in this class can
    ''' implement the interface property; it only reads the base value.
    ''' </summary>
    Public Shadows ReadOnly Property CanGoBack As Boolean Implements BrowserControlAdapter.CanGoBack
        Get
            Return MyBase.CanGoBack
        End Get
    End Property

    Public Shadows ReadOnly Property CanGoForward As Boolean Implements BrowserControlAdapter.CanGoForward
        Get
            Return MyBase.CanGoForward
        End Get
    End Property

    ''' <summary>
    ''' Hides the base GoBack for the same reason and calls it unchanged.
    ''' </summary>
    Public Shadows Sub GoBack() Implements BrowserControlAdapter.GoBack
        MyBase.GoBack()
    End Sub

    Public Shadows Sub Reload() Implements BrowserControlAdapter.Reload
        MyBase.Reload()
    End Sub

    ''' <summary>
    ''' The content of the element with the given id in the current document.
    ''' </summary>
    Public Function GetDivContent(id As String) As String Implements BrowserControlAdapter.GetDivContent
        ' JsonSerializer turns id into a quoted, escaped string literal, for example main becomes
        ' "main", so quote or backslash characters in id stay inside the literal. The script
        ' returns the element's innerHTML, or '' when no element has that id.
        Return MyBase.ExecuteScript("var e = document.getElementById(" & Text.Json.JsonSerializer.Serialize(id) & "); return e ? e.innerHTML : '';")
    End Function
End Class
End Namespace
