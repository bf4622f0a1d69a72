' Holds one menu and its items as an XML-serializable record, and each public field becomes a
' child element of an AxMenuData root. The empty public constructor is the parameterless one that
' XmlSerializer needs to rebuild the object from XML.
Imports System
Imports System.Xml
Imports System.Xml.Serialization

Namespace Common
    <Serializable()> _
	<XmlRootAttribute()> _
    Public Class AxMenuData  

#Region "Constructor"

        Public Sub New()
        End Sub

#End Region

#Region "Members"

        <XmlElement()> Public ID As Long
        <XmlElement()> Public Title As String
        <XmlElement()> Public Template As String
        <XmlElement()> Public Type As EkEnumeration.CMSMenuItemType
        <XmlElement()> Public Link As String
        <XmlElement()> Public ParentID As Long
        <XmlElement()> Public AncestorID As Long
        <XmlElement()> Public FolderID As Long
        <XmlElement()> Public Description As String
        <XmlElement()> Public Image As String
        <XmlElement()> Public ImageOverride As Boolean
        <XmlElement()> Public HasChildren As Boolean
        <XmlElement()> Public ContentLanguage As Long
        <XmlElement()> Public TreeID As String
        <XmlElement()> Public AssociatedFolderIdList As String
        <XmlElement()> Public AssociatedTemplates As String
        ''' <summary>
        ''' Each entry is written as a repeated Item element directly under the root, with no
        ''' wrapping array element. A Nothing array writes no Item elements at all.
        ''' </summary>
        <XmlElement()> Public Item() As AxMenuItemData
        ''' <summary>
        ''' ItemCount is stored on its own, and nothing here derives it from Item, so code that
        ''' fills the array has to set it too.
        ''' </summary>
        <XmlElement()> Public ItemCount As Long
        <XmlElement()> Public EnableReplication As Boolean

#End Region

    End Class
End Namespace
