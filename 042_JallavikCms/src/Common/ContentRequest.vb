' Describes a request for content items by adding an ID list, ordering, a count limit, a content
' type and retrieval flags to PageRequestData. The constructor sets nothing, so every field keeps
' its type's default until a caller fills it.
Imports System.Xml
Imports System.Xml.Serialization

Namespace Common
	<Serializable()> _
	<XmlRootAttribute()> _
	Public Class ContentRequest 
        Inherits PageRequestData 

#Region "Constructor"

		Public Sub New()
		End Sub

#End Region

#Region "Members and Methods"

        <XmlElement()> Public RetrieveSummary As Boolean
        ''' <summary>
        ''' Holds the IDs as one string, and this class does no parsing or checking of it.
        ''' </summary>
        <XmlElement()> Public Ids As String
        <XmlElement()> Public DynamicId As Long
        <XmlElement()> Public PreviewMode As Boolean
        <XmlElement()> Public OrderBy As EkEnumeration.ContentListOrderBy
        <XmlElement()> Public OrderByDirection As EkEnumeration.OrderByDirection
        <XmlElement()> Public MaxNumber As Integer
        <XmlElement()> Public GetHtml As Boolean
        <XmlElement()> Public ContentType As EkEnumeration.CMSContentType
        <XmlElement()> Public MetaTag As String
		<XmlElement()> Public LibraryType As Integer
        <XmlElement()> Public PrivateExists As Boolean
        <XmlElement()> Public GetAnalyticsData As Boolean

#End Region

	End Class
End Namespace
