' Base for user controls that show analytics: it holds one AnalyticsAPI, a DataSet of query
' results, two spare DataViews, a date range that defaults to the 24 hours before creation in UTC,
' and grid paging and sort state kept in ViewState. Subclasses set StartDateTime and EndDateTime,
' call Fill or one of the QueryGetAnalyticsInfo overloads to replace AnalyticsData, then bind or
' read that data in their Initialize. Every query widens its range to whole days, from midnight of
' the start day to 23:59:59 of the end day.
Imports Jallavik.Cms.API
Imports System.Web.UI
Imports System.Web.Configuration
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.API.Content
Imports System.Web.UI.WebControls
Imports Jallavik.Cms.API.Site

''' <summary>
''' Encapsulates basic functionality common to most controls that show
''' Analytics data.
''' </summary>
Public MustInherit Class AnalyticsBase
    Inherits UserControl

    #Region "Constructor"
    ''' <summary>
    ''' Protected and empty; all state comes from the field initializers, which run for each new
    ''' instance.
    ''' </summary>
    Protected Sub New()
    End Sub
    #End Region


    #Region "properties/fields - datasets"
    ''' <summary>
    ''' One AnalyticsAPI per control instance; EkMsgRef and all query methods go through it.
    ''' </summary>
    Private _Analytics As New AnalyticsAPI()
    ''' <summary>
    ''' Starts as an empty DataSet, so reading AnalyticsData before any query gives a DataSet with
    ''' no tables; each Fill or Query call replaces it outright.
    ''' </summary>
    Private _AnalyticsData As New DataSet()
    ''' <summary>
    ''' Both DataViews are created with no table, and nothing in this class attaches them to
    ''' AnalyticsData, so a subclass must set their Table before binding.
    ''' </summary>
    Private _AnalyticsDataView As New DataView() ' Controls may bind to this
    Private _AnalyticsDataView2 As New DataView() ' in case we need two at once
    ''' <summary>
    ''' Evaluated at construction: start is 24 hours before now and end is now, both UTC. Since
    ''' queries keep only the .Date part, the default covers all of yesterday and all of today.
    ''' </summary>
    Private _StartDateTime As DateTime = DateTime.UtcNow.Subtract(TimeSpan.FromDays(1))
    Private _EndDateTime As DateTime = DateTime.UtcNow
    Private _CurrentView As String = "Day"
    Private _Description As String = ""

    Private m_ContentApi As ContentAPI = New ContentAPI()
    Private _PageIndex As Integer = 0
    Private _SortExpression As String = ""
    #End Region


    #Region "EkMsgRef"
    Protected ReadOnly Property EkMsgRef() As EkMessageHelper
        Get
            Return _Analytics.EkMsgRef
        End Get
    End Property
    #End Region
    #Region "AnalyticsDataView"
    ''' <summary>
    ''' Use to add LastPathElement - column to data
    ''' </summary>
    Protected ReadOnly Property AnalyticsDataView() As DataView
        Get
            Return _AnalyticsDataView
        End Get
    End Property
    #End Region
    #Region "AnalyticsDataView2"
    ''' <summary>
    ''' Use to add LastPathElement - column to data
    ''' </summary>
    Protected ReadOnly Property AnalyticsDataView2() As DataView
        Get
            Return _AnalyticsDataView2
        End Get
    End Property
    #End Region
    #Region "AnalyticsData"

    ''' <summary>
    ''' The data as derived from the database. 
    ''' </summary>
    ''' <remarks>
    ''' Virtually all other properties are different views of this data.
    ''' </remarks>
    Protected Property AnalyticsData() As DataSet
        Get
            Return _AnalyticsData
        End Get
        Set(ByVal value As DataSet)
            _AnalyticsData = value
        End Set
    End Property

    #End Region
    #Region "Analytics"
    Protected ReadOnly Property Analytics() As AnalyticsAPI
        Get
            Return _Analytics
        End Get
    End Property
    #End Region
    #Region "Dates and Times"
    Public Property StartDateTime() As DateTime
        Get
            Return _StartDateTime
        End Get
        Set(ByVal value As DateTime)
            _StartDateTime = value
        End Set
    End Property
    Public Property EndDateTime() As DateTime
        Get
            Return _EndDateTime
        End Get
        Set(ByVal value As DateTime)
            _EndDateTime = value
        End Set
    End Property
    ''' <summary>
    ''' hour, day, week, month, custom
    ''' </summary>
    Public Property CurrentView() As String
        Get
            Return _CurrentView
        End Get
        Set(ByVal value As String)
            _CurrentView = value
        End Set
    End Property
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            _Description = value
        End Set
    End Property
    Protected ReadOnly Property DateClause() As String
        Get
            ' Builds a hit_date range over whole days. Example: a start of 15:30 on day D becomes
            ' D 00:00:00 and an end of 09:10 on day E becomes E 23:59:59, since 86399 seconds is
            ' 23 h 59 m 59 s.
            Dim returnValue As String = "hit_date >= "

            ' FormatDate is given the provider invariant name from the content API's request
            ' information, so the text it produces can vary with the configured data provider.
            returnValue &= EkFunctions.FormatDate(StartDateTime.Date.AddSeconds(0), m_ContentApi.RequestInformationRef.ProviderInvariantName)
            returnValue &= " AND hit_date <= "
            returnValue &= EkFunctions.FormatDate(EndDateTime.Date.AddSeconds(86399), m_ContentApi.RequestInformationRef.ProviderInvariantName)

            Return returnValue
        End Get
    End Property

    #Region "GridView Sort/Paging helpers"
    ''' <summary>
    ''' Events Grids: Don't change color on paging
    ''' </summary>
    Protected ReadOnly Property PageSize() As Integer
        Get
            Dim returnValue As Integer
            Try
                ' A missing or empty ek_PageSize gives 50. A non-numeric or out-of-range value
                ' makes Convert.ToInt32 throw, which the Catch also turns into 50. A numeric value
                ' such as 0 or -5 is returned unchanged.
                Dim pageSizeSetting As String = WebConfigurationManager.AppSettings("ek_PageSize")
                If String.IsNullOrEmpty(pageSizeSetting) Then
                    returnValue = 50
                Else
                    returnValue = Convert.ToInt32(pageSizeSetting)
                End If
            Catch ex As Exception
                returnValue = 50
            End Try
            Return returnValue
        End Get
    End Property
    ''' <summary>
    ''' Persist sort-order in ViewState
    ''' </summary>
    Protected ReadOnly Property SortOrder() As SortDirection
        Get
            ' Each read flips the stored direction and saves it, so this works as a toggle and
            ' should be read once per sort action. With no stored value, CType(Nothing,
            ' SortDirection) gives Ascending (0), so the first read returns Descending and the
            ' second returns Ascending.
            Dim returnValue As SortDirection
            Try
                returnValue = CType(ViewState("ek_SortOrder"), SortDirection)
            Catch ex As Exception
                returnValue = SortDirection.Ascending
                ViewState.Add("ek_SortOrder", returnValue)
            End Try
            If (returnValue = SortDirection.Ascending) Then
                returnValue = SortDirection.Descending
            Else
                returnValue = SortDirection.Ascending
            End If
            ViewState("ek_SortOrder") = returnValue
            Return returnValue
        End Get
    End Property
    ''' <summary>
    ''' Track PageNumber in ViewState
    ''' </summary>
    Protected Property PageIndex() As Integer
        Get
            Try
                ' Reloaded from ViewState on each read. A missing key gives CInt(Nothing) = 0; a
                ' value that cannot convert is ignored, and the last value held in _PageIndex is
                ' returned.
                _PageIndex = CInt(ViewState("ek_PageIndex"))
            Catch ex As Exception
            End Try
            Return _PageIndex
        End Get
        Set(ByVal value As Integer)
            _PageIndex = value
            Try
                ' The field and ViewState are written together so the index survives postbacks.
                If (ViewState("ek_PageIndex") Is Nothing) Then
                    ViewState.Add("ek_PageIndex", _PageIndex)
                Else
                    ViewState("ek_PageIndex") = _PageIndex
                End If
            Catch ex As Exception
                ViewState("ek_PageIndex") = _PageIndex
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Track Current Fieldname by Name in ViewState FIELDS: "full_name" , "email" and "billing".billing_city , billing_state ...
    ''' </summary>
    Protected Property SortExpression() As String
        Get
            Try
                ' With no stored key, CStr(Nothing) yields Nothing and overwrites the field, so
                ' the getter can return Nothing rather than the empty-string initial value.
                _SortExpression = CStr(ViewState("ek_SortExpression"))
            Catch ex As Exception
            End Try
            Return _SortExpression
        End Get
        Set(ByVal value As String)
            _SortExpression = value
            Try
                If (ViewState("ek_SortExpression") Is Nothing) Then
                    ViewState.Add("ek_SortExpression", _SortExpression)
                Else
                    ViewState("ek_SortExpression") = _SortExpression
                End If
            Catch ex As Exception
                ViewState("ek_SortExpression") = _SortExpression
            End Try
        End Set
    End Property
    #End Region

    ''' <summary>
    ''' Formats A date For MIN(date) use.
    ''' </summary>
    Private Function GetMinDateStr(ByVal dateTime As DateTime) As String
        ' The same lower bound as DateClause: midnight of the given day.
        Return EkFunctions.FormatDate(dateTime.Date.AddSeconds(0), m_ContentApi.RequestInformationRef.ProviderInvariantName)
    End Function
    ''' <summary>
    ''' Formats A date For MAX(date) use.
    ''' </summary>
    Private Function GetMaxDateStr(ByVal dateTime As DateTime) As String
        ' The same upper bound as DateClause: 23:59:59 of the given day.
        Return EkFunctions.FormatDate(dateTime.Date.AddSeconds(86399), m_ContentApi.RequestInformationRef.ProviderInvariantName)
    End Function

    ''' <summary>
    ''' Unlike the Query methods, Fill hands DateTime values rather than formatted strings to
    ''' QueryPageAnalytics, with the start cut to midnight and the end widened to 23:59:59 of its
    ''' day.
    ''' </summary>
    Protected Sub Fill(ByVal startDateTime As DateTime, ByVal endDateTime As DateTime, ByVal url As String, ByVal contentID As Long)
        ' Defaults are yesterday, and "right now", respectively
        _AnalyticsData = Analytics.QueryPageAnalytics(startDateTime.Date, endDateTime.Date.AddSeconds(86399), url, contentID)
    End Sub
    ''' <summary>
    ''' Uses the control's current StartDateTime and EndDateTime, so set those before calling.
    ''' </summary>
    Protected Sub QueryGetAnalyticsInfo(ByVal pageID As String)
        QueryGetAnalyticsInfo(Me.StartDateTime, Me.EndDateTime, pageID)
    End Sub
    Protected Sub QueryGetAnalyticsInfo(ByVal startDateTime As DateTime, ByVal endDateTime As DateTime, ByVal pageID As String)
        _AnalyticsData = Analytics.QueryGetAnalyticsInfo(GetMinDateStr(startDateTime), GetMaxDateStr(endDateTime), pageID)
    End Sub
    Protected Sub QueryGetAnalyticsInfoForLanguage(ByVal pageID As String, ByVal langID As String)
        QueryGetAnalyticsInfoForLanguage(Me.StartDateTime, Me.EndDateTime, pageID, langID)
    End Sub
    Protected Sub QueryGetAnalyticsInfoForLanguage(ByVal startDateTime As DateTime, ByVal endDateTime As DateTime, ByVal pageID As String, ByVal langID As String)
        _AnalyticsData = Analytics.QueryGetAnalyticsInfoForLanguage(GetMinDateStr(startDateTime), GetMaxDateStr(endDateTime), pageID, langID)
    End Sub

    #End Region

#Region "Preferences "

    ''' <summary>
    ''' Subclasses put their query and rendering here; nothing in this class calls it.
    ''' </summary>
    Public MustOverride Sub Initialize()
#End Region

End Class
