' Holds one sitemap node's title, URL, description, order and folder, content and language IDs for
' XML serialization, and WebsiteMap extends it with child nodes.
Imports System.Xml.Serialization

Namespace Common
	<Serializable()> _
    <XmlRootAttribute()> _
	Public Class SitemapPath

#Region "Constructor"

		Public Sub New()
		End Sub

#End Region

#Region "Members"

		<XmlElement()> Public Title As String
		<XmlElement()> Public Url As String
		<XmlElement()> Public Description As String
		<XmlElement()> Public Order As Integer
		<XmlElement()> Public FolderId As Long
		<XmlElement()> Public ContentId As Long
		<XmlElement()> Public Language As Integer

#End Region

	End Class
End Namespace
