Imports System.Xml.Serialization

Namespace Global.Jallavik.Cms.Common

    ''' <summary>
    ''' One hit of a content, asset or library search: the item, its folder, dates and editor, and
    ''' for library hits the library entry. The search services hand it out as it stands.
    ''' </summary>
    <Serializable()>
    Public Class SearchContentItem
        ''' <summary>
        ''' When XmlSerializer writes a hit, each public field becomes a child element of the same
        ''' name; a reference field left Nothing is left out rather than written empty.
        ''' </summary>
        <XmlElement()> Public AssetInfo As AssetData
        <XmlElement()> Public ID As Long
        <XmlElement()> Public ContentText As String
        <XmlElement()> Public ItemStatus As String
        <XmlElement()> Public LanguageID As Integer
        <XmlElement()> Public Title As String
        ''' <summary>
        ''' DateCreated cannot be Nothing, so it is always written, as DateTime.MinValue when never
        ''' set; the Display fields carry the text shown for each date.
        ''' </summary>
        <XmlElement()> Public DateCreated As DateTime
        <XmlElement()> Public DisplayDateCreated As String
        <XmlElement()> Public LastEditorLname As String
        <XmlElement()> Public LastEditorFname As String
        ''' <summary>
        ''' Nullable, unlike DateCreated, so a hit can carry no modification date at all.
        ''' </summary>
        <XmlElement()> Public DateModified As Nullable(Of DateTime)
        <XmlElement()> Public DisplayDateModified As String
        <XmlElement()> Public TemplateFileName As String
        <XmlElement()> Public QuickLink As String
        <XmlElement()> Public Teaser As String
        <XmlElement()> Public FolderID As Long
        <XmlElement()> Public FolderPath As String
        ''' <summary>
        ''' GoLiveDate and EndDate, like Size and Rank, are kept as text and written exactly as set.
        ''' </summary>
        <XmlElement()> Public GoLiveDate As String
        <XmlElement()> Public EndDate As String
        <XmlElement()> Public Size As String
        <XmlElement()> Public Rank As String
        <XmlElement()> Public PrivateContent As Boolean
        ''' <summary>
        ''' XmlSerializer writes this enum by member name, not by number.
        ''' </summary>
        <XmlElement()> Public ContentType As EkEnumeration.CMSContentType
        <XmlElement()> Public LibraryID As Long
        <XmlElement()> Public LibraryParentID As Long
        <XmlElement()> Public LibraryTypeID As Integer
        <XmlElement()> Public LibraryFileName As String
        <XmlElement()> Public LibraryThumbnail As String
        <XmlElement()> Public LibraryTitle As String
        <XmlElement()> Public Permissions As Jallavik.Cms.PermissionData
        <XmlElement()> Public AssetVersion As String
        <XmlElement()> Public Image As String
        <XmlElement()> Public ImageThumbnail As String
    End Class

End Namespace
