Imports Eto.Forms

Namespace App.Controls

 <Obsolete("This class is deprecated. Use instead the class XXBrowser.")>
 Partial Public Class LegacyWebView : Inherits WebView : Implements BrowserControlAdapter

  ''' <summary>
  ''' Private, so it can only be subscribed to through BrowserControlAdapter.
  ''' </summary>
  Private Event XDocumentLoaded As EventHandler(Of EventArgs) Implements BrowserControlAdapter.XDocumentLoadedOrCancelled
  Public Event XStartsDownloading As EventHandler(Of EventArgs) Implements BrowserControlAdapter.XStartsDownloading
  Public Event XEndsDownloading As EventHandler(Of EventArgs) Implements BrowserControlAdapter.XEndsDownloading

  Private LastUrl As System.Uri = Nothing

  Public Function GetUrl() As System.Uri Implements BrowserControlAdapter.GetUrl
   Return MyBase.Url
  End Function

  Public Sub SetUrl(value As System.Uri) Implements BrowserControlAdapter.SetUrl
   MyBase.Url = value
  End Sub

  Public Sub New()
   ' Subscribed once, at construction.
   AddHandler MyBase.DocumentLoaded, AddressOf HandleDocumentLoaded
  End Sub

  ''' <summary>
  ''' Goes forward of one page in the browsing history.
  ''' </summary>
  Public Sub StepForward() Implements BrowserControlAdapter.GoForward
   MyBase.GoForward()
  End Sub

  ''' <summary>
  ''' Stops any ongoing loading.
  ''' </summary>
  Public Sub StopLoading() Implements BrowserControlAdapter.StopLoading
   MyBase.Stop()
  End Sub

  ''' <summary>
  ''' Sets the HTML of the current document.
  ''' </summary>
  ''' <param name="html">Html content to set. Cannot be null</param>
  Public Sub ShowHtml(html As String, Optional baseUri As Uri = Nothing) Implements BrowserControlAdapter.LoadDocument
   ' baseUri is not passed on, and the HTML loads with no base URI.
   MyBase.LoadHtml(html, Nothing)
  End Sub

  ''' <summary>
  ''' Executes script in the context of the main frame, passing out the string value of the result. 
  ''' </summary>
  ''' <param name="script">Script to execute</param>
  Public Function RunScript(script As String) As String
   ' The script is placed between a fixed prefix and suffix before it runs in the main frame.
   Return MyBase.ExecuteScript(CStr(EncodedStrings.DecodeString094()) & script & CStr(EncodedStrings.DecodeString095()))
  End Function

 End Class

End Namespace
