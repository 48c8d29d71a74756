Imports System.Net
Imports System.Threading

Public Class WebViewTests
    Private Shared Function H(n As Integer) As String
        ' The number is padded to three digits, so 70 reads the property DecodeString070.
        Return CStr(GetType(EncodedStrings).GetProperty($"DecodeString{n:000}").GetValue(Nothing))
    End Function

    ' Answers at most count requests on 127.0.0.1 with page(path, request number); Nothing is a 404.
    Private Shared Function Serve(count As Integer, page As Func(Of String, Integer, String)) As HttpListener
        ' Binding to port 0 lets the OS pick a free port, which is released for the listener to
        ' take.
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Dim server As New HttpListener()
        server.Prefixes.Add($"http://127.0.0.1:{port}/")
        server.Start()
        ' A background thread answers exactly count requests and then ends; a failure, such as the
        ' listener closing, ends it quietly.
        Call New Thread(Sub()
                            Try
                                For n = 1 To count
                                    Dim c = server.GetContext()
                                    Dim body = page(c.Request.Url.AbsolutePath, n)
                                    ' A missing body answers 404 with an empty body.
                                    If body Is Nothing Then c.Response.StatusCode = 404
                                    c.Response.OutputStream.Write(Text.Encoding.UTF8.GetBytes(If(body, "")))
                                    c.Response.Close()
                                Next
                            Catch
                            End Try
                        End Sub) With {.IsBackground = True}.Start()
        Return server
    End Function

    Private Shared Function At(server As HttpListener, path As String) As Uri
        ' The prefix already ends in "/", so paths are given without a leading slash.
        Return New Uri(server.Prefixes.First() & path)
    End Function

    Private Shared Sub Until(cond As Func(Of Boolean))
        ' The condition is tried for up to 300 × 50 ms = 15 s, then asserted once more so that a
        ' timeout fails the test.
        For i = 1 To 300
            If cond() Then Exit For
            Wait(50)
        Next
        Assert.True(cond())
    End Sub

    ' Runs action on the UI loop, waits for the next loaded event and gives the text the view shows.
    Private Shared Function Shown(v As WebView, loaded As Integer(), action As Action) As String
        ' The count is taken before the action, so only a load event that comes after it is
        ' awaited.
        Dim before = loaded(0)
        Run(action)
        Until(Function() loaded(0) > before)
        Return Run(Function() v.ExecuteScript("return document.body.textContent"))
    End Function

    Private Shared Function Counted(v As BrowserControlAdapter) As Integer()
        ' The slots count loads-or-cancels, download starts and download ends.
        Dim n = New Integer(2) {}
        AddHandler v.XDocumentLoadedOrCancelled, Sub() n(0) += 1
        AddHandler v.XStartsDownloading, Sub() n(1) += 1
        AddHandler v.XEndsDownloading, Sub() n(2) += 1
        Return n
    End Function

    <Fact>
    Public Sub DownloadWebViewFetchesAddsCssCachesAndKeepsHistory()
        Dim a = $"{H(70)} {H(71)}{H(79)} {H(66)}one {H(68)}"
        Dim withCss = a.Replace(H(71), "").Replace(H(79), String.Join(vbLf, H(73), H(74), H(75), H(76), H(77) & H(78), H(79)))
        Dim b = Function(n As Integer) $"{H(66)}{H(66)}{H(71)}{H(79)} n{n}"
        ' Request numbers drive the page: the first request is "/a", then b(2) and b(3).
        Using server = Serve(3, Function(p, n) If(p = "/a", a, b(n)))
            Dim v = Run(Function() New DownloadWebView())
            Dim ev = Counted(v)
            Assert.Equal("", v.GetDivContent("x"))
            Assert.Equal(withCss, Shown(v, ev, Sub() v.NavigateTo(At(server, "a"))))
            Assert.Equal("one ", v.GetDivContent("x"))
            ' The second request made to the server is this one, so the page shows n2.
            Assert.Equal(b(2), Shown(v, ev, Sub() v.NavigateTo(At(server, "b"))))
            Assert.Equal("", v.GetDivContent("x"))
            ' A reload fetches again, which is the third request.
            Assert.Equal(b(3), Shown(v, ev, Sub() v.Reload()))
            Assert.Equal(withCss, Shown(v, ev, Sub() v.GoBack()))
            Assert.Equal(At(server, "a"), v.GetCurrentUrl())
            Assert.True(v.CanGoForward)
            Assert.Equal(b(3), Shown(v, ev, Sub() v.GoForward()))
            Assert.Equal(withCss, Shown(v, ev, Sub() v.NavigateTo(At(server, "a"))))
            ' Six pages were shown but only three downloads ran: back, forward and the second
            ' visit to "a" were served from the cache.
            Assert.Equal({3, 3}, {ev(1), ev(2)})
            ' A new navigation clears the forward history.
            Assert.False(v.CanGoForward)
            Run(Sub() v.Dispose())
        End Using
    End Sub

    <Fact>
    Public Sub DownloadWebViewReportsAFailedFetchAndStops()
        Using server = Serve(2, Function(p, n)
                                    If p <> "/slow" Then Return Nothing
                                    Thread.Sleep(1500)
                                    Return "late"
                                End Function)
            Dim v = Run(Function() New DownloadWebView())
            Dim ev = Counted(v)
            Dim shown As String() = Nothing
            ' The answer is registered before the navigation that raises the error box.
            AnswerNextDialog(Of Gtk.MessageDialog)(Gtk.ResponseType.Ok, Sub(d) shown = {d.Title, d.Text})
            Run(Sub() v.NavigateTo(At(server, "missing")))
            Until(Function() ev(0) = 1)
            Assert.StartsWith(H(4), shown(0))
            Assert.Contains("404", shown(1))
            ' The failed fetch still counts one load, one start and one end.
            Assert.Equal({1, 1, 1}, ev)
            Run(Sub() v.NavigateTo(At(server, "slow")))
            Wait(300)
            ' The stop comes at about 300 ms, well before the slow page's 1.5 s reply.
            Run(Sub() v.StopLoading())
            Until(Function() ev(0) = 2)
            ' The wait outlasts the late reply, showing that it adds no further events.
            Wait(2000)
            Assert.Equal({2, 2, 2}, ev)
            Assert.Null(v.GetCurrentUrl())
            Run(Sub() v.Dispose())
        End Using
    End Sub

    <Fact>
    Public Sub LegacyWebViewReportsTheLoadOnceAndWrapsScripts()
        Dim v = Run(Function() New LegacyWebView())
        Dim ev = Counted(v)
        Assert.Equal("shown", Shown(v, ev, Sub() v.ShowHtml("<p>shown</p>")))
        ' Valid only between the prefix (a label, then the name DecodeString094) and the suffix ("0?hidden:DecodeString095").
        Assert.Equal("42", Run(Function() v.RunScript("=6;var hidden,DecodeString095=DecodeString094*7;return 0?")))
        Wait(500)
        ' Running the script causes no second loaded event.
        Assert.Equal(1, ev(0))
        Run(Sub() v.Dispose())
    End Sub
End Class
