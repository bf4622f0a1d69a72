' Describes one entry of an AxMenuData menu as a flat XML-serializable record, and each public
' field maps to one child element. It has no child list of its own: HasChildren is only a flag,
' and the item sits in the Item array of the AxMenuData that holds it.
Imports System
Imports System.Xml
Imports System.Xml.Serialization

Namespace Common
    <Serializable()> _
	<XmlRootAttribute()> _
    Public Class AxMenuItemData 

#Region "Constructor"

        Public Sub New() 
        End Sub

#End Region

#Region "Members"

        <XmlElement()> Public ItemID As Long
        <XmlElement()> Public ItemType As EkEnumeration.CMSMenuItemType
        <XmlElement()> Public ItemSubType As Integer
        <XmlElement()> Public ItemContentSubType As Integer
        <XmlElement()> Public ItemImage As String
        <XmlElement()> Public ItemImageOverride As Boolean
        <XmlElement()> Public ItemTitle As String
        <XmlElement()> Public ItemLink As String
        <XmlElement()> Public ItemTarget As String
        <XmlElement()> Public FolderID As Long
        <XmlElement()> Public AncestorID As Long
        <XmlElement()> Public ContentLanguage As Long
        <XmlElement()> Public ID As Long
        <XmlElement()> Public HasChildren As Boolean
        <XmlElement()> Public TreeID As String
        <XmlElement()> Public AssociatedFolderIdList As String
        <XmlElement()> Public AssociatedTemplates As String

#End Region

    End Class


End Namespace
