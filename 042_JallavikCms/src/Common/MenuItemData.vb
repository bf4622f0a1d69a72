' Describes one menu entry for XML serialization, with an optional Menu field that nests a whole
' MenuData submenu under the entry.
Imports System
Imports System.Xml
Imports System.Xml.Serialization

Namespace Common
    <Serializable()> _
	<XmlRootAttribute()> _
    Public Class MenuItemData 
        Implements ICloneable 

#Region "Constructor"

        Public Sub New() 
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' After the shallow MemberwiseClone, Menu.Clone gives the copy its own MenuData with its
        ''' own Item array, though the entries in that array are still shared with the source. A
        ''' Nothing Menu throws inside the Try, the exception is ignored, and Menu stays Nothing.
        ''' </summary>
        Public Function Clone() As Object Implements System.ICloneable.Clone
            Dim c As MenuItemData = Me.MemberwiseClone()
            Try
                c.Menu = Menu.Clone()
            Catch ex As Exception
            End Try
            Return c
        End Function


#End Region

#Region "Members"


        <XmlElement()> Public ItemID As Long
        <XmlElement()> Public ItemType As EkEnumeration.CMSMenuItemType
        <XmlElement()> Public ItemSubType As Integer
        <XmlElement()> Public ItemContentSubType As Integer
        <XmlElement()> Public ItemImage As String
        <XmlElement()> Public ItemImageOverride As Boolean
        <XmlElement()> Public ItemTitle As String
        <XmlElement()> Public ItemDescription As String
        <XmlElement()> Public ItemLink As String
        <XmlElement()> Public ItemTarget As String
        <XmlElement()> Public ItemQuickLink As String

        <XmlElement()> Public Menu As MenuData

#End Region

    End Class
End Namespace
