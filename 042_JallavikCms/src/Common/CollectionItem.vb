' Holds one item of a content collection as an XML-serializable record, with parallel DateTime and
' display-string fields for its dates.
Imports System.Xml
Imports System.Xml.Serialization

Namespace Common
	<Serializable()> _
	<XmlRootAttribute()> _
	Public Class CollectionItem

#Region "Constructor"

		Public Sub New()
            ' Date.MinValue is already the DateTime default. Giving DisplayDateCreated an empty
            ' string instead of Nothing makes XmlSerializer write an empty element for it, while
            ' the other Display strings stay Nothing and are left out.
            Me.DateCreated = Date.MinValue
            Me.DisplayDateCreated = ""
		End Sub

#End Region

#Region "Members And Methods"

		<XmlElement()> Public ID As Long
		<XmlElement()> Public Title As String
		<XmlElement()> Public Teaser As String
		<XmlElement()> Public DateModified As DateTime
        <XmlElement()> Public DisplayDateModified As String
        <XmlElement()> Public LastEditorLname As String
        <XmlElement()> Public LastEditorFname As String
        <XmlElement()> Public Comment As String
        <XmlElement()> Public StartDate As DateTime
        <XmlElement()> Public DisplayStartDate As String
        <XmlElement()> Public EndDate As DateTime
        <XmlElement()> Public DisplayEndDate As String
        <XmlElement()> Public Links As String
        <XmlElement()> Public Html As String
        <XmlElement()> Public DateCreated As DateTime
        <XmlElement()> Public DisplayDateCreated As String

#End Region

	End Class
End Namespace
