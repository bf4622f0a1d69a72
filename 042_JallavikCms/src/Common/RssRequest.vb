' Adds a server name, URL and URL parameters to TeasersRequest. The implicit base constructor call
' still sets StartDate and Host to empty strings.
Imports System.Xml
Imports System.Xml.Serialization

Namespace Common
	<Serializable()> _
	<XmlRootAttribute()> _
	Public Class RssRequest
        Inherits TeasersRequest

#Region "Constructor"

        Public Sub New()
        End Sub

#End Region

#Region "Members and Methods"

        <XmlElement()> Public ServerName As String
        <XmlElement()> Public Url As String
        <XmlElement()> Public UrlParameters As String

#End Region

    End Class
End Namespace
