' Holds a menu and its items for XML serialization. Item holds MenuItemData entries, and each
' entry may point to a submenu MenuData, so the two classes form a tree that Clone copies only
' partly.
Imports System
Imports System.Xml
Imports System.Xml.Serialization

Namespace Common
    <Serializable()> _
		<XmlRootAttribute()> _
    Public Class MenuData 
        Implements ICloneable 

#Region "Constructor"

        Public Sub New()
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' MemberwiseClone copies every field, so at first the copy shares the Item reference.
        ''' Item.Clone then gives the copy its own array, but that array still holds the same
        ''' MenuItemData objects. If Item is Nothing, the call throws, the empty Catch drops the
        ''' exception, and the copy keeps Nothing.
        ''' </summary>
        Public Function Clone() As Object Implements System.ICloneable.Clone
            Dim c As MenuData = Me.MemberwiseClone()
            Try
                c.Item = Item.Clone()
            Catch ex As Exception
            End Try
            Return c
        End Function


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
        <XmlElement()> Public AssociatedFolders As String
        <XmlElement()> Public AssociatedTemplates As String
        <XmlElement()> Public HasChildren As Boolean
        <XmlElement()> Public Item() As MenuItemData

#End Region

    End Class
End Namespace
