Imports Eto
Imports Eto.Drawing
Imports Eto.Forms
Imports System.Net.Http
Imports System.Threading.Tasks

Namespace App.Controls
''' <summary>
''' WebView that fetches pages itself, caches the html shown for each url and keeps its own back and
''' forward stacks in place of the base view's history.
''' </summary>
Public Class DownloadWebView
    Inherits WebView
    Implements BrowserControlAdapter

    '
    ' public functions
    '

    Public Sub New()
        ' The base view's load completion is passed on as XDocumentLoadedOrCancelled, so listeners
        ' get one event for success, cancel and error.
        AddHandler Me.DocumentLoaded, AddressOf Me.OnDocumentLoaded
    End Sub

    ''' <summary>
    ''' XStartsDownloading comes before each request, and XEndsDownloading comes after it completes,
    ''' fails or is stopped.
    ''' </summary>
    Public Event XStartsDownloading As EventHandler(Of EventArgs) Implements BrowserControlAdapter.XStartsDownloading
    Public Event XEndsDownloading As EventHandler(Of EventArgs) Implements BrowserControlAdapter.XEndsDownloading
    Public Event XDocumentLoadedOrCancelled As EventHandler(Of EventArgs) Implements BrowserControlAdapter.XDocumentLoadedOrCancelled

    Public Sub StopLoading() Implements BrowserControlAdapter.StopLoading
        MyBase.Stop()

        '
        ' make sure all pending requests are actually stopped!
        '

        Mhttpclient.CancelPendingRequests()

        ' A cancelled fetch does not raise XEndsDownloading itself, so it is raised here.
        RaiseEvent XEndsDownloading(Me, New EventArgs())
    End Sub

    ''' <summary>
    ''' This is the html as passed to the view, after AddCss. It only changes when showing it did
    ''' not throw.
    ''' </summary>
    Friend ReadOnly Property CurrentHtml As String
        Get
            Return Mcurrent_html
        End Get
    End Property

    ''' <summary>
    ''' Returns the url currently shown
    ''' </summary>
    Public Function GetCurrentUrl() As Uri Implements BrowserControlAdapter.GetUrl
        Return Muri
    End Function

    ''' <summary>
    ''' Load the given url, using the cached html if there is one
    ''' </summary>
    Public Sub NavigateTo(purl As Uri) Implements BrowserControlAdapter.SetUrl
        ' LoadUrl is an Async Sub, so this returns once the download starts; the outcome arrives
        ' through the events.
        LoadUrl(purl, True)
    End Sub

    Public Shadows ReadOnly Property CanGoBack As Boolean Implements BrowserControlAdapter.CanGoBack
        Get
            Return Mback_uris.Count > 0
        End Get
    End Property

    Public Shadows ReadOnly Property CanGoForward As Boolean Implements BrowserControlAdapter.CanGoForward
        Get
            Return Mforward_uris.Count > 0
        End Get
    End Property

    Public Function HasNoUrl() As Boolean
        Return Muri Is Nothing
    End Function

    ''' <summary>
    ''' Loads the html string content into the web view. 
    ''' 
    ''' This also adds this webview to the browser history.
    ''' </summary>
    ''' <param name="phtml_content">the html string.</param>
    ''' <param name="purl">Url to associate this webview with</param>
    Public Sub LoadDocument(phtml_content As String, Optional purl As Uri = Nothing) Implements BrowserControlAdapter.LoadDocument
        ' GoBack and GoForward set Muri before calling in, so this is True for them and history is
        ' left as they arranged it.
        Dim is_same_url As Boolean = purl = Muri
        Dim previous_uri As Uri = Muri

        '
        ' if new url is different than existing, then the current url becomes the old one and is saved in back_uris
        '

        If Not is_same_url Then
            If Not Muri Is Nothing Then
                Mback_uris.Push(Muri)
            End If
            Muri = purl
        End If

        Try
            ShowHtml(phtml_content)

            ' Any new url that shows discards the forward history, as in a normal browser.
            If Not is_same_url Then Mforward_uris.Clear()

            '
            ' remember new html content
            '

            Mcurrent_html = phtml_content

            '
            ' fill dictionary
            '

            If purl Is Nothing Then
                ' Without a url the page is shown but not cached, and the previous url has already
                ' gone onto the back stack.
                Return
            End If

            If Mdictionary.ContainsKey(purl) Then
                ' Overwriting keeps only the latest html per url, so a Reload refreshes the cached
                ' copy.
                Mdictionary(purl) = phtml_content
            Else
                Mdictionary.Add(purl, phtml_content)
            End If

        Catch ex As Exception
            If Not is_same_url Then
                '
                ' restore the previous url, or clear it when there was no url
                '

                If Not previous_uri Is Nothing Then
                    Muri = Mback_uris.Pop()
                Else
                    Muri = Nothing
                End If
            End If

            '
            ' we finished loading with error
            '

            FileDialogService.ShowMessage(Nothing, CStr(EncodedStrings.DecodeString069()) & ex.Message, CStr(EncodedStrings.DecodeString004()), FileDialogService.FileDialogMode.OK, FileDialogService.FileFilterKind.Error, Nothing)

            RaiseEvent XDocumentLoadedOrCancelled(Me, EventArgs.Empty)
        End Try
    End Sub

    ''' <summary>
    ''' Reload the last URL.
    ''' Warning: This implementation does not do caching.
    ''' </summary>
    Public Shadows Sub Reload() Implements BrowserControlAdapter.Reload
        ' False skips the cache, so the page is always fetched again. With no url shown this does
        ' nothing.
        LoadUrl(Muri, False)
    End Sub

    ''' <summary>
    ''' Load previous page on top of the stack
    ''' </summary>
    Public Shadows Sub GoBack() Implements BrowserControlAdapter.GoBack
        '
        ' We check that we have anything in the stack!
        '

        If Mback_uris.Count = 0 Then Return

        '
        ' get the construct from the history stack and flag as retrieved
        '

        Dim purl As Uri = Mback_uris.Pop()

        '
        ' adjust dictionary for this uri, if not there, then this was probably a fault, so just ignore it
        '

        Dim content As String = Nothing
        ' An uncached entry is dropped from history and the current page stays as it is.
        If Not Mdictionary.TryGetValue(purl, content) Then
            Return
        End If

        '
        ' move current uri to the forward history stack
        '

        If Not Muri Is Nothing Then Mforward_uris.Push(Muri)
        ' Muri must equal purl before LoadDocument so it does not push or clear history a second
        ' time.
        Muri = purl

        '
        ' show content
        '

        LoadDocument(content, purl)
    End Sub

    ''' <summary>
    ''' Load next page from stack
    ''' </summary>
    Public Shadows Sub GoForward() Implements BrowserControlAdapter.GoForward
        '
        ' We check that we have anything in the stack!
        '

        If Mforward_uris.Count = 0 Then Return

        '
        ' get the construct from the history stack and flag as retrieved
        '

        Dim purl As Uri = Mforward_uris.Pop()

        '
        ' adjust dictionary for this uri, if not there, then this was probably
        ' a fault, so just ignore it
        '

        Dim content As String = Nothing
        If Not Mdictionary.TryGetValue(purl, content) Then
            Return
        End If

        '
        ' move current uri to the back history stack
        '

        If Not Muri Is Nothing Then Mback_uris.Push(Muri)
        Muri = purl

        '
        ' show content
        '

        LoadDocument(content, purl)
    End Sub

    Public Function GetDivContent(pdiv_id As String) As String Implements BrowserControlAdapter.GetDivContent
        '
        ' get the full html 
        '

        Dim ghtml As String = Mcurrent_html
        ' Exactly one occurrence of the start marker is required; none or several give an empty
        ' result.
        Dim arr = ghtml.Split(New String() {String.Format(CStr(EncodedStrings.DecodeString066()), pdiv_id)}, StringSplitOptions.None)

        '
        ' return error if not found
        '

        If arr.Count <> 2 Then
            Return String.Empty
        End If

        '
        ' get the div content
        '

        arr = arr(1).Split(New String() {CStr(EncodedStrings.DecodeString067()), CStr(EncodedStrings.DecodeString068())}, StringSplitOptions.None)

        '
        ' return error if not found
        '

        If arr.Count < 2 Then
            Return String.Empty
        End If

        ' The content runs up to the first of the two end markers.
        Return arr(0)
    End Function

    '
    ' private functions
    '

    Private Sub ShowHtml(phtml As String)
        MyBase.LoadHtml(phtml, Nothing)
    End Sub

    '
    ' private properties
    '

    Private Mhttpclient As New HttpClient()

    ''' <summary>
    ''' Current url to show
    ''' </summary>
    Private Muri As Uri = Nothing

    ''' <summary>
    ''' Current webview html
    ''' </summary>
    Private Mcurrent_html As String = String.Empty

    ''' <summary>
    ''' Stores the html of each shown page. Key is the uri
    ''' </summary>
    Private Mdictionary As New Dictionary(Of Uri, String)

    ''' <summary>
    ''' Stores the back history
    ''' </summary>
    Private ReadOnly Mback_uris As New Stack(Of Uri)

    ''' <summary>
    ''' Stores the forward history
    ''' </summary>
    Private ReadOnly Mforward_uris As New Stack(Of Uri)

    ''' <summary>
    ''' Download the html of the given uri, add the css and show it
    ''' </summary>
    ''' <param name="puri"></param>
    Private Async Function FetchHtml(puri As Uri) As Task
        ' No events are raised for a missing url.
        If puri Is Nothing Then Return

        '
        ' cancel any pending requests (in case we are clicking on an anchor quickly
        ' or when we click stop button!
        '

        Mhttpclient.CancelPendingRequests()
        ' The cancel above must come first; otherwise an earlier response could still arrive and
        ' replace this page.
        RaiseEvent XStartsDownloading(Me, New EventArgs())

        Dim shtml As String = Nothing
        Try
            ' A cancel from a later fetch or from StopLoading ends here as TaskCanceledException.
            shtml = Await Mhttpclient.GetStringAsync(puri)
            RaiseEvent XEndsDownloading(Me, New EventArgs())

            ' The stylesheet lines are added before LoadDocument, so the cache holds the changed
            ' html.
            shtml = AddCss(shtml)
            Me.LoadDocument(shtml, puri)

        Catch ex As System.Threading.Tasks.TaskCanceledException
            '
            ' do nothing, this event comes from the user clicking so fast on some link
            ' that the code cancels the request of the previous click, and executes the latest click.
            ' we just need the event to ensure that the circular progress dials are hidden
            ' and the task bar is restored
            '

            RaiseEvent XDocumentLoadedOrCancelled(Me, EventArgs.Empty)

        Catch ex As Exception
            ' Errors end the download, show a message and still raise the completion event so the
            ' progress indicators are reset.
            RaiseEvent XEndsDownloading(Me, New EventArgs())
            FileDialogService.ShowMessage(Nothing, ex.Message, CStr(EncodedStrings.DecodeString004()), FileDialogService.FileDialogMode.OK, FileDialogService.FileFilterKind.Error, Nothing)
            RaiseEvent XDocumentLoadedOrCancelled(Me, EventArgs.Empty)

        End Try
    End Function

    Private Function AddCss(phtml As String) As String
        '
        ' no need to add css
        '

        If Not phtml.Contains(CStr(EncodedStrings.DecodeString070())) Then Return phtml

        '
        ' since our css are to be added inside the header construct
        ' then first remove bracketing tags so that we can later add then nested anyway
        '

        phtml = phtml.Replace(CStr(EncodedStrings.DecodeString071()), String.Empty)
        ' Every occurrence of both tags is removed, not only the first.
        phtml = phtml.Replace(CStr(EncodedStrings.DecodeString072()), String.Empty)

        '
        ' now add them nested, and add a bit of text formating
        '

        Dim s As String = CStr(EncodedStrings.DecodeString073()) & Environment.NewLine
        s &= CStr(EncodedStrings.DecodeString074()) & Environment.NewLine
        s &= CStr(EncodedStrings.DecodeString075()) & Environment.NewLine
        s &= CStr(EncodedStrings.DecodeString076()) & Environment.NewLine
        s &= CStr(EncodedStrings.DecodeString077())
        s &= CStr(EncodedStrings.DecodeString078())
        ' The block goes before every occurrence of this marker. Without the marker only the tag
        ' removal takes effect.
        phtml = phtml.Replace(CStr(EncodedStrings.DecodeString079()), s & Environment.NewLine & CStr(EncodedStrings.DecodeString079()))

        '
        ' all done, return new html
        '

        Return phtml
    End Function

    ''' <summary>
    ''' Load url and show the html
    ''' </summary>
    ''' <param name="purl">the URL to open</param>
    ''' <param name="padd">use the cached html if there is one</param>
    Private Async Sub LoadUrl(purl As Uri, padd As Boolean)
        If purl Is Nothing Then Return

        '
        ' We try first to see if this uri is already in the dictionary
        '

        Dim shtml As String = Nothing

        '
        ' if found, then load content and exit sub!
        '

        If padd AndAlso Mdictionary.TryGetValue(purl, shtml) Then
            ' A cached page that is already current is not shown again, and no event is raised.
            If purl = Muri Then Return

            '
            ' show content
            '

            Me.LoadDocument(shtml, purl)
            Return
        End If

        '
        ' nope, we need to get the page from the network
        '

        Await FetchHtml(purl)
    End Sub

    Private Sub OnDocumentLoaded(ByVal sender As Object, ByVal e As WebViewLoadedEventArgs)
        RaiseDocumentLoadedOrCancelled()
    End Sub

    Private Sub RaiseDocumentLoadedOrCancelled()
        RaiseEvent XDocumentLoadedOrCancelled(Me, EventArgs.Empty)
    End Sub

End Class
End Namespace
