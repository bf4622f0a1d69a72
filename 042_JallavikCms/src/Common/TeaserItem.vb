' Holds one teaser for a content item: title, IDs, type, language, editor names, dates with
' display strings, inheritance, privacy, teaser text, links and status. The constructor sets
' nothing, so DateTime fields start at Date.MinValue and strings start as Nothing, which
' XmlSerializer leaves out.
Imports System.Xml
Imports System.Xml.Serialization

Namespace Common
	<Serializable()> _
	<XmlRootAttribute()> _
	Public Class TeaserItem

#Region "Constructor"

		Public Sub New()
		End Sub

#End Region

#Region "Members"

		<XmlElement()> Public Title As String
		<XmlElement()> Public ID As Long
		<XmlElement()> Public Language As Integer
		<XmlElement()> Public Type As Integer
		<XmlElement()> Public DateCreated As DateTime
		<XmlElement()> Public DisplayDateCreated As String
		<XmlElement()> Public LastEditorLname As String
		<XmlElement()> Public LastEditorFname As String
		<XmlElement()> Public DateModified As DateTime
		<XmlElement()> Public DisplayDateModified As String
		<XmlElement()> Public UserId As Long
		<XmlElement()> Public FolderID As Long
		<XmlElement()> Public Inherited As Boolean
		''' <summary>
		''' InheritedFrom is an Integer, while ID, UserId and FolderID are Long.
		''' </summary>
		<XmlElement()> Public InheritedFrom As Integer
		<XmlElement()> Public StartDate As DateTime
		<XmlElement()> Public DisplayStartDate As String
		<XmlElement()> Public EndDate As DateTime
		<XmlElement()> Public DisplayEndDate As String
		<XmlElement()> Public PrivateFlag As Boolean
		<XmlElement()> Public Teaser As String
		<XmlElement()> Public TemplateLink As String
		<XmlElement()> Public QuickLink As String
		<XmlElement()> Public Status As EkEnumeration.ItemStatus

#End Region

	End Class
End Namespace
