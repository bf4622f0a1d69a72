' Describes a request for teasers on top of PageRequestData, covering folder and recursion, object
' and content type, ordering, count, paging, blog date range and retrieval flags. RssRequest
' builds on it and inherits its defaults.
Imports System.Xml
Imports System.Xml.Serialization

Namespace Common
	<Serializable()> _
	<XmlRootAttribute()> _
	Public Class TeasersRequest
		Inherits PageRequestData

#Region "Constructor"

		''' <summary>
		''' Only StartDate and Host get defaults, both empty strings, so they serialize as empty
		''' elements. StartDate is a string, not a DateTime, and every other field keeps its type
		''' default.
		''' </summary>
		Public Sub New()
            Me.StartDate = ""
            Me.Host = ""
		End Sub

#End Region

#Region "Members and Methods"

		<XmlElement()> Public RetrieveSummary As Boolean
        <XmlElement()> Public Recursive As Boolean
        <XmlElement()> Public Folder As String
        <XmlElement()> Public PreviewMode As Boolean
		<XmlElement()> Public OrderBy As EkEnumeration.TeasersOrderBy
		<XmlElement()> Public OrderByDirection As EkEnumeration.OrderByDirection
        <XmlElement()> Public MaxNumber As Integer
		<XmlElement()> Public ObjectType As EkEnumeration.TeasersObjects
		<XmlElement()> Public GetHtml As Boolean
		<XmlElement()> Public ContentType As EkEnumeration.CMSContentType
		<XmlElement()> Public StartDate As String
		<XmlElement()> Public Host As String
		<XmlElement()> Public EnablePaging As Boolean
		<XmlElement()> Public PrivateExists As Boolean
		<XmlElement()> Public BlogRange As EkEnumeration.BlogStartDateRange
        <XmlElement()> Public GetAnalyticsData As Boolean

#End Region

	End Class
End Namespace
