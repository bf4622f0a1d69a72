' Runs a background link checker that fetches pages or walks stored CMS items, turns their HTML
' into XHTML, pulls URL-bearing attributes out of it, probes each URL over HTTP and records
' failures in a shared report that is serialized to JSON on disk. Start prepares cookies, base
' URLs and exclusions, then launches one low-priority worker running MainThread, which polls
' SpinupRequested once a second and performs a run whenever it is set. Shared fields such as the
' counters, ThreadStatus, Cancel, CheckURL and the report object are how request threads and the
' worker talk to each other. SetCurrentURLTitle must precede LogBadLink for each checked object so
' failures are attributed to it.
Imports System.Configuration
Imports System.Text.RegularExpressions
Imports System.Text
Imports System.Threading
Imports System.Web
Imports System.Net
Imports System.IO
Imports System.Xml
Imports System.Collections.Specialized
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Contracts.Link
Imports Jallavik.Cms.DataIO
Imports Newtonsoft.Json

''' <summary>
''' Container for the link-checker class; it holds no members of its own.
''' </summary>
Public Class EkThreads
    ''' <summary>
    ''' Single shared instance, created in the shared constructor and handed out by getInstance,
    ''' owning the worker thread and the per-run HTTP state.
    ''' </summary>
    Public Class URLCheckerClass
        ''' <summary>
        ''' Set True when MainThread starts and False when it leaves through a non-abort exception;
        ''' Start uses it together with the thread's liveness to decide whether a new worker is
        ''' needed.
        ''' </summary>
        Private ThreadOk As Boolean = False
        Private threadMain As Thread = Nothing
        Private client As WebClient = Nothing
        Private cookies As CookieContainer = Nothing
        Private refContentRW As EkContentRW = Nothing
        Private refContent As EkContent = Nothing
        Private AppPath As String = ""
        Private ReportDir As String = ""
        Private siteURL As String = ""
        Private CurrentURL As String = ""
        ''' <summary>
        ''' Substrings read from the excludes file; any URL containing one, compared
        ''' case-insensitively, is skipped. ExcludedPaths keeps each skipped URL so it is reported
        ''' in ExcludeLinks only once.
        ''' </summary>
        Private ExcludePaths As New List(Of String)
        Private ExcludedPaths As New List(Of String)
        ''' <summary>
        ''' One-based page number for the paged content query. Only Start resets it to 1; the worker
        ''' advances it page by page.
        ''' </summary>
        Private m_pageIndex As Integer = 1
        ''' <summary>
        ''' Rows requested per page; a page with fewer rows than this ends the content pass.
        ''' </summary>
        Private m_pageSize As Integer = 50

        ''' <summary>
        ''' Report for the current run. Start and MainThread replace it with a new object, so a
        ''' caller holding an earlier reference keeps seeing the old run.
        ''' </summary>
        Private Shared m_badLinkResponse As New BadLinkResponse()
        ''' <summary>
        ''' True until the first failure of the current object is logged; only that entry carries
        ''' the object's title and edit URL, and later entries leave both blank.
        ''' </summary>
        Private Shared FirstBadLink As Boolean = True
        Private Shared CheckURLTitle As String = ""
        Private Shared CheckURLID As String = Nothing
        Private Shared CheckType As String = ""
        Private Shared EditURL As String = Nothing
        Private Shared ReportFileName As String = "ekbadlinkrpt.json.html"
        Private Shared m_RequestInfo As EkRequestInformation = Nothing
        ''' <summary>
        ''' Created on first use in HTML2XHTML and reused for every later conversion.
        ''' </summary>
        Private WithEvents tidydoc As TidyNet.Tidy = Nothing

        Public Shared WorkareaURL As String = ""
        ''' <summary>
        ''' When set, a run checks only this one page; when Nothing, it crawls content, smart form
        ''' designs, menu items and templates.
        ''' </summary>
        Public Shared CheckURL As String = Nothing
        ''' <summary>
        ''' Set by Start and consumed by the worker loop, which clears it when it begins a run.
        ''' </summary>
        Public Shared SpinupRequested As Boolean = False
        Public Shared ThreadStatus As String = Nothing
        Public Shared ThreadRunning As Boolean = False
        ''' <summary>
        ''' Polled before each object in a full crawl and after each attribute in CheckXHTML to stop
        ''' the run.
        ''' </summary>
        Public Shared Cancel As Boolean = False

        ''' <summary>
        ''' Reset to zero at the start of each run and copied into the report when a bad link is
        ''' logged and at the end of the run.
        ''' </summary>
        Public Shared CountLinksChecked As Long = 0
        Public Shared CountBadLinks As Long = 0
        Public Shared CountObjsChecked As Long = 0

        Private Shared ReadOnly m_instance As URLCheckerClass = Nothing
        ''' <summary>
        ''' Defaults for the request headers; the shared constructor replaces them with app settings
        ''' when present.
        ''' </summary>
        Private Shared ReadOnly BadLinkCheckUserAgent As String = "Mozilla/5.0 (compatible; MSIE 8.0; Windows NT 6.1; Trident/5.0)"
        Private Shared ReadOnly BadLinkCheckAcceptType As String = "application/x-ms-application, image/jpeg, application/xaml+xml,image/gif, image/pjpeg, application/x-ms-xbap, application/vnd.ms-excel, application/vnd.ms-powerpoint, application/msword, */*"
        Private Shared ReadOnly Debug As Boolean = False
        ''' <summary>
        ''' Upper bound on bad links; CheckThrowStopException aborts once CountBadLinks exceeds it,
        ''' so with 1000 the run stops at the next object after the 1001st failure. Zero or less
        ''' disables the limit.
        ''' </summary>
        Private Shared ReadOnly MaxErrors As Long = 1000

        ''' <summary>
        ''' Read-only shared fields can still be assigned here. Each setting is applied only when
        ''' its key exists and is non-empty; a debug or max-errors value that does not parse makes
        ''' Convert throw inside the type initializer.
        ''' </summary>
        Shared Sub New()
            m_instance = New URLCheckerClass()
            If Not ConfigurationManager.AppSettings.Item("BadLinkCheckUserAgent") Is Nothing Then
                If Not String.IsNullOrEmpty(Convert.ToString(ConfigurationManager.AppSettings.Item("BadLinkCheckUserAgent"))) Then
                    BadLinkCheckUserAgent = Convert.ToString(ConfigurationManager.AppSettings.Item("BadLinkCheckUserAgent"))
                End If
            End If
            If Not ConfigurationManager.AppSettings.Item("BadLinkCheckAcceptType") Is Nothing Then
                If Not String.IsNullOrEmpty(Convert.ToString(ConfigurationManager.AppSettings.Item("BadLinkCheckAcceptType"))) Then
                    BadLinkCheckAcceptType = Convert.ToString(ConfigurationManager.AppSettings.Item("BadLinkCheckAcceptType"))
                End If
            End If
            If Not ConfigurationManager.AppSettings.Item("BadLinkCheckDebugEnabled") Is Nothing Then
                If Not String.IsNullOrEmpty(Convert.ToString(ConfigurationManager.AppSettings.Item("BadLinkCheckDebugEnabled"))) Then
                    Debug = Convert.ToBoolean(ConfigurationManager.AppSettings.Item("BadLinkCheckDebugEnabled"))
                End If
            End If
            If Not ConfigurationManager.AppSettings.Item("BadLinkCheckMaxErrors") Is Nothing Then
                If Not String.IsNullOrEmpty(Convert.ToString(ConfigurationManager.AppSettings.Item("BadLinkCheckMaxErrors"))) Then
                    MaxErrors = Convert.ToInt32(ConfigurationManager.AppSettings.Item("BadLinkCheckMaxErrors"))
                End If
            End If
        End Sub

        Public Shared Function getInstance() As URLCheckerClass
            Return m_instance
        End Function
        ''' <summary>
        ''' Gives callers the live report object so they can read progress while the worker fills
        ''' it.
        ''' </summary>
        Public Shared Property ThreadLog() As BadLinkResponse
            Get
                Return m_badLinkResponse
            End Get
            Set(ByVal value As BadLinkResponse)
                m_badLinkResponse = value
            End Set
        End Property

        ''' <summary>
        ''' Prepares state for a run and requests it. If a worker thread is already alive, setting
        ''' SpinupRequested is enough for that thread to start the run; otherwise a new thread is
        ''' created.
        ''' </summary>
        Public Sub Start(ByVal reqinfo As EkRequestInformation, ByVal hostandport As String)
            ' Marked running immediately so a caller polling right after Start does not see the
            ' previous idle state before the worker picks up the request.
            ThreadRunning = True
            m_badLinkResponse = New BadLinkResponse()
            client = New WebClient()
            cookies = New CookieContainer()
            'retrieve and add the ecm cookie
            If HttpContext.Current IsNot Nothing _
            AndAlso HttpContext.Current.Request IsNot Nothing _
            AndAlso HttpContext.Current.Request.Cookies("ecm") IsNot Nothing _
            AndAlso HttpContext.Current.Request.Cookies("ecm").Values.Count > 1 Then
                ' Only taken when the request carries an "ecm" cookie with more than one subkey,
                ' so the checker's requests are sent with the caller's session cookie.
                Dim cookieecm As New HttpCookie("ecm")
                cookieecm = HttpContext.Current.Request.Cookies("ecm")

                ' System.Net.Cookie rejects unquoted commas in a value, so they become dashes; an
                ' extra badlinkreport=true subkey is appended and the domain comes from the
                ' cookie's "dm" subkey.
                Dim objCookie As New Cookie With {.Name = cookieecm.Name, .Value = cookieecm.Value.Replace(",", "-")}
                objCookie.Value += "&badlinkreport=true"
                objCookie.Domain = cookieecm.Item("dm")
                objCookie.Expires = cookieecm.Expires

                ' The container is attached to every request in WebGet.
                cookies.Add(objCookie)
            End If

            refContentRW = New EkContentRW(reqinfo)
            refContent = New EkContent(reqinfo)
            ' The scheme is https only when the host port equals the configured SSL port; both
            ' site and workarea URLs use the same scheme.
            If reqinfo.HostPort = reqinfo.HostSSLPort Then
                siteURL = "https://"
                WorkareaURL = "https://"
            Else
                siteURL = "http://"
                WorkareaURL = "http://"
            End If

            ' Base URLs are scheme plus host and port plus the site or application path; siteURL
            ' becomes the base for full crawls and WorkareaURL the prefix of every edit link.
            siteURL += hostandport & reqinfo.SitePath
            WorkareaURL += hostandport & reqinfo.ApplicationPath

            ' Report, excludes and links files are built by plain concatenation onto this path, so
            ' it has to end with a directory separator.
            ReportDir = reqinfo.PhysicalAppPath
            AppPath = reqinfo.ApplicationPath
            m_badLinkResponse = New BadLinkResponse()
            m_pageIndex = 1

            Cancel = False
            SpinupRequested = True
            ' A new thread is made only when no worker exists, it has died, or it reported failure
            ' through ThreadOk.
            If Not ThreadOk OrElse threadMain Is Nothing OrElse Not threadMain.IsAlive Then
                Try
                    ' Each non-blank trimmed line of the excludes file becomes an exclusion
                    ' substring; a missing or unreadable file is silently ignored.
                    Using sr As StreamReader = File.OpenText(ReportDir & "ekbadlinkrpt.excludes")
                        Do While sr.Peek() <> -1
                            Dim Item As String = sr.ReadLine().Trim()
                            If Item <> "" Then
                                ExcludePaths.Add(Item)
                            End If
                        Loop
                    End Using
                Catch ex As Exception
                End Try

                ' Removes the previous run's log of checked links; CheckURLOK recreates it by
                ' appending.
                If File.Exists(ReportDir & "ekbadlinkrpt.links") Then
                    Try
                        File.Delete(ReportDir & "ekbadlinkrpt.links")
                    Catch ex As Exception
                        EkException.LogException(ex, EventLogEntryType.Warning)
                    End Try
                End If

                ThreadStatus = (New EkMessageHelper(m_RequestInfo)).GetMessage("status starting")

                ' MainThread takes an HttpContext while the thread start passes an Object, so the
                ' context of the requesting page is carried over to the worker.
                threadMain = New Thread(AddressOf Me.MainThread)
                ' Lowest priority keeps the crawl from competing with request threads.
                threadMain.Priority = ThreadPriority.Lowest
                threadMain.SetApartmentState(ApartmentState.STA)
                threadMain.Start(DirectCast(HttpContext.Current, Object))
            End If
        End Sub

        ''' <summary>
        ''' Records which object is being checked; later LogBadLink calls tag their entries with
        ''' these values, and the next failure again carries the title.
        ''' </summary>
        Private Sub SetCurrentURLTitle(ByVal title As String, ByVal urlforedit As String, ByVal id As String, ByVal type As String)
            CheckURLTitle = title
            CheckURLID = id
            EditURL = urlforedit
            FirstBadLink = True
            CheckType = type
        End Sub

        ''' <summary>
        ''' Counters are copied into the report before CountBadLinks is incremented, so
        ''' TotalLinkBroken trails by one until the final totals are written.
        ''' </summary>
        Private Sub LogBadLink(ByVal msg As String, ByVal url As String, ByVal errorcontext As String)
            m_badLinkResponse.TotalLinkBroken = CountBadLinks
            m_badLinkResponse.TotalLinkChecked = CountLinksChecked
            m_badLinkResponse.TotalObjectChecked = CountObjsChecked
            If FirstBadLink Then
                m_badLinkResponse.BadLinks.Add(New BadLink(EkFunctions.HtmlEncode(url), CheckURLID, msg, CheckType, errorcontext, FirstBadLink, CheckURLTitle, EditURL))
                FirstBadLink = False
            Else
                m_badLinkResponse.BadLinks.Add(New BadLink(EkFunctions.HtmlEncode(url), CheckURLID, msg, CheckType, errorcontext, FirstBadLink, "", ""))
            End If
            CountBadLinks = CountBadLinks + 1
            ' Persists the report after every tenth failure so a long crawl leaves partial results
            ' on disk.
            If (CountBadLinks Mod 10) = 0 Then
                WriteToDisk()
            End If
        End Sub

        Private Sub ParseURL(ByVal url As String, ByRef domainuri As String, ByRef rooturi As String)
            Dim Uri As System.Uri = New System.Uri(url)
            rooturi = Uri.AbsoluteUri
            Dim slash As Integer = rooturi.LastIndexOf("/")
            ' Cuts after the last slash, so the page name and anything after it are dropped while
            ' the trailing slash stays.
            If slash > 0 Then
                rooturi = rooturi.Substring(0, slash + 1)
            End If
            domainuri = rooturi
            Dim index As Integer = domainuri.IndexOf("://")
            ' Skips past "://" and cuts at the first slash after the host, leaving no trailing
            ' slash on domainuri.
            If index > 0 Then
                index = index + 3
                index = domainuri.IndexOf("/", index)
                If index > 0 Then
                    domainuri = domainuri.Substring(0, index)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Comments and simple script blocks are stripped with regular expressions before Tidy
        ''' runs, so links inside them are never checked. The script pattern only removes tags whose
        ''' attributes are type, charset, defer or language in double quotes; other script tags are
        ''' left to Tidy.
        ''' </summary>
        Private Function HTML2XHTML(ByVal html As String) As String
            html = Regex.Replace(html, "<!--[\s\S]*?-->", "")
            html = Regex.Replace(html, "<script(\s(type|charset|defer|language)=" & Chr(34) & "[^" & Chr(34) & "]*" & Chr(34) & ")*>[\s\S]*?</script[^>]*>", "", RegexOptions.IgnoreCase)
            ' Text from the closing html tag onward is dropped, leaving Tidy to close the
            ' document.
            Dim htmlEnd As Integer = html.ToLower.IndexOf("</html>")
            If htmlEnd > 0 Then
                html = html.Substring(0, htmlEnd)
            End If

            Dim result As String = Nothing
            If tidydoc Is Nothing Then
                tidydoc = New TidyNet.Tidy()
            End If

            ' DocType and NumEntities are each assigned twice; the later values, Omit and True,
            ' are the ones in effect when Parse runs.
            tidydoc.Options.RawOut = False
            tidydoc.Options.CharEncoding = TidyNet.CharEncoding.UTF8
            tidydoc.Options.DocType = TidyNet.DocType.Auto
            tidydoc.Options.TidyMark = False
            tidydoc.Options.Word2000 = True
            tidydoc.Options.QuoteNbsp = True
            tidydoc.Options.QuoteAmpersand = True
            tidydoc.Options.NumEntities = False
            tidydoc.Options.QuoteMarks = True
            tidydoc.Options.Xhtml = True
            tidydoc.Options.XmlOut = True
            tidydoc.Options.MakeClean = True
            tidydoc.Options.DocType = TidyNet.DocType.Omit
            tidydoc.Options.NumEntities = True
            ' Tidy's messages are gathered here but not read afterwards.
            Dim tmc As TidyNet.TidyMessageCollection = New TidyNet.TidyMessageCollection()
            Using msInput As New MemoryStream()
                Using msOutput As New MemoryStream()
                    ' The HTML is passed through memory streams as UTF-8 and the output decoded as
                    ' UTF-8, matching CharEncoding above.
                    Dim data As Byte() = System.Text.Encoding.UTF8.GetBytes(html)
                    msInput.Write(data, 0, data.Length)
                    msInput.Position = 0
                    tidydoc.Parse(msInput, msOutput, tmc)
                    msOutput.Position = 0
                    result = System.Text.Encoding.UTF8.GetString(msOutput.ToArray)
                End Using
            End Using

            If Debug Then
                m_badLinkResponse.DebugInfo.Add(String.Format("{0}:{1}-{2}", DateTime.UtcNow.ToString(), "XHTML Conversion Errors ", Common.EkFunctions.HtmlEncode(result)))
            End If
            Return result
        End Function

        ''' <summary>
        ''' Fetches a URL and returns its body, or an empty string when readAllResponse is False.
        ''' url is ByRef: its trailing slash is removed and, after a response, it is replaced with
        ''' the final response URI, so redirects show up in the caller's variable. Failures are
        ''' rethrown as WebException.
        ''' </summary>
        Private Function WebGet(ByRef url As String, ByVal logerrors As Boolean, ByVal probeonly As Boolean, Optional ByVal readAllResponse As Boolean = True) As String
            Try
                If Debug Then
                    m_badLinkResponse.DebugInfo.Add(String.Format("{0}:{1}-{2}", DateTime.UtcNow.ToString(), "Checking ", url))
                End If

                ' A URL ending in a path such as /a/ is requested as /a.
                If url.EndsWith("/") Then
                    url = url.Remove(url.Length - 1)
                End If

                Dim req As HttpWebRequest = DirectCast(HttpWebRequest.Create(url), HttpWebRequest)
                req.UserAgent = BadLinkCheckUserAgent
                req.Accept = BadLinkCheckAcceptType
                req.CookieContainer = cookies
                ' A probe uses HEAD so no body is transferred.
                If probeonly Then
                    req.Method = "HEAD"
                End If
                ' HTTP/1.0 without keep-alive gives each request its own connection.
                req.ProtocolVersion = HttpVersion.Version10
                req.KeepAlive = False
                req.Proxy = HttpWebRequest.DefaultWebProxy

                Dim result As String = String.Empty
                Using res As HttpWebResponse = DirectCast(req.GetResponse(), HttpWebResponse)
                    ' Statuses of 400 and above are turned into a WebException carrying the
                    ' response, the same path as a transport failure.
                    If res.StatusCode >= 400 Then
                        Dim status = CType(res.StatusCode, WebExceptionStatus)
                        Throw New WebException(url, Nothing, status, res)
                    End If
                    url = res.ResponseUri.AbsoluteUri
                    If readAllResponse Then
                        Using sr As New StreamReader(res.GetResponseStream())
                            result = sr.ReadToEnd()
                        End Using
                    End If
                End Using
                Return result
            Catch ex As WebException
                ' In debug mode the failure is recorded either as no response or as the numeric
                ' status and description.
                If Debug Then
                    Dim res As HttpWebResponse = DirectCast(ex.Response, HttpWebResponse)
                    If res Is Nothing Then
                        m_badLinkResponse.DebugInfo.Add(String.Format("{0}:{1}-{2}", DateTime.UtcNow.ToString(), "Not responding", url))
                    Else
                        m_badLinkResponse.DebugInfo.Add(String.Format("{0}:{1}-{2}", DateTime.UtcNow.ToString(), (Convert.ToString(CInt(res.StatusCode)) & " " & res.StatusDescription), url))
                    End If
                End If
                ' The error response is closed before rethrowing so its connection is released.
                If Not ex.Response Is Nothing Then
                    ex.Response.Close()
                End If
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Full GET of a page followed by conversion to XHTML; fetch errors propagate to the
        ''' caller.
        ''' </summary>
        Private Function GetXHTML(ByVal url As String) As String
            Dim html As String = Nothing
            Dim xhtml As String = Nothing

            html = WebGet(url, True, False)
            If Not html Is Nothing Then
                xhtml = HTML2XHTML(html)
            End If
            Return xhtml
        End Function

        ''' <summary>
        ''' Returns True for excluded URLs, skipped schemes and reachable links, and False for links
        ''' already known bad in this document or failing both probes. Exclusions are checked first,
        ''' so excluded URLs are neither counted nor requested.
        ''' </summary>
        Private Function CheckURLOK(ByVal domainuri As String, ByVal rooturi As String, ByVal url As String, ByVal knownbadlinks As StringDictionary, ByVal errorcontext As String) As Boolean
            For Each Item As String In ExcludePaths
                ' Example: an exclusion "/private" matches "/Private/x.aspx" because both sides
                ' are lower-cased.
                If url.ToLower.IndexOf(Item.ToLower) > -1 Then
                    If Not ExcludedPaths.Contains(url) Then
                        m_badLinkResponse.ExcludeLinks.Add(New ExcludeLink(url, Item))
                        ExcludedPaths.Add(url)
                    End If
                    Return True
                End If
            Next

            ' Fragments, javascript:, mailto: and ftp: links, [srcpath] and brace placeholders,
            ' webresource.axd and logout.ashx are passed without being counted or requested.
            If url.StartsWith("#") <> True And url.EndsWith("#") <> True Then
                If url.StartsWith("javascript:") <> True And url.StartsWith("mailto:") <> True And url.StartsWith("ftp:") <> True Then
                    If url.StartsWith("[srcpath]") <> True And url.StartsWith("{") <> True Then
                        If url.ToLower().Contains("webresource.axd") <> True And url.ToLower().Contains("logout.ashx") <> True Then
                            CurrentURL = url
                            If url.IndexOf("://") < 0 Then
                                If url.StartsWith("/") Then
                                    CurrentURL = domainuri + url
                                Else
                                    CurrentURL = rooturi + url
                                End If
                            End If

                            If Debug Then
                                m_badLinkResponse.DebugInfo.Add(String.Format("{0}:{1}-{2}", DateTime.UtcNow.ToString(), "Link found: ", url))
                            End If

                            ' Counted before the known-bad lookup, so repeats of a failing link
                            ' still add to the checked total.
                            CountLinksChecked = CountLinksChecked + 1

                            ' The dictionary is keyed by the raw attribute value; StringDictionary
                            ' keys are case-insensitive, so the same link in another case also
                            ' counts as known bad.
                            If (Not (knownbadlinks) Is Nothing) Then
                                If knownbadlinks.ContainsKey(url) Then
                                    Return False
                                End If
                            End If

                            Try
                                ' Appends one line per checked link to the links log; a write
                                ' failure is recorded in Exceptions and the check goes on.
                                Using writer As StreamWriter = New StreamWriter(ReportDir & "ekbadlinkrpt.links", True)
                                    writer.WriteLine("Checking link " + url + " in " + CheckType + " " + CheckURLTitle + " " + CheckURLID)
                                    writer.Flush()
                                End Using
                            Catch ex As Exception
                                m_badLinkResponse.Exceptions.Add(String.Format("{0}:{1}", Date.UtcNow, "Error writing to links checked list: " & ex.Message))
                            End Try

                            'try quick probe first
                            Try
                                ' A HEAD probe is tried first; if it fails for any reason a GET is
                                ' tried without reading the body, and only when that fails too is
                                ' the link logged as bad.
                                Try
                                    ' SecurityProtocol is process-wide, so this assignment also
                                    ' applies to every other HttpWebRequest in the application.
                                    ServicePointManager.SecurityProtocol = SecurityProtocolType.SystemDefault
                                    WebGet(CurrentURL, False, True, False)
                                Catch ex2 As Exception
                                    WebGet(CurrentURL, False, False, False)
                                End Try
                            Catch ex As Exception
                                LogBadLink(ex.Message, CurrentURL, errorcontext)
                                If (Not (knownbadlinks) Is Nothing) Then
                                    ' Remembers the failure so later occurrences of the same value
                                    ' in this document return False without another request.
                                    knownbadlinks.Add(url, CurrentURL)
                                End If
                                Return False
                            End Try

                        End If
                    End If
                End If
            End If
            Return True
        End Function

        ''' <summary>
        ''' Parser context naming the XHTML 1.0 Strict doctype, used by GetXHtmlReader.
        ''' </summary>
        Private Function CreateXhtmlContext() As XmlParserContext
            Dim xhtmlNameTable As XmlNameTable = New NameTable()
            Dim xhtmlNamespaceManager As XmlNamespaceManager = New XmlNamespaceManager(xhtmlNameTable)
            Dim xhtmlContext As XmlParserContext = New XmlParserContext(Nothing, xhtmlNamespaceManager, Nothing, XmlSpace.None)
            With xhtmlContext
                .DocTypeName = "html"
                .PublicId = "-//W3C//DTD XHTML 1.0 Strict//EN"
                .SystemId = "http://www.w3.org/TR/xhtml1/DTD/xhtml1-strict.dtd"
            End With
            Return xhtmlContext
        End Function

        ''' <summary>
        ''' Builds an XmlReader over the XHTML text with whitespace and comments skipped, no
        ''' validation, and DTD processing prohibited.
        ''' </summary>
        Private Function GetXHtmlReader(ByVal xhtml As String) As XmlReader
            Dim xhtmlContext As XmlParserContext = Me.CreateXhtmlContext
            Dim xhtmlReadingSettings As XmlReaderSettings = New XmlReaderSettings
            xhtmlReadingSettings.ConformanceLevel = ConformanceLevel.Document
            xhtmlReadingSettings.IgnoreWhitespace = True
            xhtmlReadingSettings.IgnoreComments = True
            xhtmlReadingSettings.ValidationType = ValidationType.None
            xhtmlReadingSettings.DtdProcessing = DtdProcessing.Prohibit

            Dim xhtmlReader As XmlReader = Nothing
            Using xhtmlStream As New StringReader(xhtml)
                xhtmlReader = XmlReader.Create(xhtmlStream, xhtmlReadingSettings, xhtmlContext)
            End Using
            Return xhtmlReader
        End Function

        ''' <summary>
        ''' Each row is an element name followed by the attributes whose values are treated as URLs;
        ''' CheckXHTML walks the rows in this order, so row order sets the order in which links are
        ''' checked.
        ''' </summary>
        Private tagattrs As String()() = {New String() {"script", "src", "for"}, _
 New String() {"a", "href"}, _
 New String() {"area", "href"}, _
 New String() {"frame", "src", "longdesc"}, _
 New String() {"link", "href", "urn"}, _
 New String() {"img", "src", "longdesc", "usemap", "lowsrc", "dynsrc"}, _
 New String() {"q", "cite"}, _
 New String() {"blockquote", "cite"}, _
 New String() {"ins", "cite"}, _
 New String() {"del", "cite"}, _
 New String() {"object", "usemap"}, _
 New String() {"input", "src", "usemap"}, _
 New String() {"iframe", "src", "longdesc"}, _
 New String() {"ilayer", "src"}, _
 New String() {"layer", "src"}, _
 New String() {"fig", "src", "imagemap"}, _
 New String() {"overlay", "src", "imagemap"}, _
 New String() {"meta", "url"}, _
 New String() {"note", "src"}, _
 New String() {"body", "background"}, _
 New String() {"select", "src"}, _
 New String() {"ul", "src"}, _
 New String() {"h1", "src"}, _
 New String() {"h2", "src"}, _
 New String() {"h3", "src"}, _
 New String() {"h4", "src"}, _
 New String() {"h5", "src"}, _
 New String() {"h6", "src"}, _
 New String() {"hr", "src"}, _
 New String() {"table", "src"}, _
 New String() {"td", "src"}, _
 New String() {"th", "src"}, _
 New String() {"tr", "src"}, _
 New String() {"bgsound", "src"}, _
 New String() {"embed", "src"}, _
 New String() {"tr", "src"}, _
 New String() {"tr", "src"}, _
 New String() {"object", "codebase"}}
        ''' <summary>
        ''' Loads the XHTML as XML and checks every URL attribute listed in tagattrs. An empty
        ''' string does nothing. With ignoreRelativePaths, values starting with ".." are skipped.
        ''' Load errors other than WebException reach the caller, which logs them against the
        ''' object.
        ''' </summary>
        Private Sub CheckXHTML(ByVal domainuri As String, ByVal rooturi As String, ByVal xhtml As String, ByVal ignoreRelativePaths As Boolean)

            If xhtml <> "" Then
                ' Fresh per document, so a failing link is reported once per document but again in
                ' another document.
                Dim knownbadlinks As New StringDictionary()
                Dim stringDoc As XmlDocument = New XmlDocument()
                ' No resolver, so loading never fetches external DTDs or entities.
                stringDoc.XmlResolver = Nothing

                Try
                    Try
                        stringDoc.LoadXml(xhtml)
                    Catch ex As WebException
                        Dim res As HttpWebResponse = DirectCast(ex.Response, HttpWebResponse)
                        Throw New Exception("LoadXml Failed with Error " & res.StatusCode.ToString() & " - " & res.StatusDescription)
                    End Try

                    For Each attrs As String() In tagattrs
                        For Each node As XmlNode In stringDoc.GetElementsByTagName(attrs(0))
                            For i As Integer = 1 To UBound(attrs)
                                Dim attr As XmlAttribute = node.Attributes(attrs(i))
                                If (Not (attr) Is Nothing) Then
                                    Dim url As String = attr.Value
                                    If Not (ignoreRelativePaths And url.StartsWith("..")) Then
                                        ' The error context shown in the report is the first 50
                                        ' characters of the element's markup with angle brackets
                                        ' escaped.
                                        Dim cleanOuterXML As String = node.OuterXml
                                        If cleanOuterXML.Length > 50 Then
                                            cleanOuterXML = cleanOuterXML.Substring(0, 50)
                                        End If

                                        cleanOuterXML = cleanOuterXML.Replace("<", "&lt;")
                                        cleanOuterXML = cleanOuterXML.Replace(">", "&gt;")

                                        CheckURLOK(domainuri, rooturi, url, knownbadlinks, cleanOuterXML)
                                    End If
                                End If
                                ' Checked after every listed attribute, even absent ones;
                                ' cancelling here records an exception entry and returns instead
                                ' of throwing.
                                If Cancel Then
                                    m_badLinkResponse.Exceptions.Add(String.Format("{0}:{1}", DateTime.UtcNow, "CMS400.net Link Checker Cancelled"))
                                    Exit Sub
                                End If
                            Next i
                        Next
                    Next

                Finally
                    stringDoc = Nothing
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Called before each object in a full crawl. The exception it throws is not caught inside
        ''' the crawl loops, so it reaches MainThread's outer handler, ending the worker thread; the
        ''' next Start then creates a new one.
        ''' </summary>
        Private Sub CheckThrowStopException()
            If Cancel Then
                SetCurrentURLTitle("", "", "", "")
                Throw New Exception("CMS400.net Link Checker Cancelled")
            End If
            If MaxErrors > 0 AndAlso CountBadLinks > MaxErrors Then
                SetCurrentURLTitle("", "", "", "")
                Throw New Exception("Too many errors!  Aborting...")
            End If
        End Sub

        ''' <summary>
        ''' Worker loop. It sleeps in one-second steps until SpinupRequested is set, resets counters
        ''' and the report, then checks either the single CheckURL page or, in order, paged content,
        ''' smart form designs, menu items and templates, and finally writes totals and status. It
        ''' leaves only by an exception.
        ''' </summary>
        Private Sub MainThread(ByVal context As System.Web.HttpContext)
            Try
                ' Gives code running on this thread the request context of the Start call through
                ' HttpContext.Current.
                HttpContext.Current = context
                ThreadOk = True

                Dim currentLink As String = ""
                Dim domainuri As String
                Dim rooturi As String

                Do While True
                    If (Not (SpinupRequested)) Then
                        Thread.Sleep(1000)
                    Else
                        Cancel = False
                        SpinupRequested = False
                        m_badLinkResponse = New BadLinkResponse()
                        ThreadRunning = True
                        ThreadStatus = "Running..."

                        CountObjsChecked = 0
                        CountLinksChecked = 0
                        CountBadLinks = 0
                        domainuri = ""
                        rooturi = ""

                        If Not (CheckURL) Is Nothing Then
                            currentLink = CheckURL
                            ' Relative links in the single page resolve against that page's own
                            ' directory and host.
                            ParseURL(currentLink, domainuri, rooturi)

                            Dim xhtml As String = Nothing
                            Try
                                ' In single-page mode the URL serves as title and id, and there is
                                ' no edit link.
                                SetCurrentURLTitle(currentLink, Nothing, currentLink, "Web Site")
                                xhtml = GetXHTML(CheckURL)
                                CheckXHTML(domainuri, rooturi, xhtml, False)

                            Catch ex As Exception
                                LogBadLink(ex.Message, CheckURL, Nothing)
                            End Try
                            CountObjsChecked = CountObjsChecked + 1
                        Else
                            Dim done As Boolean = False
                            Dim results As Jallavik.Cms.ContentData() = Nothing
                            Do
                                ' domainuri and rooturi come from siteURL; menu items and
                                ' templates later in the crawl reuse them.
                                currentLink = siteURL

                                ParseURL(currentLink, domainuri, rooturi)

                                ' Pages are requested until one comes back empty or shorter than
                                ' m_pageSize.
                                results = refContentRW.GetLinkCheckContentSince(m_pageSize, m_pageIndex)
                                If (results.Length = 0) Then 'Reached the end of the list
                                    Exit Do
                                Else
                                    'check all html in the results
                                    If Not results Is Nothing Then
                                        For Each content As ContentData In results
                                            CheckThrowStopException()
                                            ' Edit link into the workarea, e.g. id 42 with
                                            ' language 1033 gives
                                            ' edit.aspx?close=true&type=update&id=42&LangType=1033,
                                            ' and the report id becomes "42,1033".
                                            Dim urlforedit As New StringBuilder
                                            urlforedit.Append(WorkareaURL)
                                            urlforedit.Append("edit.aspx?close=true&type=update&id=")
                                            urlforedit.Append(Convert.ToString(content.Id))
                                            urlforedit.Append("&LangType=")
                                            urlforedit.Append(Convert.ToString(content.LanguageId))
                                            currentLink = urlforedit.ToString()
                                            SetCurrentURLTitle(content.Title, currentLink, Convert.ToString(content.Id) & "," & Convert.ToString(content.LanguageId), "Content")

                                            If content.Html.Length > 0 Then
                                                Dim xhtml As String = ""
                                                Dim qlink As String = ""
                                                Try
                                                    ' Type 1 content with a smart form configuration is
                                                    ' already XML and is checked as is; page builder
                                                    ' data is reduced to the HTML of its widgets;
                                                    ' everything else is converted by HTML2XHTML.
                                                    If content.Type = 1 AndAlso content.SubType = EkEnumeration.CMSContentSubtype.Content AndAlso Not IsNothing(content.XmlConfiguration) AndAlso content.XmlConfiguration.Id <> 0 Then
                                                        xhtml = content.Html
                                                    ElseIf content.Type = 1 AndAlso (content.SubType = EkEnumeration.CMSContentSubtype.PageBuilderData Or content.SubType = EkEnumeration.CMSContentSubtype.PageBuilderMasterData) Then
                                                        Dim xDoc As New XDocument()
                                                        xDoc = XDocument.Parse(content.Html)
                                                        Dim query As XElement = Nothing
                                                        Dim widgetDatas As New List(Of XElement)
                                                        Dim widgetHTML As String = ""
                                                        ' Only widgets whose ControlURL contains
                                                        ' StaticContentBlock or Heading contribute; the
                                                        ' inner text of their Settings element is itself
                                                        ' parsed as XML, and the first Value element's text
                                                        ' is appended. With no widgets xhtml stays empty and
                                                        ' nothing is checked.
                                                        widgetDatas = xDoc.Descendants().Where(Function(t) t.Name.LocalName = "WidgetData").ToList()
                                                        If widgetDatas.Count > 0 Then
                                                            For Each widgetData In widgetDatas
                                                                Dim controlURL As String = widgetData.Descendants().FirstOrDefault(Function(t) t.Name.LocalName = "ControlURL").Value
                                                                query = widgetData.Descendants().FirstOrDefault(Function(t) t.Name.LocalName = "Settings" And (controlURL.Contains("StaticContentBlock") Or controlURL.Contains("Heading")))

                                                                If (Not (query) Is Nothing) Then
                                                                    Dim settingsDoc As XDocument
                                                                    settingsDoc = XDocument.Parse(query.Value)
                                                                    Dim value As XElement = settingsDoc.Descendants().FirstOrDefault(Function(t) t.Name.LocalName = "Value")
                                                                    If value IsNot Nothing Then
                                                                        widgetHTML = widgetHTML & value.Value
                                                                    End If
                                                                End If
                                                            Next
                                                            xhtml = HTML2XHTML(widgetHTML)
                                                        End If
                                                    Else
                                                        xhtml = HTML2XHTML(content.Html)
                                                    End If

                                                    Dim contentdomainuri As String = ""
                                                    Dim contentrooturi As String = ""
                                                    ' Relative links in content resolve against the
                                                    ' item's quicklink appended to the site host, and
                                                    ' ".." links are skipped.
                                                    qlink = refContent.GetContentQlink(content.Id, content.FolderId)
                                                    ParseURL(domainuri & qlink, contentdomainuri, contentrooturi)
                                                    CheckXHTML(contentdomainuri, contentrooturi, xhtml, True)

                                                Catch ex As Exception
                                                    LogBadLink(ex.Message, domainuri & qlink, Nothing)
                                                End Try
                                            End If
                                            CountObjsChecked = CountObjsChecked + 1
                                        Next
                                        ' A short page means the query has no more rows.
                                        If results.Length < m_pageSize Then
                                            done = True
                                        End If
                                    Else
                                        done = True
                                    End If
                                End If

                                ' Records the last page handled and moves on; m_pageIndex is not
                                ' reset here, only in Start.
                                m_badLinkResponse.LastPageIndex = m_pageIndex
                                m_pageIndex += 1
                            Loop While Not done

                            results = Nothing

                            ' Smart form designs: each PackageXslt is checked, with links resolved
                            ' relative to its workarea edit page.
                            Dim colXmlConfigs As Collection = refContentRW.GetAllXmlConfigurations("")
                            For Each coll As Collection In colXmlConfigs
                                CheckThrowStopException()
                                currentLink = WorkareaURL & "editdesign.aspx?close=true&action=EditPackage&id=" & Convert.ToString(coll("collectionId"))
                                SetCurrentURLTitle(coll("CollectionTitle"), currentLink, coll("collectionId"), "SmartForm")

                                Try
                                    Dim configurationData As String = refContentRW.GetXmlConfiguration(coll("collectionId"))("PackageXslt")
                                    ' [skinpath] tokens become the application's content designer
                                    ' style folder so those links resolve to real files.
                                    configurationData = configurationData.Replace("[skinpath]", AppPath & "csslib/ContentDesigner/") 'subs for [skinpath] tags

                                    Dim xmlConfigurationDomainURI As String = ""
                                    Dim xmlConfigurationRootURI As String = ""
                                    Dim xmlConfigurationCurrentLink As String = currentLink
                                    ParseURL(xmlConfigurationCurrentLink, xmlConfigurationDomainURI, xmlConfigurationRootURI)
                                    CheckXHTML(xmlConfigurationDomainURI, xmlConfigurationRootURI, configurationData, True)
                                Catch ex As Exception
                                    ' A failure here is logged with an empty URL; the entry still
                                    ' carries the design's title and id.
                                    LogBadLink(ex.Message, "", Nothing)
                                End Try
                                CountObjsChecked = CountObjsChecked + 1
                            Next
                            colXmlConfigs = Nothing

                            ' Menu item links are checked against the site root with no known-bad
                            ' dictionary and no error context, so every occurrence of a failing
                            ' link is logged.
                            Dim menuItems As Collection = refContentRW.GetLinkCheckMenuItems()
                            For Each menuItem As Collection In menuItems
                                CheckThrowStopException()
                                Dim urlforedit As New StringBuilder
                                urlforedit.Append(WorkareaURL)
                                urlforedit.Append("menu.aspx?nid=")
                                urlforedit.Append(Convert.ToString(menuItem("MenuID")))
                                urlforedit.Append("&folderid=0&bpage=reports&LangType=")
                                urlforedit.Append(Convert.ToString(menuItem("ContentLanguage")))
                                currentLink = urlforedit.ToString()
                                SetCurrentURLTitle(menuItem("ItemTitle"), currentLink, Convert.ToString(menuItem("MenuID")) & "," & Convert.ToString(menuItem("ItemID")) & "," & Convert.ToString(menuItem("ContentLanguage")), "Menu Item")
                                Try
                                    Dim itemlink As String = Convert.ToString(menuItem("ItemLink"))
                                    ' CheckURLOK logs probe failures itself; this catch only sees
                                    ' exceptions raised outside its probe block.
                                    CheckURLOK(domainuri, rooturi, itemlink, Nothing, Nothing)

                                Catch ex As Exception
                                    LogBadLink(ex.Message, CurrentURL, Nothing)
                                End Try
                                CountObjsChecked = CountObjsChecked + 1
                            Next

                            ' Templates are skipped only when "/" plus the file name exactly
                            ' equals an exclusion entry, unlike the substring test in CheckURLOK.
                            For Each search As Collection In (From tpl As Object In refContentRW.GetAllTemplatesv2_0(Nothing)
                                                    Where Not (ExcludePaths.Contains("/" + tpl("TemplateFileName")))
                                                    Select tpl)
                                CheckThrowStopException()
                                SetCurrentURLTitle(search("TemplateFileName"), Nothing, search("TemplateFileName"), "ASPX Template")
                                Try
                                    Dim templateFileName As String = Convert.ToString(search("TemplateFileName"))
                                    ' Each template is fetched from the site root in full, and its
                                    ' links are resolved against its own URL.
                                    CurrentURL = rooturi + templateFileName
                                    Dim xhtml As String = GetXHTML(CurrentURL)
                                    Dim working_domainuri As String = ""
                                    Dim working_rooturi As String = ""
                                    ParseURL(CurrentURL, working_domainuri, working_rooturi)
                                    CheckXHTML(working_domainuri, working_rooturi, xhtml, False)

                                Catch ex As Exception
                                    LogBadLink(ex.Message, CurrentURL, Nothing)
                                End Try
                                CountObjsChecked = CountObjsChecked + 1
                            Next
                        End If

                        ' Final totals overwrite the lagging values written by LogBadLink.
                        m_badLinkResponse.EndTime = DateTime.UtcNow
                        m_badLinkResponse.TotalLinkBroken = CountBadLinks
                        m_badLinkResponse.TotalLinkChecked = CountLinksChecked
                        m_badLinkResponse.TotalObjectChecked = CountObjsChecked

                        ThreadStatus = (New EkMessageHelper(m_RequestInfo)).GetMessage("lbl completed at") & " " & m_badLinkResponse.EndTime.ToString()
                        m_badLinkResponse.CheckCompleted = True
                        ' Only full crawls are written to disk; a single-page result is available
                        ' only through ThreadLog.
                        If CheckURL Is Nothing Then
                            WriteToDisk()
                        End If
                        ThreadRunning = False
                        ' CheckURL is cleared unless another run was requested meanwhile, so a
                        ' later Start without setting it performs a full crawl.
                        If Not SpinupRequested Then
                            CheckURL = Nothing
                        End If
                        GC.Collect()
                    End If

                Loop

            Catch ex As Threading.ThreadAbortException
                ' The runtime raises ThreadAbortException again at the end of this handler, so an
                ' aborted worker always exits.
                m_badLinkResponse.Exceptions.Add(String.Format("{0}:{1}", DateTime.UtcNow, "CMS400.net Link Checker Thread Aborted: " & ex.Message))
            Catch ex As Exception
                ' Any other exception, including cancellation and the error limit from
                ' CheckThrowStopException, ends the thread; clearing ThreadOk makes the next Start
                ' create a new worker. The message is also logged as a bad link with an empty URL,
                ' and added to Exceptions unless the run was cancelled.
                ThreadOk = False
                Dim Errmsg As String = ex.Message
                LogBadLink(ex.Message, "", Nothing)
                If Not Cancel Then
                    m_badLinkResponse.Exceptions.Add(String.Format("{0}:{1}", DateTime.UtcNow, "CMS400.net Link Checker Error: " & Errmsg))
                End If
            Finally
                ' Runs however the thread exits, so callers polling ThreadRunning never see a dead
                ' worker as running.
                ThreadRunning = False
            End Try
        End Sub

        ''' <summary>
        ''' Overwrites the whole report file with the current report as JSON; called after every
        ''' tenth bad link and at the end of a full crawl. Write errors are recorded in the report
        ''' rather than thrown.
        ''' </summary>
        Private Sub WriteToDisk()
            Try
                Using writer As StreamWriter = File.CreateText(ReportDir & ReportFileName)
                    writer.Write(JsonConvert.SerializeObject(m_badLinkResponse))
                    writer.Flush()
                End Using
            Catch ex As Exception
                m_badLinkResponse.Exceptions.Add(String.Format("{0}:{1}", DateTime.UtcNow, "Error saving bad link report: " & ex.Message))
            End Try
        End Sub

    End Class

End Class
