' Holds a plain content search: folder path, recursion, text and search type, preview and fragment
' flags, count and ordering. Unlike SearchAssetRequest, it extends no base class and sets no
' defaults, so strings start as Nothing and enums start at zero.
Imports System.Xml
Imports System.Xml.Serialization

Namespace Common
	<Serializable()> _
	<XmlRootAttribute()> _
	Public Class SearchContentRequest
#Region "Constructor"

		Public Sub New()
		End Sub

#End Region

#Region "Members and Methods"

		<XmlElement()> Public MaxNumber As Integer
        <XmlElement()> Public FolderPath As String
        <XmlElement()> Public Recursive As Boolean
        <XmlElement()> Public SearchType As EkEnumeration.SearchTypes
        <XmlElement()> Public SearchText As String
        <XmlElement()> Public PreviewMode As Boolean 
		<XmlElement()> Public AllowFragments As Boolean
		<XmlElement()> Public OrderByDirection As EkEnumeration.OrderByDirection
		<XmlElement()> Public OrderBy As EkEnumeration.SearchOrderBy

#End Region
	End Class
End Namespace
