Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Threading
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Content
Imports Xunit

''' <summary>
''' The link checker, asked to check one page, reads it from a web server on 127.0.0.1, tidies it
''' into XHTML and requests each link: broken ones are reported once, others not at all.
''' </summary>
Public Class LinkCheckerTests

    ''' <summary>
    ''' The page has one good link, the same broken relative link twice, an image, a mailto link,
    ''' unclosed p, br and img tags, an Office o:p element and an &amp;nbsp;, so it must be tidied
    ''' before its links can be read.
    ''' </summary>
    Private Const Page As String = "<html><head><title>Links</title></head><body>" &
        "<p>Fish &amp; chips&nbsp;<a href=""/good.html"">good</a>" &
        "<p><a href=""missing.html"">gone</a> <a href=""missing.html"">gone again</a>" &
        "<img src=""/img/ok.gif""><a href=""mailto:someone@example.org"">mail</a>" &
        "<br><o:p></o:p></body></html>"

    <Fact>
    Public Sub ReportsTheBrokenLinksOfAPageOnce()
        Dim port As Integer
        ' Binding to port 0 lets the system pick a free port. The probe is stopped straight away
        ' so HttpListener can take that port.
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Dim requested As New List(Of String)
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        ' Each path the server sees is recorded under a lock, because the server thread writes the
        ' list while the test thread reads it later. Only the page, good.html and the image answer
        ' 200, and everything else gets 404. HEAD requests get no body. Closing the listener makes
        ' GetContext throw, and the two Catch blocks end the loop quietly.
        Dim server As New Thread(Sub()
                                     Try
                                         While listener.IsListening
                                             Dim context As HttpListenerContext = listener.GetContext()
                                             Dim path As String = context.Request.Url.AbsolutePath
                                             SyncLock requested
                                                 requested.Add(path)
                                             End SyncLock
                                             Dim body As String = If(path = "/page.html", Page, "ok")
                                             context.Response.StatusCode = If(path = "/page.html" OrElse path = "/good.html" OrElse path = "/img/ok.gif", 200, 404)
                                             Dim bytes As Byte() = Text.Encoding.UTF8.GetBytes(body)
                                             If context.Request.HttpMethod <> "HEAD" Then context.Response.OutputStream.Write(bytes, 0, bytes.Length)
                                             context.Response.Close()
                                         End While
                                     Catch ex As HttpListenerException
                                     Catch ex As ObjectDisposedException
                                     End Try
                                 End Sub) With {.IsBackground = True}
        server.Start()

        ' A trailing separator is added because PhysicalAppPath is used as a folder; the folder is
        ' deleted in the Finally block.
        Dim reportDir As String = Path.Combine(Path.GetTempPath(), "linkcheck-" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(reportDir)
        Dim ri As New EkRequestInformation() With {.PhysicalAppPath = reportDir, .SitePath = "/", .ApplicationPath = "/workarea/", .HostPort = "80", .HostSSLPort = "443"}
        ' getInstance hands back the checker, while CheckURL and ThreadLog are Shared and read
        ' straight off the class.
        Dim checker As EkThreads.URLCheckerClass = EkThreads.URLCheckerClass.getInstance()
        Try
            EkThreads.URLCheckerClass.CheckURL = "http://127.0.0.1:" & port & "/page.html"
            checker.Start(ri, "127.0.0.1:" & port)
            Dim deadline As Date = Date.UtcNow.AddSeconds(60)
            ' Polls every 100 ms and gives up after 60 seconds; the assertion below then reports
            ' whether the check finished.
            While Not EkThreads.URLCheckerClass.ThreadLog.CheckCompleted AndAlso Date.UtcNow < deadline
                Thread.Sleep(100)
            End While

            Dim log As Contracts.Link.BadLinkResponse = EkThreads.URLCheckerClass.ThreadLog
            ' If the check did not finish, the exceptions in the log become the failure message.
            Assert.True(log.CheckCompleted, String.Join("; ", log.Exceptions))
            Assert.EndsWith("/missing.html", Assert.Single(log.BadLinks).Url)
            ' The repeated broken link is counted but requested once (HEAD, then GET); the mail link is neither.
            Assert.Equal(4, log.TotalLinkChecked)
            SyncLock requested
                Assert.Equal(2, requested.Where(Function(p) p = "/missing.html").Count())
                Assert.Contains("/good.html", requested)
                Assert.Contains("/img/ok.gif", requested)
            End SyncLock
        Finally
            ' The worker sits in the private field threadMain; it is aborted so it cannot outlive
            ' the test when the deadline passed.
            Dim worker As Thread = CType(GetType(EkThreads.URLCheckerClass).GetField("threadMain", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(checker), Thread)
            If worker IsNot Nothing Then worker.Abort()
            listener.Close()
            Directory.Delete(reportDir, True)
        End Try
    End Sub

End Class
