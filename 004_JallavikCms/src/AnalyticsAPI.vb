Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Web
Imports System.Web.UI
Imports System.Web.SessionState
Imports System.Web.Security
Imports System.Configuration
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO.LicenseManager

Public Class AnalyticsAPI
    Inherits CommonApi

    Public Sub New()
        ' Construction fails outright when analytics is not licensed, while the shared members
        ' only report it as disabled.
        If Not Jallavik.Cms.DataIO.LicenseManager.LicenseManager.IsFeatureEnable(RequestInformationRef, Feature.Analytics) Then
            Throw New Exception(EkMsgRef.GetMessage("feature locked error"))
        End If
        _ConnectionString = RequestInformationRef.ConnectionString
    End Sub
    ''' <summary>
    ''' Writes one detached batch of hits to content_hits_tbl, using the table it is handed.
    ''' </summary>
    Private Class ThreadedDumpHelper
        Private m_processData As ContentHitsData.content_hits_tblDataTable
        Public Sub New(ByVal processData As ContentHitsData.content_hits_tblDataTable)

            m_processData = processData


        End Sub
        Public Sub DumpToDatabase()

            ' _ConnectionString is shared and set by the constructor, so the dump uses whichever
            ' instance was built last. Until one is built, it falls back to the
            ' Jallavik.DbConnection config entry.
            Dim dumpConnString As String = ConnectionString
            If (String.IsNullOrEmpty(dumpConnString)) Then
                dumpConnString = ConfigurationManager.ConnectionStrings("Jallavik.DbConnection").ConnectionString
            End If
            Dim dumpConnection As New SqlConnection(dumpConnString)
            Dim dumpDataAdapter As SqlBulkCopy = New SqlBulkCopy(dumpConnection)
            dumpDataAdapter.DestinationTableName = "content_hits_tbl"
            Dim an_int As Integer
            ' Add column mappings to insert data into the table properly.
            For an_int = 0 To 9
                ' Columns are mapped by position, so the first ten columns of the in-memory table
                ' must line up one-to-one with the first ten columns of content_hits_tbl.
                ' Reordering either side misplaces or rejects data, and the Catch below only logs
                ' the error.
                dumpDataAdapter.ColumnMappings.Add(New SqlBulkCopyColumnMapping(an_int, an_int))
            Next
            ' If the write fails, these rows are gone: the caller swapped in a fresh buffer before
            ' starting this thread, and nothing retries.
            Try
                dumpConnection.Open()
                dumpDataAdapter.WriteToServer(m_processData)
                dumpDataAdapter.Close()

            Catch ex As Exception
                EkException.LogException(ex.ToString())

                ' Errors should never be brought up to the presentation layer since errors
                ' here are not why the user called from the UI. There is nothing they could
                ' to affact a change so no sense in confusing them

            Finally
                dumpConnection.Close()
            End Try

        End Sub


    End Class
#Region "Public StaticMembers"
    Private Shared _DomainFilters As List(Of String)
    Private Shared _InMemoryContentHitsData As New ContentHitsData
    Private Shared analyticsConfig As Specialized.NameValueCollection = CType(ConfigurationManager.GetSection("analyticsSettings"), Specialized.NameValueCollection)
    Private Shared _LastDumpTime As DateTime = DateTime.UtcNow
    Private Shared DataLock As New Object
#End Region
#Region "Private Static Members"
    Private Shared _ConnectionString As String = Nothing
    Private Shared DomainFiltersSet As Boolean = False
    Private Shared archiveConnectionStringKey As String = "archiveConnectionString"
    Private Shared enableAnalyticsKey As String = "enableAnalytics"
    Private Shared appendToIISLogKey As String = "appendToIISLog"
    Private Shared recordsBeforeWriteKey As String = "recordsBeforeWrite"
    Private Shared timeBeforeWriteKey As String = "timeBeforeWrite"
#End Region
#Region "Analytics Configuration Properties"
    Public Shared ReadOnly Property AnalyticsEnabled() As Boolean
        Get
            Dim isEnabled As Boolean
            Try
                Dim cmsApim As CommonApi = New CommonApi()
                If Not Jallavik.Cms.DataIO.LicenseManager.LicenseManager.IsFeatureEnable(cmsApim.RequestInformationRef, Feature.Analytics) Then
                    Return False
                End If
                ' Any failure, including a missing analyticsSettings section, reads as disabled.
                ' The licence is checked on every call.
                isEnabled = Convert.ToBoolean(analyticsConfig.Get(enableAnalyticsKey))
            Catch ex As Exception
                isEnabled = False
            End Try
            Return isEnabled
        End Get
    End Property
    Public Shared ReadOnly Property RecordsBeforeWrite() As Integer
        Get
            Dim recordCount As Integer
            Try
                ' A missing key gives 0 through Convert.ToInt32(Nothing). An unparsable value or a
                ' missing section also gives 0.
                recordCount = Convert.ToInt32(analyticsConfig.Get(recordsBeforeWriteKey))
            Catch ex As Exception
                recordCount = 0
            End Try
            Return recordCount
        End Get
    End Property
    Public Shared ReadOnly Property TimeBeforeWrite() As Integer
        Get
            Dim writeTimeout As Integer
            Try
                writeTimeout = Convert.ToInt32(analyticsConfig.Get(timeBeforeWriteKey))
            Catch ex As Exception
                writeTimeout = 0
            End Try
            Return writeTimeout
        End Get
    End Property

    Public Shared ReadOnly Property ProviderInvariantName() As EkEnumeration.Database
        Get
            ' Any provider other than System.Data.SqlClient is treated as Oracle.
            If ConfigurationManager.ConnectionStrings("Jallavik.DbConnection").ProviderName.ToLower = "system.data.sqlclient" Then
                Return EkEnumeration.Database.SQLserver
            End If
            Return EkEnumeration.Database.Oracle
        End Get
    End Property
    Public Shared Function FormatDate(ByVal AppDate As String, Optional ByVal ConnType As EkEnumeration.Database = EkEnumeration.Database.SQLserver) As String
        Dim DBDate As String = ""

        Try
            ' First, format all dates to be with the standard format (yyyy-mm-dd)
            DBDate = Replace(Format(CDate(AppDate), "yyyy-MM-dd HH:mm:ss"), ".", ":")

            If ConnType = EkEnumeration.Database.SQLserver Then
                ' Style 120 reads yyyy-mm-dd hh:mi:ss, matching the string built above. The result
                ' is a SQL fragment to embed in a query, not a quoted value.
                DBDate = "CONVERT(datetime, '" & DBDate & "', 120)"
            ElseIf ConnType = EkEnumeration.Database.Oracle Then
                DBDate = "TO_DATE ( '" & DBDate & "', 'YYYY-MM-DD HH24:MI:SS')"
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return DBDate
    End Function


    Public Shared ReadOnly Property AppendToIISLog() As Boolean
        Get
            Dim appendToLog As Boolean
            Try
                appendToLog = Convert.ToBoolean(analyticsConfig.Get(appendToIISLogKey))
            Catch ex As Exception
                appendToLog = False
            End Try
            Return appendToLog
        End Get
    End Property

    Private Shared ReadOnly Property ConnectionString() As String
        Get
            Return _ConnectionString
        End Get
    End Property
#End Region
    Public Shared ReadOnly Property DomainFilters() As List(Of String)
        Get
            If Not DomainFiltersSet Then
                Dim domainPatterns As String = ""
                If analyticsConfig.Get("domainFilters") IsNot Nothing Then
                    domainPatterns = Convert.ToString(analyticsConfig.Get("domainFilters"))
                End If

                ' Entries are split on commas with no trimming. With no setting, the list holds
                ' one empty string.
                _DomainFilters = New List(Of String)(Regex.Split(domainPatterns, ","))
            End If
            Return _DomainFilters
        End Get
    End Property
    Public Shared ReadOnly Property InMemoryContentHitsData() As ContentHitsData
        Get
            If _InMemoryContentHitsData Is Nothing Then
                _InMemoryContentHitsData = New ContentHitsData()
                _InMemoryContentHitsData.Tables.Add(New DataTable())
            End If
            Return _InMemoryContentHitsData
        End Get
    End Property
    Protected Shared Property LastWriteTime() As DateTime
        Get
            Return _LastDumpTime
        End Get
        Set(ByVal value As DateTime)
            _LastDumpTime = value
        End Set
    End Property
    ''' <summary>
    ''' This method will force the anaytics buffer to dump
    ''' This Method should only be called if absolutely sure data has to be written to the db immediately
    ''' Otherwise SoftDumpAnalytics should be used because it will actually check to see if the write
    ''' is necessary before doing it.
    ''' </summary>
    Public Shared Sub HardDumpAnalyticsBuffer()
        ' No threshold is checked here, so even an empty buffer is written.
        If AnalyticsEnabled Then
            Try
                SyncLock (DataLock)
                    ' The time window restarts here, so the next timed dump is measured from this
                    ' one.
                    LastWriteTime = DateTime.UtcNow
                    Dim processData As New DataTable
                    processData = InMemoryContentHitsData.content_hits_tbl.Copy()
                    ' The writer gets its own copy and the shared buffer is then replaced, so hits
                    ' that arrive during the write go into the new table and never touch the rows
                    ' being written.
                    Dim dumper As New ThreadedDumpHelper(DirectCast(InMemoryContentHitsData.content_hits_tbl.Copy(), ContentHitsData.content_hits_tblDataTable))

                    'Delete the in memory content hits
                    _InMemoryContentHitsData = New ContentHitsData
                    ' The bulk write runs on its own thread so the request that triggered the dump
                    ' does not wait on the database. The report processed date below is set
                    ' without waiting for this thread, so it can be set before the rows reach the
                    ' table.
                    Dim dumpThread As New System.Threading.Thread(AddressOf dumper.DumpToDatabase)
                    dumpThread.Start()
                    ' updating the report processed date
                    ObjectFactory.GetAnalyticsQueryService().UpdateReportData("contentView", DateTime.UtcNow)
                End SyncLock
            Catch ex As Exception

                EkException.ThrowException(ex)
            End Try
        End If

    End Sub
    ''' <summary>
    ''' This method will determine if the data needs to be writen to the db
    ''' It will only dump the buffer if it is neccessary.
    ''' This should be the prefered method of dumping the data to analytics
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function SoftDumpAnalyticsBuffer() As Boolean
        If AnalyticsEnabled Then
            If DumpAnalyticsBuffer() Then
                SyncLock (DataLock)
                    ' Checked again under the lock because another request may have dumped and
                    ' replaced the buffer between the unlocked check and getting the lock. The
                    ' unlocked check means most hits never take the lock at all.
                    If DumpAnalyticsBuffer() Then

                        LastWriteTime = DateTime.UtcNow
                        Dim processData As New DataTable
                        processData = InMemoryContentHitsData.content_hits_tbl.Copy()
                        Dim dumper As New ThreadedDumpHelper(DirectCast(InMemoryContentHitsData.content_hits_tbl.Copy(), ContentHitsData.content_hits_tblDataTable))

                        'Delete the in memory content hits
                        _InMemoryContentHitsData = New ContentHitsData
                        Dim dumpThread As New System.Threading.Thread(AddressOf dumper.DumpToDatabase)
                        dumpThread.Start()
                        ' updating the report processed date
                        ObjectFactory.GetAnalyticsQueryService().UpdateReportData("contentView", DateTime.UtcNow)
                        Return True
                    End If
                    Return False
                End SyncLock
            End If
            Return False
        End If
        Return False
    End Function
    Public Shared Sub TrackVisit(ByVal page As Page, ByVal content_id As Long)
        TrackVisit(page.Request, page.Response, page.Session, content_id)
    End Sub


    ' Note to devs: 
    'http://www.microsoft.com/technet/prodtechnol/WindowsServer2003/Library/IIS/dd458c2b-82c0-4a9b-a44d-6ea7df117c45.mspx?mfr=true
    Public Shared Sub TrackVisit(ByVal pageRequest As HttpRequest, ByVal pageResponse As HttpResponse, ByVal pageSession As HttpSessionState, ByVal content_id As Long)
        If Not AnalyticsEnabled Then
            Return
        End If

        Try
            Dim referring_url As String = String.Empty
            Dim referring_url_path As String = String.Empty
            Dim hit_date As DateTime = DateTime.UtcNow
            Dim indexOfDirChar As Integer
            If pageRequest.UrlReferrer IsNot Nothing Then
                referring_url = pageRequest.UrlReferrer.OriginalString

                referring_url = StripHttp(referring_url)

                If referring_url.Length > 0 Then
                    indexOfDirChar = referring_url.IndexOf("/", pageRequest.UrlReferrer.Host.Length)
                    If indexOfDirChar > -1 Then
                        referring_url_path = referring_url.Substring(indexOfDirChar + 1)
                        referring_url = referring_url.Substring(0, indexOfDirChar)
                    End If
                End If
                ' An exact, case-sensitive match on the host part. A matching referrer is stored
                ' as empty, so hits from filtered domains count as having no referrer.
                If DomainFilters.Contains(referring_url) Then
                    referring_url = ""
                    referring_url_path = ""
                End If
            End If

            Dim url As String = String.Empty

            If pageRequest IsNot Nothing AndAlso Not String.IsNullOrEmpty(pageRequest.Path) Then
                url = pageRequest.Path
            End If

            Dim user_id As Long = 0

            '  If the user does not have a Session with us we still need to track the user
            ' Try to get user Id if they are logged in
            Dim ecmCookie As HttpCookie = GetEcmCookie()
            If ecmCookie IsNot Nothing AndAlso ecmCookie.HasKeys Then
                ' TryParse leaves user_id at 0 for a missing or non-numeric cookie value.
                Long.TryParse(ecmCookie.Values("user_id"), user_id)
            End If

            ' With IIS logging on, the hit goes only to the IIS log: nothing is buffered, and no
            ' session rank or visitor id is computed.
            If AppendToIISLog Then
                pageResponse.AppendToLog("Jallavik ContentID=" & content_id)
                pageResponse.AppendToLog("Jallavik UserID=" & user_id)
            Else
                ' 0 for a new visitor, 1 for a returning visitor's first tracked request in this
                ' session, 2 after that.
                Dim session_rank As Integer = GetSessionRank(pageRequest, pageResponse, pageSession)

                Dim visitor_id As String = CommonApi.GetVisitorID(pageRequest, pageResponse)

                Dim apiObject As New CommonApi
                Dim siteVariables As New Hashtable
                ' Site variables are read before taking DataLock so the lock is held only for the
                ' row insert.
                siteVariables = apiObject.EkSiteRef.GetSiteVariables()
                SyncLock (DataLock)
                    Dim itm As ContentHitsData.content_hits_tblRow = InMemoryContentHitsData.content_hits_tbl.Newcontent_hits_tblRow()
                    ' A new visitor on the site or tracking this content


                    itm.session_rank = session_rank
                    itm.content_id = content_id
                    itm.language_id = apiObject.RequestInformationRef.ContentLanguage
                    ' CLng(Nothing) is 0, so a missing SiteId records site 0.
                    itm.site_id = CLng(siteVariables("SiteId"))
                    itm.hit_date = hit_date
                    itm.referring_url = referring_url
                    itm.url = url
                    itm.user_id = user_id
                    itm.visitor_id = visitor_id
                    itm.referring_url_path = referring_url_path

                    InMemoryContentHitsData.content_hits_tbl.Rows.Add(itm)
                End SyncLock
                ' Called after the lock is released; the dump check takes DataLock itself.
                SoftDumpAnalyticsBuffer()

            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    Private Shared Function StripHttp(ByVal url As String) As String
        url = url.Replace("http://", "")
        url = url.Replace("https://", "")
        Return url
    End Function
    Public Shared Sub TrackVisit(ByVal content_id As Long, ByVal referring_url As String, ByVal url As String)
        Dim user_id As Long = 0
        Dim visitor_id As String = ""
        Dim session_rank As Integer = 0

        ' Try to get user Id if they are logged in
        Dim ecmCookie As HttpCookie = GetEcmCookie()
        ' Outside an HTTP context, the hit is recorded with user 0, an empty visitor id and rank
        ' 0.
        If EkFunctions.IsContextValid() Then
            If ecmCookie IsNot Nothing AndAlso ecmCookie.HasKeys Then
                Long.TryParse(ecmCookie.Values("user_id"), user_id)
            End If

            visitor_id = CommonApi.GetVisitorID(System.Web.HttpContext.Current.Request, System.Web.HttpContext.Current.Response)
            session_rank = GetSessionRank(System.Web.HttpContext.Current.Request, System.Web.HttpContext.Current.Response, System.Web.HttpContext.Current.Session)

        End If

        TrackVisit(content_id, user_id, visitor_id, session_rank, referring_url, url)
    End Sub
    Public Shared Sub TrackVisit(ByVal content_id As Long,
                                 ByVal user_id As Long,
                                 ByVal visitor_id As String,
                                 ByVal session_rank As Integer,
                                 ByVal referring_url As String,
                                 ByVal url As String)

        If AnalyticsEnabled Then
            Try

                Dim referring_url_path As String = String.Empty
                referring_url = StripHttp(referring_url)
                ' Unlike the request overload, this searches from the start of the string, so the
                ' first slash after the stripped scheme splits host from path. A Nothing
                ' referring_url fails in StripHttp and ends in the Catch.
                Dim indexOfDirChar As Integer = referring_url.IndexOf("/")
                If indexOfDirChar > -1 Then
                    referring_url_path = referring_url.Substring(indexOfDirChar + 1)
                    referring_url = referring_url.Substring(0, indexOfDirChar)
                End If
                If DomainFilters.Contains(referring_url) Then
                    referring_url = ""
                    referring_url_path = ""
                End If
                Dim apiObject As New CommonApi
                Dim siteVariables As New Hashtable
                siteVariables = apiObject.EkSiteRef.GetSiteVariables()
                SyncLock (DataLock)
                    Dim itm As ContentHitsData.content_hits_tblRow = InMemoryContentHitsData.content_hits_tbl.Newcontent_hits_tblRow()
                    ' A new visitor on the site or tracking this content

                    itm.session_rank = session_rank
                    itm.content_id = content_id

                    itm.hit_date = DateTime.UtcNow
                    itm.referring_url = referring_url
                    itm.url = url
                    itm.user_id = user_id
                    itm.visitor_id = visitor_id
                    itm.referring_url_path = referring_url_path
                    itm.language_id = apiObject.RequestInformationRef.ContentLanguage
                    itm.site_id = CLng(siteVariables("SiteId"))

                    InMemoryContentHitsData.content_hits_tbl.Rows.Add(itm)
                End SyncLock
                SoftDumpAnalyticsBuffer()
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try

        End If


    End Sub

    Public Shared Function GetSessionRank(ByVal page As Page) As Integer
        Return GetSessionRank(page.Request, page.Response, page.Session)
    End Function
    Public Shared Function GetSessionRank(ByVal pageRequest As HttpRequest, ByVal pageResponse As HttpResponse, ByVal pageSession As HttpSessionState) As Integer
        Dim sessionRankKey As String = "EkAnalyticsRank"
        If CommonApi.IsNewVisitor(pageRequest, pageResponse) Then
            If pageSession IsNot Nothing Then
                pageSession.Add(sessionRankKey, 0)
            End If
            Return 0
        Else
            Try
                If pageSession IsNot Nothing Then
                    Dim hasBeenTracked As Object = pageSession(sessionRankKey)
                    If hasBeenTracked Is Nothing Then
                        pageSession.Add(sessionRankKey, 1)
                        Return 1
                    Else

                        Return 2
                    End If
                End If
                Return 2

            Catch ex As Exception
                ' If reading the session fails, the marker is set to 1 but 2 is still returned.
                pageSession(sessionRankKey) = 1
                Return 2
            End Try
        End If

    End Function

#Region "Dump to DB Logic"
    Private Shared Function DumpAnalyticsBuffer() As Boolean
        ' With RecordsBeforeWrite at 0 (setting missing or unparsable), any non-empty buffer
        ' triggers a dump, so every hit is written straight away. An empty buffer never triggers
        ' on count.
        If InMemoryContentHitsData.Tables(0).Rows.Count >= RecordsBeforeWrite And InMemoryContentHitsData.Tables(0).Rows.Count <> 0 Then
            Return True
        Else
            Dim currentDate As DateTime = DateTime.UtcNow

            Dim timeSinceDump As TimeSpan = currentDate.Subtract(LastWriteTime)
            timeSinceDump = timeSinceDump.Duration()
            ' Fires once more than TimeBeforeWrite seconds have passed since the last dump, e.g.
            ' 300 with the last dump 301 seconds ago. A value of 0 turns this rule off. Duration()
            ' makes the gap absolute, so a clock moved backwards still counts. This rule ignores
            ' the row count, so an empty buffer can be dumped.
            If timeSinceDump.Ticks / TimeSpan.TicksPerSecond > TimeBeforeWrite And TimeBeforeWrite <> 0 Then
                Return True
            Else
                Return False
            End If
        End If
    End Function
#End Region

    ''' <summary>
    '''  Queries the Analytics db and gets back a dataset of hit info
    ''' </summary>
    ''' <param name="minDate"></param>
    ''' <param name="maxDate"></param>
    ''' <param name="pageID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function QueryGetAnalyticsInfo(ByVal minDate As String, ByVal maxDate As String, ByVal pageID As String) As DataSet
        Return EkAnalyticsRef.QueryGetAnalyticsInfo(minDate, maxDate, pageID)
    End Function

    ''' <summary>
    '''  Queries the Analytics db and gets back a dataset of hit info
    ''' </summary>
    ''' <param name="minDate"></param>
    ''' <param name="maxDate"></param>
    ''' <param name="pageID"></param>
    ''' <param name="langID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function QueryGetAnalyticsInfoForLanguage(ByVal minDate As String, ByVal maxDate As String, ByVal pageID As String, ByVal langID As String) As DataSet
        Return EkAnalyticsRef.QueryGetAnalyticsInfoForLanguage(minDate, maxDate, pageID, langID)
    End Function
    ''' <summary>
    '''  Queries the Analytics db and gets back a dataset of hit info
    ''' </summary>
    ''' <param name="lessOrEqual">True = Everything whose date is less than or equal to the reference date AND is the possible max date for second argument.</param>
    ''' <param name="minDate"></param>
    ''' <param name="maxDate"></param>
    ''' <param name="restrictionType"> possabilities are MetaData, Content, UserGroup</param>
    ''' <param name="restriction"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function QueryAnalytics(ByVal minDate As DateTime, ByVal maxDate As DateTime, ByVal lessOrEqual As Boolean, ByVal restrictionType As String, ByVal restriction As String) As DataSet
        ' Convert.ToString here and CDate in FormatDate both use the current culture, so the round
        ' trip keeps the value to the second and drops fractions of a second.
        Return EkAnalyticsRef.QueryAnalytics(FormatDate(Convert.ToString(minDate), ProviderInvariantName), FormatDate(Convert.ToString(maxDate), ProviderInvariantName), lessOrEqual, restrictionType, restriction)

    End Function
    ''' <summary>
    ''' Queries the Analytics db and gets back a dataset of hit info for a specific page
    ''' </summary>
    ''' <param name="minDate"></param>
    ''' <param name="maxDate"></param>
    ''' <param name="url">specifies the page using either the URL or the content id</param>
    ''' <param name="contentID">specifies the page using either the URL or the content id</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function QueryPageAnalytics(ByVal minDate As DateTime, ByVal maxDate As DateTime, ByVal url As String, ByVal contentID As Long) As DataSet
        Return EkAnalyticsRef.QueryPageAnalytics(FormatDate(Convert.ToString(minDate), ProviderInvariantName), FormatDate(Convert.ToString(maxDate), ProviderInvariantName), url, contentID)

    End Function


End Class
