Imports System.Web
Imports Jallavik.Cms.DataIO

''' <summary>
''' What EkContent implements beside the data layer's IPermission, and the enums its callers name
''' as EkContent.X.
''' </summary>
Partial Public Class EkContent
    Implements IDistribution, IContent

    ''' <summary>
    ''' The permission members EkContent implements on top of the data layer's IPermission, which
    ''' EkLibrary and PrivateMessage implement as it stands.
    ''' </summary>
    Public Interface IPermission
        Inherits Jallavik.Cms.DataIO.IPermission
        Sub DeleteGroupPermission(ByVal groupId As Long)
        Sub RemoveGroupFromApprovalChains(ByVal groupId As Long)
        Sub RemoveGroupFromFolderApprovalChains(ByVal groupId As Long)
        Sub RemoveGroupFromContentApprovalChains(ByVal groupId As Long)
        Function DeleteItemPermissionv2_0(ByVal PermObj As Collection) As Boolean
        Sub DeletePermission(ByVal id As Long, ByVal IsGroupId As Boolean, ByVal itemId As Long, ByVal itemType As EkEnumeration.CMSObjectTypes)
        Function DisableItemInheritancev2_0(ByVal ItemObj As Collection) As Boolean
        Function UpdateFolderPreapproval(ByVal cFolder As Collection) As Boolean
        Function ReadCollection(ByVal CollectionId As Long) As CollectionBaseData
        Function ReadFolder(ByVal FolderId As Long) As FolderData
        Function GetContentFlag(ByVal flag_id As Long) As ContentFlagData
        Sub DeleteContentFlag(ByVal flag_id As Long)
        Function UpdateContentFlag(ByVal cfFlag As ContentFlagData) As ContentFlagData
    End Interface

#Region "enums"

    Public Enum PermissionRequestType As Integer
        All
        Assigned
        UnAssigned
    End Enum

    ''' <summary>
    ''' PermissionUserType is specific to the call GetUserPermissions.
    ''' </summary>
    Public Enum PermissionUserType As Integer
        All
        Cms
        Membership
    End Enum

    Public Enum PermissionResultType As Integer
        Common
        All
        Folder
        Content
        Task
    End Enum

    ''' <summary>
    ''' Defines whether a result is for published or staged content.
    ''' </summary>
    Public Enum ContentResultType As Integer
        Published = 0
        [Staged] = 1
    End Enum

#End Region

    ''' <summary>
    ''' True when the caller holds PermissionType (a key of EkSite.GetPermissions, any case, e.g.
    ''' "ReadOnly", "Edit", "IsLoggedIn") on the object. The internal admin account is always allowed.
    ''' </summary>
    Public Function IsAllowed(ByVal ObjectId As Long, ByVal ObjectLanguage As Integer, ByVal RequestType As String, ByVal PermissionType As String, Optional ByVal CallerId As Long = 0) As Boolean Implements Jallavik.Cms.DataIO.IPermission.IsAllowed
        If CallerId = 0 Then
            CallerId = m_RequestInfo.CallerId
        End If
        If CallerId = EkEnumeration.UserGroups.InternalAdmin Then
            Return True
        End If
        Dim perms As Hashtable = New Site.EkSite(m_RequestInfo).GetPermissions(CallerId, ObjectId, ObjectLanguage, RequestType, Nothing)
        For Each key As String In perms.Keys
            If String.Equals(key, PermissionType, StringComparison.OrdinalIgnoreCase) Then
                Return Convert.ToBoolean(perms(key))
            End If
        Next
        Return False
    End Function

    Public Sub AddAssetForImageTool(ByVal OldFilename As String, ByVal NewFilename As String) Implements Jallavik.Cms.DataIO.IPermission.AddAssetForImageTool
        Call New EkLibraryRW(m_RequestInfo).AddAssetForImageTool(OldFilename, NewFilename)
    End Sub

    Public Sub DeleteAssetForImageTool(ByVal Filename As String) Implements Jallavik.Cms.DataIO.IPermission.DeleteAssetForImageTool
        Call New EkLibraryRW(m_RequestInfo).DeleteAssetForImageTool(Filename)
    End Sub

    ''' <summary>
    ''' Tidies HTML into XHTML (no doctype, numeric entities); the tidier's messages go to errors.
    ''' </summary>
    Private Sub HTML2XHTML(ByVal html As String, ByRef xhtml As String, ByRef errors As TidyNet.TidyMessageCollection)
        Dim tidy As New TidyNet.Tidy()
        tidy.Options.DocType = TidyNet.DocType.Omit
        tidy.Options.CharEncoding = TidyNet.CharEncoding.UTF8
        tidy.Options.Xhtml = True
        tidy.Options.XmlOut = True
        tidy.Options.NumEntities = True
        tidy.Options.QuoteAmpersand = True
        tidy.Options.TidyMark = False
        errors = New TidyNet.TidyMessageCollection()
        Using input As New IO.MemoryStream(Text.Encoding.UTF8.GetBytes(html)), output As New IO.MemoryStream()
            tidy.Parse(input, output, errors)
            xhtml = Text.Encoding.UTF8.GetString(output.ToArray())
        End Using
    End Sub
End Class

''' <summary>
''' Links between a distributed copy of content and its source (content or a SharePoint item).
''' </summary>
Public Interface IDistribution
    Sub AddDistributionRelationship(ByVal sourceContentId As Long, ByVal destinationContentId As Long, ByVal languageId As Int32)
    Sub AddDistributionRelationship(ByVal sharepointListId As Guid, ByVal sharepointItemId As Long, ByVal destinationContentId As Long, ByVal languageId As Int32)
    Sub DeleteDistributionRelationship(ByVal sourceContentId As Long, ByVal languageId As Int32)
    Sub DeleteDistributionRelationship(ByVal sharepointListId As Guid, ByVal sharepointItemId As Long, ByVal languageId As Int32)
    Function GetDestinationContentId(ByVal sourceContentId As Long) As Long
    Function GetDestinationContentId(ByVal sharepointListId As Guid, ByVal sharepointItemId As Long) As Long
    Function GetSourceContentId(ByVal destinationContentId As Long) As Long
    Function GetSourceSharepointId(ByVal destinationContentId As Long) As Guid
    Function GetFolderIdForContentId(ByVal contentId As Long) As Long
End Interface

''' <summary>
''' Content lookups, taxonomy synchronization and HTML cleaning.
''' </summary>
Public Interface IContent
    Sub UpdateTaxonomySynchronization(ByVal taxonomyId As Long, ByVal synchronize As Boolean)
    Function IsSynchronizedTaxonomy(ByVal taxonomyId As Long, ByVal languageId As Integer) As Boolean
    Function GetContentByTitle(ByVal title As String, ByVal folderId As Long) As ContentData
    Function GetContentList(ByVal criteria As Criteria(Of ContentProperty)) As List(Of ContentData)
    Function GetContentList(ByVal criteria As Criteria(Of ContentProperty), ByVal folderRecursive As Boolean) As List(Of ContentData)
    Function GetContentList(ByVal criteria As Criteria(Of ContentProperty), ByVal folderRecursive As Boolean, ByVal filterNonReadableContent As Boolean) As List(Of ContentData)
    Function ConvertHtmlContenttoXHTML(ByVal rawHtml As String) As String
End Interface
