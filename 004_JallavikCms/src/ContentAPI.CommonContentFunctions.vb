' Converts the rows returned by the content and module layers into typed results: arrays of user
' permission rows, a bit-flag summary of what the current user may do with one piece of content, a
' folder's style sheet or path string, editable content with its links reverted, and arrays of
' form records. Most methods build a keyed Collection of criteria, make one call through
' EkContentRef or EkModuleRef, then copy each 1-based collection item into a 0-based array. The
' three array methods return Nothing when no rows come back. Errors in most methods go to
' EkException.ThrowException, but GetUserPermissionsForContent turns any error into a result of
' zero.
Option Explicit On
Imports Microsoft.VisualBasic

Imports System.Web
Imports System.Web.Caching
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.PackageDataIO
Imports Jallavik.Cms.Content.EkContentCollection
Imports Jallavik.Cms.BusinessObjects
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Commerce

Partial Public Class ContentAPI
    Inherits CommonApi

#Region "COmmon content functions"
    ''' <summary>
    ''' Returns one UserPermissionData per row for the item. PermissionType picks which EkContent
    ''' query runs, but only when PermissionRequest is All. With any other pair, collData stays
    ''' Nothing, so the Count check throws and the error goes through EkException.ThrowException.
    ''' Like every other error here, an ArgumentException from a bad group list is also passed to
    ''' EkException.ThrowException by the outer Catch.
    ''' </summary>
    Public Function GetUserPermissions(ByVal Id As Int64, ByVal ItemType As String, ByVal UserId As Int64, ByVal UserGroupList As String, Optional ByVal PermissionType As PermissionUserType = PermissionUserType.All, Optional ByVal PermissionRequest As PermissionRequestType = PermissionRequestType.All) As UserPermissionData()
        Dim collData As Collection = Nothing
        Dim retData As UserPermissionData() = Nothing
        Dim iCount As Integer = 0
        ' The criteria key for the user id. The other keys (UserGroupList, ItemID, RequestType)
        ' are written inline below.
        Const sKEYNAME As String = "UserID"

        Try
            Dim refEkContent As Jallavik.Cms.Content.EkContent
            Dim Criteria As Collection
            Criteria = New Collection
            ' A UserId of 0 goes into the criteria as an empty string under the UserID key, not as
            ' the number 0.
            If UserId = 0 Then
                Criteria.Add("", sKEYNAME)
            Else
                Criteria.Add(UserId, sKEYNAME)
            End If
            ' The group list is only checked here: every comma-separated piece must parse as a
            ' Long. For example, "3, 7" passes because Long.Parse accepts surrounding spaces.
            ' "3,,7" and "3,x" fail, because an empty or non-numeric piece raises FormatException,
            ' which is rethrown as ArgumentException.
            If UserGroupList <> "" Then
                Dim groupIdList As New List(Of Long)
                Dim idStrings() As String = UserGroupList.Split(","c)
                For Each idString As String In idStrings
                    Try
                        groupIdList.Add(Long.Parse(idString))
                    Catch ex As System.FormatException
                        Throw New ArgumentException("Specify comma (,) separated group id for UserGroupList.", "UserGroupList", ex)
                    End Try
                Next
            End If
            ' The raw string is passed on, not the parsed ids. It is added even when empty, so the
            ' key is always present.
            Criteria.Add(UserGroupList, "UserGroupList")
            Criteria.Add(Id, "ItemID")
            Criteria.Add(ItemType, "RequestType")
            refEkContent = EkContentRef
            If PermissionType = PermissionUserType.Cms And PermissionRequest = PermissionRequestType.All Then
                collData = refEkContent.GetCmsOrderedItemPermissionsV4(Criteria)
            ElseIf PermissionType = PermissionUserType.Membership And PermissionRequest = PermissionRequestType.All Then
                collData = refEkContent.GetMemShpOrderedItemPermissionsV4(Criteria)
            ElseIf PermissionType = PermissionUserType.All And PermissionRequest = PermissionRequestType.All Then
                collData = refEkContent.GetOrderedItemPermissionsv2_0(Criteria)
            End If
            ' Copies the 1-based collection into the 0-based array. For example, three rows give
            ' iCount 1, 2, 3, which fill retData(0), retData(1) and retData(2).
            If (collData.Count > 0) Then
                ReDim retData(collData.Count - 1)
                Dim max As Integer = collData.Count
                iCount = 1
                While iCount <= max
                    retData(iCount - 1) = New UserPermissionData
                    ' UserID, UserGroupID, DisplayUserName, ContentId and FolderId are read
                    ' through GetValue with a default argument: 0, -1, "", 0 and -1 in that order.
                    ' Every other field indexes the row directly by its key.
                    retData(iCount - 1).UserId = GetValue(collData.Item(iCount), "UserID", 0)
                    retData(iCount - 1).GroupId = GetValue(collData.Item(iCount), "UserGroupID", -1)
                    retData(iCount - 1).GroupName = collData.Item(iCount).Item("UserGroupName")
                    retData(iCount - 1).Domain = collData.Item(iCount).Item("Domain")
                    retData(iCount - 1).GroupDomain = collData.Item(iCount).Item("UserGroupDomain")
                    retData(iCount - 1).DisplayGroupName = collData.Item(iCount).Item("DisplayUserGroupName")
                    retData(iCount - 1).UserName = collData.Item(iCount).Item("UserName")
                    retData(iCount - 1).DisplayUserName = GetValue(collData.Item(iCount), "DisplayUserName", "")
                    retData(iCount - 1).IsMembershipUser = collData.Item(iCount).Item("MembershipUser")
                    retData(iCount - 1).IsReadOnly = collData.Item(iCount).Item("ReadOnly")
                    retData(iCount - 1).CanAdd = collData.Item(iCount).Item("Add")
                    retData(iCount - 1).CanEdit = collData.Item(iCount).Item("Edit")
                    retData(iCount - 1).CanDelete = collData.Item(iCount).Item("Delete")
                    retData(iCount - 1).CanRestore = collData.Item(iCount).Item("Restore")
                    retData(iCount - 1).IsReadOnlyLib = collData.Item(iCount).Item("ReadOnlyLib")
                    retData(iCount - 1).CanAddToHyperlinkLib = collData.Item(iCount).Item("AddToHyperlinkLib")
                    retData(iCount - 1).CanAddToImageLib = collData.Item(iCount).Item("AddToImageLib")
                    retData(iCount - 1).CanAddToFileLib = collData.Item(iCount).Item("AddToFileLib")
                    retData(iCount - 1).CanAddFolders = collData.Item(iCount).Item("AddFolders")
                    retData(iCount - 1).CanEditFolders = collData.Item(iCount).Item("EditFolders")
                    retData(iCount - 1).CanDeleteFolders = collData.Item(iCount).Item("DeleteFolders")
                    retData(iCount - 1).IsCollections = collData.Item(iCount).Item("Collections")
                    retData(iCount - 1).CanEditProperties = collData.Item(iCount).Item("EditProperties")
                    retData(iCount - 1).CanEditApprovals = collData.Item(iCount).Item("EditApprovals")
                    retData(iCount - 1).CanEditQLinks = collData.Item(iCount).Item("EditQlinks")
                    retData(iCount - 1).CanOverwriteLib = collData.Item(iCount).Item("OverwriteLib")
                    retData(iCount - 1).CanTraverseFolders = collData.Item(iCount).Item("TransverseFolder")
                    retData(iCount - 1).ContentId = GetValue(collData.Item(iCount), "ContentId", 0)
                    retData(iCount - 1).FolderId = GetValue(collData.Item(iCount), "FolderId", -1)
                    retData(iCount - 1).IsPrivateContent = collData.Item(iCount).Item("PrivateContent")
                    retData(iCount - 1).IsInherited = collData.Item(iCount).Item("Inherited")
                    retData(iCount - 1).InheritedFrom = collData.Item(iCount).Item("InheritedFrom")
                    iCount = iCount + 1
                End While
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return retData
    End Function

    ''' <summary>
    ''' Packs the current user's rights on one content item into userPermissions flags: edit = 2,
    ''' delete = 4, view = 8, read-only = 32. It loads the published content, its state and two
    ''' permission sets, then ORs in one bit per granted right. For example, a user with view and
    ''' delete rights but no edit rights, on content with status "A", gets 8 Or 4 = 12.
    ''' </summary>
    Public Function GetUserPermissionsForContent(ByVal contentID As Int64) As userPermissions
        Dim ci As Integer = 0
        Const sEdit As Integer = 2
        Const sDelete As Integer = 4
        Const sView As Integer = 8
        Const sReadOnly As Integer = 32

        Try
            ' All four lookups happen before any check, so a failure in any of them lands in the
            ' Catch and yields 0.
            Dim cContentData As ContentData = Me.GetContentById(contentID, ContentAPI.ContentResultType.Published)
            Dim contentState As ContentStateData = Me.GetContentState(contentID)
            Dim taskPermission As PermissionData = LoadPermissions(contentID, "tasks", PermissionResultType.Task)
            Dim liPermissions As PermissionData = LoadPermissions(contentID, "content", PermissionResultType.All)
            ' The task flags from the "tasks" permission set are copied onto the content
            ' permission set before any checks run.
            liPermissions.CanAddTask = taskPermission.CanAddTask
            liPermissions.CanDestructTask = taskPermission.CanDestructTask
            liPermissions.CanRedirectTask = taskPermission.CanRedirectTask
            liPermissions.CanDeleteTask = taskPermission.CanDeleteTask
            ' Administrators can view, edit and delete.
            If (liPermissions.IsAdmin = True) Then
                ' Admins return at once with 2 Or 4 Or 8 = 14. The read-only bit is never set for
                ' them, and the status checks are skipped.
                Return CType(sEdit Or sDelete Or sView, userPermissions)
            End If
            ' Read-only flag for all other users. 
            If (liPermissions.IsReadOnly = True) Then
                ci = ci Or sReadOnly
            End If
            ' Viewing rights.
            If (liPermissions.CanView = True) Then
                ci = ci Or sView
            End If
            ' Editing rights.
            If (liPermissions.CanEdit = True) Then
                ' Taken together, these branches grant edit for statuses O, I, S, T, P and A,
                ' whichever user holds the content. Any other status code gets no edit bit from
                ' CanEdit.
                If (cContentData.Status = "O" And contentState.CurrentUserId = Me.UserId) Then
                    ' Checked Out pages beling to current user (INCLUDING AUTHOR and ADMIN)
                    ci = ci Or sEdit
                ElseIf ((cContentData.Status = "I" Or cContentData.Status = "T") And cContentData.UserId = Me.UserId) Then
                    ci = ci Or sEdit
                ElseIf (cContentData.Status = "O" Or cContentData.Status = "I" Or cContentData.Status = "S" Or cContentData.Status = "T" Or cContentData.Status = "P") Then
                    ' Admin/Writer (Including Author / Admin)
                    ci = ci Or sEdit
                ElseIf (cContentData.Status = "A") Then
                    ' Admin
                    ci = ci Or sEdit
                End If
            Else
                ' No edit rights, but submitted content may still be editable.
                If (cContentData.Status = "S" Or cContentData.Status = "M") Then
                    ' Without CanEdit, content with status S or M is still editable only when
                    ' CanEditSumit is set.
                    If liPermissions.CanEditSumit = True Then
                        ci = ci Or sEdit
                    End If
                End If
            End If
            ' Delete rights.
            If (liPermissions.CanDelete = True) Then
                ci = ci Or sDelete
            End If
        Catch ex As Exception
            ' Any exception, including a failed content or permission load, gives 0, which is no
            ' rights. The caller cannot tell this apart from a user who genuinely has no rights.
            ci = 0
        End Try
        Return CType(ci, userPermissions)
    End Function

    ''' <summary>
    ''' Returns the "StyleSheet" entry of the item the folder lookup returns. Any error, including a
    ''' missing entry, goes through EkException.ThrowException.
    ''' </summary>
    Public Function GetStyleSheetByFolderID(ByVal Id As Int64) As System.String
        Dim sRetData As String = ""
        Try
            sRetData = EkContentRef.GetStyleSheetByFolderIDv2_0(Id).Item("StyleSheet")
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return sRetData
    End Function
    ''' <summary>
    ''' This method has no Try block, so errors from the content or site layer reach the caller
    ''' directly. When no edit data comes back, the result is Nothing and no link reverting is done.
    ''' </summary>
    Public Function GetContentForEditing(ByVal Id As Int64) As ContentEditData
        Dim reData As Jallavik.Cms.ContentEditData = Nothing
        Dim refSite As Jallavik.Cms.Site.EkSite
        Dim html As String = String.Empty
        Dim teaser As String = String.Empty
        refSite = EkSiteRef
        reData = EkContentRef.GetContentForEditing(Id)
        If Not (reData Is Nothing) Then
            ' Html and Teaser are copied into locals, handed to RevertLinks together with the
            ' multi-site list, and then written back. This way any change RevertLinks makes to the
            ' locals reaches the returned object.
            html = reData.Html
            teaser = reData.Teaser
            EkFunctions.RevertLinks(html, teaser, refSite.GetMultiSiteList(True))
            reData.Html = html
            reData.Teaser = teaser
        End If

        Return reData

    End Function
    ''' <summary>
    ''' Returns the folder path string from the content layer. Errors go through
    ''' EkException.ThrowException, and the result is empty only if the lookup itself returns empty.
    ''' </summary>
    Public Function GetPathByFolderID(ByVal Id As Int64) As System.String
        Dim sRetData As String = ""
        Try
            sRetData = EkContentRef.GetFolderPath(Id)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return sRetData
    End Function
#End Region

#Region "forms"
    ''' <summary>
    ''' Lists every form known to the module layer, with no criteria. The form Id comes from the
    ''' row's ContentId column, and every field is read directly by its key.
    ''' </summary>
    Public Function GetAllForms() As FormData()
        Dim collData As Collection
        Dim retData As FormData() = Nothing
        Dim iCount As Integer = 0

        Try
            collData = EkModuleRef.GetAllFormInfo()
            ' When no rows come back, retData stays Nothing, not an empty array, so callers must
            ' check for Nothing.
            If collData.Count > 0 Then
                ReDim retData(collData.Count - 1)
                Dim max As Integer = collData.Count
                iCount = 1
                While iCount <= max
                    retData(iCount - 1) = New FormData
                    retData(iCount - 1).Id = collData.Item(iCount).Item("ContentId")
                    retData(iCount - 1).Title = collData.Item(iCount).Item("FormTitle")
                    retData(iCount - 1).Description = collData.Item(iCount).Item("FormDescription")
                    retData(iCount - 1).ApprovalMethod = collData.Item(iCount).Item("ApprovalMethod")
                    retData(iCount - 1).Comment = collData.Item(iCount).Item("comment")
                    retData(iCount - 1).DateCreated = collData.Item(iCount).Item("DateCreated")
                    retData(iCount - 1).DisplayGoLive = collData.Item(iCount).Item("DisplayGoLive")
                    retData(iCount - 1).DisplayLastEditDate = collData.Item(iCount).Item("DisplayLastEditDate")
                    retData(iCount - 1).EditorFirstName = collData.Item(iCount).Item("EditorFName")
                    retData(iCount - 1).EditorLastName = collData.Item(iCount).Item("EditorLName")
                    retData(iCount - 1).FolderId = collData.Item(iCount).Item("FolderId")
                    retData(iCount - 1).GoLive = collData.Item(iCount).Item("GoLive")
                    retData(iCount - 1).InheritedFrom = collData.Item(iCount).Item("InheritedFrom")
                    retData(iCount - 1).IsInherited = collData.Item(iCount).Item("Inherited")
                    retData(iCount - 1).IsPrivate = collData.Item(iCount).Item("PrivateContent")
                    retData(iCount - 1).IsPublished = collData.Item(iCount).Item("Published")
                    retData(iCount - 1).IsSearchable = collData.Item(iCount).Item("IsSearchable")
                    retData(iCount - 1).IsXmlInherited = collData.Item(iCount).Item("XmlInherited")
                    retData(iCount - 1).LanguageId = collData.Item(iCount).Item("ContentLanguage")
                    retData(iCount - 1).LastEditDate = collData.Item(iCount).Item("LastEditDate")
                    retData(iCount - 1).ManualAlias = collData.Item(iCount).Item("ManualAlias")
                    retData(iCount - 1).ManualAliasId = collData.Item(iCount).Item("ManualAliasId")
                    iCount = iCount + 1
                End While
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return retData
    End Function
    ''' <summary>
    ''' Lists the forms in one folder for one language. FormResultType.Archive runs the archive
    ''' query, and every other value runs the viewable child forms query. Both queries receive the
    ''' same FolderID, OrderBy and ContentLanguage criteria.
    ''' </summary>
    Public Function GetAllFormsByFolder(ByVal Id As Int64, ByVal OrderBy As String, ByVal LanguageId As Integer, ByVal Type As FormResultType) As FormData()
        Dim collData As Collection
        Dim retData As FormData() = Nothing
        Dim iCount As Integer = 0

        Try
            Dim refContent As Jallavik.Cms.Content.EkContent
            Dim Criteria As New Collection
            refContent = Me.EkContentRef
            Criteria.Add(Id, "FolderID")
            Criteria.Add(OrderBy, "OrderBy")
            Criteria.Add(LanguageId, "ContentLanguage")
            If Type = FormResultType.Archive Then
                ' The archive query takes and returns Object, so the criteria are passed as Object
                ' and the result is cast back to Collection. A result of any other type makes the
                ' cast throw into the Catch.
                collData = CType(refContent.GetAllViewChildArchiveFormsInfoV4_2(CType(Criteria, Object)), Collection)
            Else
                collData = refContent.GetAllViewableChildFormsInfoV4_2(Criteria)
            End If
            ' Same 1-based to 0-based copy as in GetUserPermissions. Note that this query names
            ' the id column FormId, where GetAllForms reads ContentId.
            If collData.Count > 0 Then
                ReDim retData(collData.Count - 1)
                Dim max As Integer = collData.Count
                iCount = 1
                While iCount <= max
                    retData(iCount - 1) = New FormData
                    retData(iCount - 1).Id = collData.Item(iCount).Item("FormId")
                    retData(iCount - 1).Title = collData.Item(iCount).Item("FormTitle")
                    retData(iCount - 1).Status = collData.Item(iCount).Item("Status")
                    retData(iCount - 1).LanguageDescription = collData.Item(iCount).Item("LanguageDescription")
                    retData(iCount - 1).LanguageId = collData.Item(iCount).Item("Language")
                    retData(iCount - 1).DateCreated = collData.Item(iCount).Item("DateCreated")
                    retData(iCount - 1).DisplayDateCreated = collData.Item(iCount).Item("DisplayDateCreated")
                    retData(iCount - 1).DisplayLastEditDate = collData.Item(iCount).Item("DisplayLastEditDate")
                    retData(iCount - 1).EditorFirstName = collData.Item(iCount).Item("LastEditFName")
                    retData(iCount - 1).EditorLastName = collData.Item(iCount).Item("LastEditLName")
                    retData(iCount - 1).FolderId = collData.Item(iCount).Item("FolderId")
                    retData(iCount - 1).LastEditDate = collData.Item(iCount).Item("LastEditDate")
                    retData(iCount - 1).DisplayLastEditDate = collData.Item(iCount).Item("DisplayLastEditDate")
                    ' Only Inherited goes through Convert.ToBoolean. Every other field is assigned
                    ' straight from the row value.
                    retData(iCount - 1).IsInherited = Convert.ToBoolean(collData.Item(iCount).Item("Inherited"))
                    retData(iCount - 1).IsPrivate = collData.Item(iCount).Item("PrivateContent")
                    retData(iCount - 1).IsXmlInherited = collData.Item(iCount).Item("InheritXml")
                    retData(iCount - 1).XmlInheritedFrom = collData.Item(iCount).Item("InheritXmlFrom")
                    retData(iCount - 1).InheritedFrom = collData.Item(iCount).Item("InheritedFrom")
                    retData(iCount - 1).UserId = collData.Item(iCount).Item("UserId")
                    retData(iCount - 1).Type = collData.Item(iCount).Item("ContentType")
                    retData(iCount - 1).UserName = collData.Item(iCount).Item("UserName")
                    iCount = iCount + 1
                End While
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        ' The array is Nothing when the folder has no matching forms. Errors raised inside the
        ' loop reach the caller through EkException.ThrowException, not as a partly filled array.
        Return retData
    End Function

#End Region


End Class
