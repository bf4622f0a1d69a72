' Wraps analytics queries and visit recording. The constructor validates the request information
' and builds one EkAnalyticsRW, and every method forwards its arguments unchanged to it and
' returns its result.
Imports Jallavik.Cms.Content
Namespace Global.Jallavik.Cms
	Public Class EkAnalytics
		Dim m_RequestInfo As Common.EkRequestInformation = Nothing
		Dim m_AnalyticsRW As EkAnalyticsRW = Nothing

		Public Sub New(ByVal RI As Common.EkRequestInformation)
			m_RequestInfo = RI
			' ValidateRI is called before EkAnalyticsRW is constructed, so the RW object is built
			' only after that check returns.
			Common.EkRequestInformation.ValidateRI(m_RequestInfo)
			m_AnalyticsRW = New EkAnalyticsRW(m_RequestInfo)
		End Sub

		''' <summary>
		''' Dates and page ID travel as strings with no parsing here; their format is whatever
		''' EkAnalyticsRW accepts.
		''' </summary>
		Public Function QueryGetAnalyticsInfo(ByVal minDate As String, ByVal maxDate As String, ByVal pageID As String) As DataSet
			Return m_AnalyticsRW.QueryGetAnalyticsInfo(minDate, maxDate, pageID)
		End Function

		Public Function QueryGetAnalyticsInfoForLanguage(ByVal minDate As String, ByVal maxDate As String, ByVal pageID As String, ByVal langID As String) As DataSet
			Return m_AnalyticsRW.QueryGetAnalyticsInfoForLanguage(minDate, maxDate, pageID, langID)
		End Function

		''' <summary>
		''' lessOrEqual and the restriction pair are forwarded as given.
		''' </summary>
		Public Function QueryAnalytics(ByVal minDate As String, ByVal maxDate As String, ByVal lessOrEqual As Boolean, ByVal restrictionType As String, ByVal restriction As String) As DataSet
			Return m_AnalyticsRW.QueryAnalytics(minDate, maxDate, lessOrEqual, restrictionType, restriction)
		End Function

		Public Function QueryPageAnalytics(ByVal minDate As String, ByVal maxDate As String, ByVal url As String, ByVal contentID As Long) As DataSet
			Return m_AnalyticsRW.QueryPageAnalytics(minDate, maxDate, url, contentID)
		End Function

		''' <summary>
		''' Records one visit; nothing is returned.
		''' </summary>
		Public Sub InsertSingleRecord(ByVal content_id As Long, ByVal user_id As Long, ByVal visitor_id As String, ByVal referring_url As String, ByVal url As String, ByVal visit_type As Integer)
			m_AnalyticsRW.InsertSingleRecord(content_id, user_id, visitor_id, referring_url, url, visit_type)
		End Sub
	End Class
End Namespace
