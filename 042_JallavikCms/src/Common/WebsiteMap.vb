' Extends SitemapPath with an array of child WebsiteMap nodes, so one root object serializes a
' whole site tree.
Imports System.Xml
Imports System.Xml.Serialization

Namespace Common
	<Serializable()> _
	<XmlRootAttribute()> _
	Public Class WebsiteMap
		Inherits SitemapPath

#Region "Constructor"

		Public Sub New()
		End Sub

#End Region

#Region "Members"

		<XmlElement()> _
		Public childrenNodes() As WebsiteMap

#End Region

	End Class
End Namespace
