' Carries one content block ready for display, serializable to XML. It holds title, IDs, language,
' HTML, folder, privacy and status; go-live and end dates with display strings; five XSLT strings
' with a DefaultXslt number; and content type, template, field list, images and asset data.
Imports System.Xml
Imports System.Xml.Serialization
Imports System

Namespace Common
	<Serializable()> _
	<XmlRootAttribute()> _
	Public Class ShowContentBlock

#Region "Constructor"

		''' <summary>
		''' Image and ImageThumbnail start empty, so they serialize as empty elements. Setting
		''' AssetData to Nothing matches the default, so its element is left out until it is set.
		''' </summary>
		Public Sub New()
            Me.Image = ""
            Me.ImageThumbnail = ""
            Me.AssetData = Nothing
		End Sub

#End Region

#Region "Members"

		<XmlElement()> Public Title As String
        <XmlElement()> Public ContentID As Long
		<XmlElement()> Public ContentLanguage As Integer
		<XmlElement()> Public Html As String
		''' <summary>
		''' FolderID is a String here, not the Long used by the other records.
		''' </summary>
		<XmlElement()> Public FolderID As String
		<XmlElement()> Public PrivateContent As Boolean
        <XmlElement()> Public GoLiveDate As DateTime
        <XmlElement()> Public DisplayGoLiveDate As String
        <XmlElement()> Public EndDate As DateTime
        <XmlElement()> Public DisplayEndDate As String
        <XmlElement()> Public EndDateAction As EkEnumeration.CMSEndDateAction
       <XmlElement()> Public ContentStatus As String
        <XmlElement()> Public Xslt1 As String 'Old style single stage displayXslt
        <XmlElement()> Public Xslt2 As String
        <XmlElement()> Public Xslt3 As String
        <XmlElement()> Public Xslt4 As String
        <XmlElement()> Public Xslt5 As String
        <XmlElement()> Public DefaultXslt As Integer
        <XmlElement()> Public PackageDisplayXslt As String
        <XmlElement()> Public ContentType As EkEnumeration.CMSContentType
        <XmlElement()> Public TemplateID As Long
        <XmlElement()> Public FieldList As String
        <XmlElement()> Public Image As String
        <XmlElement()> Public ImageThumbnail As String
        <XmlElement()> Public AssetData As AssetData

#End Region

	End Class
End Namespace
