Imports Jallavik.Cms.API.Analytics

Namespace API.Analytics
        ''' <summary>
        ''' Wraps the analytics API. Each method takes the API instance first and restores the
        ''' acting user in Finally, so the user is switched back even when the call throws.
        ''' </summary>
        Public Class Analytics
            Inherits Common

#Region "Properties"
            ''' <summary>
            ''' Indicates whether Analytics is currently enabled.
            ''' </summary>
            Public ReadOnly Property AnalyticsEnabled() As Boolean
                Get
                    Return AnalyticsAPI.AnalyticsEnabled
                End Get
            End Property

            ''' <summary>
            ''' Number of records before forcing a buffer write.
            ''' </summary>
            Public ReadOnly Property RecordsBeforeWrite() As Integer
                Get
                    Return AnalyticsAPI.RecordsBeforeWrite
                End Get
            End Property

            ''' <summary>
            ''' Time until forcing a buffer write.
            ''' </summary>
            Public ReadOnly Property TimeBeforeWrite() As Integer
                Get
                    Return AnalyticsAPI.TimeBeforeWrite
                End Get
            End Property

            ''' <summary>
            ''' Indicates whether to append analytics record to appropriate IIS log file.
            ''' </summary>
            Public ReadOnly Property AppendToIISLog() As Boolean
                Get
                    Return AnalyticsAPI.AppendToIISLog
                End Get
            End Property

            ''' <summary>
            ''' Returns the data that has been put into the memory buffer. Call "SoftDumpAnalyticsBuffer" or "HardDumpAnalyticsBuffer" to persist this.
            ''' </summary>
            Public ReadOnly Property InMemoryContentHitsData() As Global.ContentHitsData
                Get
                    ' This buffer holds hits that are not yet written. It is persisted only by a
                    ' soft or hard dump.
                    Return AnalyticsAPI.InMemoryContentHitsData
                End Get
            End Property
#End Region

#Region "Methods"

            ''' <summary>
            ''' Calls the Virtual Url Manager's insert routine making sure to write all buffered analytics to the database.
            ''' </summary>
            Public Overloads Sub HardDumpAnalyticsBuffer()
                Try
                    ' VB identifiers ignore case, so analyticsAPI and AnalyticsAPI name the same
                    ' member, and the next line uses the instance just assigned.
                    analyticsAPI = Me.AnalyticsAPIInstance
                    AnalyticsAPI.HardDumpAnalyticsBuffer()
                Finally
                    restoreActualUserID(CmsApi.InstanceType.Analytics)
                End Try
            End Sub

            ''' <summary>
            ''' Calls the Virtual Url Manager's insert routine that may or may not write buffered analytics to the database.
            ''' </summary>
            ''' <returns>Indicates whether a write was required.</returns>
            Public Overloads Function SoftDumpAnalyticsBuffer() As Boolean
                Try
                    analyticsAPI = Me.AnalyticsAPIInstance
                    ' True when the buffer had to be written.
                    Return AnalyticsAPI.SoftDumpAnalyticsBuffer()
                Finally
                    restoreActualUserID(CmsApi.InstanceType.Analytics)
                End Try
            End Function


            ''' <summary>
            ''' Track the hit. If content language extension exists in the URL but the language is disabled the hit will not be tracked.
            ''' </summary>
            ''' <param name="page">Current Page Object</param>
            ''' <param name="content_id">Content ID</param>
            Public Overloads Sub TrackVisit(ByVal page As System.Web.UI.Page, ByVal content_id As Long)
                Try
                    analyticsAPI = Me.AnalyticsAPIInstance
                    AnalyticsAPI.TrackVisit(page, content_id)
                Finally
                    restoreActualUserID(CmsApi.InstanceType.Analytics)
                End Try
            End Sub
            ''' <summary>
            ''' Tracks a hit from explicit values rather than from a Page.
            ''' </summary>
            Public Overloads Sub TrackVisit(ByVal content_id As Long, ByVal user_id As Long, ByVal visitor_id As String, ByVal session_rank As Integer, ByVal referring_url As String, ByVal url As String)
                Try
                    analyticsAPI = Me.AnalyticsAPIInstance
                    AnalyticsAPI.TrackVisit(content_id, user_id, visitor_id, session_rank, referring_url, url)
                Finally
                    restoreActualUserID(CmsApi.InstanceType.Analytics)
                End Try
            End Sub
            ''' <summary>
            ''' Gets the current session rank
            ''' </summary>
            Public Overloads Function GetSessionRank(ByVal page As System.Web.UI.Page) As Integer
                Try
                    analyticsAPI = Me.AnalyticsAPIInstance
                    Return AnalyticsAPI.GetSessionRank(page)
                Finally
                    restoreActualUserID(CmsApi.InstanceType.Analytics)
                End Try
            End Function

            Public Overloads Function QueryAnalytics(ByVal minDate As String, ByVal maxDate As String, ByVal lessOrEqual As Boolean, ByVal restrictionType As String, ByVal restriction As String) As DataSet
                Try
                    analyticsAPI = Me.AnalyticsAPIInstance
                    ' The query goes through EkAnalyticsRef, and the acting user is still restored
                    ' afterwards.
                    Return EkAnalyticsRef.QueryAnalytics(minDate, maxDate, lessOrEqual, restrictionType, restriction)
                Finally
                    restoreActualUserID(CmsApi.InstanceType.Analytics)
                End Try
            End Function

#End Region
        End Class
End Namespace
