' Wraps EkContentRef and EkSiteRef calls so that callers get typed results for moving, renaming
' and copying content, reading folders, reading and writing item permissions, and listing
' approvers. The move, rename and copy methods call EkContentRef first and then read the item back
' through GetContentById as its published version, so the caller gets current ContentData instead
' of a raw status. Permission reads go through LoadPermissions, which picks a source by
' PermissionResultType and hands the raw keyed result to SetPermission to fill a PermissionData.
' Permission writes go through ManageItemPermission, which turns a UserPermissionData into a keyed
' Collection. Caught exceptions are passed to EkException.ThrowException, and the value after that
' call is returned only if control comes back.
Imports System.String
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Framework
Imports Jallavik.Cms.Framework.Settings
Imports Jallavik.Cms.Framework.Content
Imports Jallavik.Cms.Common.EkConstants
Partial Public Class ContentAPI
    Inherits CommonApi

#Region "Methods"

#Region "folder"
#Region "Folder: Get, Set"
    ''' <summary>
    ''' cId stays a string for MoveContent and is converted with CLng only for the read-back, so a
    ''' non-numeric id fails at that conversion and goes to the catch block.
    ''' </summary>
    Public Function MoveContentToFolderById(ByVal cId As String, ByVal cLanguages As String, ByVal FID As Long) As ContentData
        Try
            EkContentRef.MoveContent(cId, cLanguages, FID)
            Return Me.GetContentById(CLng(cId), ContentResultType.Published)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function
    Public Function RenameContentById(ByVal cId As Long, ByVal title As String) As ContentData
        Try

            ' The content is read back only when UpdateContentTitle returns False. A True result
            ' makes the method return Nothing.
            If False = EkContentRef.UpdateContentTitle(cId, title) Then
                Return Me.GetContentById(cId, ContentResultType.Published)
            Else
                Return Nothing
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function
    Public Function CopyContentToFolderById(ByVal Id As String, ByVal FID As Long, ByVal Lang As String, ByVal Publish As Boolean) As ContentData
        Dim copy As New ContentData
        Try
            ' CopyContentByID returns the id of the new item. Any value of -1 or lower is treated
            ' as no copy, and Nothing is returned.
            Dim newId As Long = EkContentRef.CopyContentByID(Id, Lang, FID, Publish)
            If newId > -1 Then
                ' The new item is always read back as its published version, whatever Publish was.
                Return Me.GetContentById(newId, ContentResultType.Published)
            Else
                Return Nothing
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
            CopyContentToFolderById = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Both arguments are passed ByRef to EkContentRef.MakeCopyDMSAsset, so any values it writes to
    ''' them reach the caller. If control returns from ThrowException, the Boolean default False is
    ''' returned.
    ''' </summary>
    Public Function MakeCopyDMSAsset(ByRef strAssetID As String, ByRef strAssetVersion As String) As Boolean
        Try
            Return EkContentRef.MakeCopyDMSAsset(strAssetID, strAssetVersion)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function
    ''' <summary>
    ''' The three GetFolderById overloads forward to the matching EkContentRef overloads and add no
    ''' handling of their own. Taxonomy and flag loading are chosen by the extra arguments.
    ''' </summary>
    Public Function GetFolderById(ByVal Id As Long) As FolderData
        'Data to be returned
        Return EkContentRef.GetFolderById(Id)
    End Function

    Public Function GetFolderById(ByVal Id As Long, ByVal GetTaxonomy As Boolean) As FolderData
        'Data to be returned
        Return EkContentRef.GetFolderById(Id, GetTaxonomy)
    End Function

    Public Function GetFolderById(ByVal Id As Long, ByVal GetTaxonomy As Boolean, ByVal GetFlags As Boolean) As FolderData
        'Data to be returned
        Return EkContentRef.GetFolderById(Id, GetTaxonomy, GetFlags)
    End Function
    Public Function GetFolderDataWithPermission(ByVal Id As Long) As FolderData
        Dim folder As FolderData = Nothing
        Try

            ' A null or empty folder path counts as a folder that does not exist. In that case no
            ' folder is read and Nothing is returned.
            If Not (String.IsNullOrEmpty(EkContentRef.GetFolderPath(Id))) Then
                folder = Me.GetFolderById(Id)
                If Not folder Is Nothing Then
                    ' This call uses the default PermissionResultType.Common, so LoadPermissions
                    ' takes its Case Else path: EkSiteRef.GetPermissions with langID 0 and
                    ' RequestType "folder".
                    folder.Permissions = Me.LoadPermissions(Id, "folder")
                End If

            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (folder)
    End Function
    Public Function IsFolderHidden(ByVal folderId As Long) As Boolean
        Return EkContentRef.IsFolderHidden(folderId)
    End Function
    ''' <summary>
    ''' Forwards to EkContentRef.GetContentState and returns its result unchanged.
    ''' </summary>
    Public Function GetContentState(ByVal Id As Long) As ContentStateData
        Dim contentState As ContentStateData = EkContentRef.GetContentState(Id)
        Return contentState
    End Function

#End Region

#End Region

#Region "Permission:Get,Set Task Permission"
    ''' <summary>
    ''' Forwards with langID 0. Type defaults to Common, which LoadPermissions handles in its Case
    ''' Else branch.
    ''' </summary>
    Public Function LoadPermissions(ByVal Id As Long, ByVal RequestType As String, Optional ByVal Type As PermissionResultType = PermissionResultType.Common) As PermissionData
        Return Me.LoadPermissions(Id, RequestType, 0, Type)
    End Function

    ''' <summary>
    ''' Returns a new PermissionData even when nothing is found. Every flag that SetPermission does
    ''' not set keeps the default of a fresh object.
    ''' </summary>
    Public Function LoadPermissions(ByVal Id As Long, ByVal RequestType As String, ByVal langID As Integer, Optional ByVal Type As PermissionResultType = PermissionResultType.Common) As PermissionData
        Dim result As New PermissionData()
        Dim rawdata
        ' The request's ContentLanguage is saved before the permission calls. The Finally block
        ' puts it back if it differs afterwards, so the caller's language survives whether the
        ' calls succeed or throw.
        Dim contentlanguage As Integer = Me.RequestInformationRef.ContentLanguage
        Try
            ' Folder, Content and Task all read from EkContentRef.CanIv2_0, but SetPermission
            ' fills different flags for each. Common and any other type read from
            ' EkSiteRef.GetPermissions with langID.
            Select Case Type
                Case PermissionResultType.Folder, PermissionResultType.Content
                    rawdata = EkContentRef.CanIv2_0(Id, RequestType)
                    SetPermission(result, rawdata, Type)
                Case PermissionResultType.Task
                    rawdata = EkContentRef.CanIv2_0(Id, RequestType)
                    SetPermission(result, rawdata, Type)
                ' All merges two sources. Example: with RequestType "Folder", the site result
                ' first sets CanAdd through CanEditApprovals. Then CanIv2_0 is applied as Folder,
                ' which overwrites CanEdit, CanDelete and CanRestore with the folder values.
                Case PermissionResultType.All
                    rawdata = EkSiteRef.GetPermissions(Id, langID, RequestType)
                    SetPermission(result, rawdata, Type)
                    rawdata = EkContentRef.CanIv2_0(Id, RequestType)
                    ' RequestType is matched case-insensitively. For any value other than content
                    ' or folder, the second result is fetched but not applied.
                    If RequestType.ToLower = "content" Then
                        SetPermission(result, rawdata, PermissionResultType.Content)
                    ElseIf RequestType.ToLower = "folder" Then
                        SetPermission(result, rawdata, PermissionResultType.Folder)
                    End If
                Case Else
                    rawdata = EkSiteRef.GetPermissions(Id, langID, RequestType)
                    SetPermission(result, rawdata, Type)
            End Select

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            If (contentlanguage <> Me.RequestInformationRef.ContentLanguage) Then
                Me.RequestInformationRef.ContentLanguage = contentlanguage
            End If
        End Try
        Return result
    End Function
    ''' <summary>
    ''' rawdata is late-bound and must expose Count and a string-keyed indexer. When Count is zero,
    ''' result is left as it was.
    ''' </summary>
    Private Sub SetPermission(ByRef result As PermissionData, ByVal rawdata As Object, ByVal Type As PermissionResultType)
        If rawdata.Count > 0 Then
            ' This branch and the Task branch use GetBooleanValue with a False default, so a
            ' missing key reads as no permission. The final branch indexes rawdata directly, with
            ' no default.
            If Type = PermissionResultType.Folder Or Type = PermissionResultType.Content Then
                result.CanView = GetBooleanValue(rawdata, "ViewOnly", False)
                result.CanSeeProperty = GetBooleanValue(rawdata, "SeeProperties", False)
                result.CanEditSummary = GetBooleanValue(rawdata, "CanIEditSummary", False)
                result.CanEdit = GetBooleanValue(rawdata, "CanIEdit", False)
                result.CanPreview = GetBooleanValue(rawdata, "CanIPreview", False)
                result.CanHistory = GetBooleanValue(rawdata, "CanIHistory", False)
                result.CanDelete = GetBooleanValue(rawdata, "CanIDelete", False)
                result.CanRestore = GetBooleanValue(rawdata, "CanIRestore", False)
                result.CanPublish = GetBooleanValue(rawdata, "CanIPublish", False)
                result.CanApprove = GetBooleanValue(rawdata, "CanIApprove", False)
                result.CanDecline = GetBooleanValue(rawdata, "CanIDecline", False)
                result.CanEditSumit = GetBooleanValue(rawdata, "CanIEditSubmitted", False)
                result.CanEditCollections = GetBooleanValue(rawdata, "CanIEditCollections", False)
                result.CanBreakPending = GetBooleanValue(rawdata, "BreakPending", False)
                result.CanMetadataComplete = GetBooleanValue(rawdata, "MetadataComplete", False)
            ElseIf Type = PermissionResultType.Task Then
                result.CanAddTask = GetBooleanValue(rawdata, "CanIAddTask", False)
                result.CanRedirectTask = GetBooleanValue(rawdata, "CanIRedirectTask", False)
                result.CanDestructTask = GetBooleanValue(rawdata, "DestructTask", False)
                result.CanDeleteTask = GetBooleanValue(rawdata, "CanIDeleteTask", False)
            Else
                ' The final branch serves Common, All and any other type. Each value is assigned
                ' straight from rawdata to the matching flag.
                result.CanAdd = rawdata("Add")
                result.CanEdit = rawdata("Edit")
                result.CanDelete = rawdata("Delete")
                result.CanRestore = rawdata("Restore")
                result.IsReadOnly = rawdata("ReadOnly")

                result.CanAddToImageLib = rawdata("AddToImageLib")
                result.CanAddToFileLib = rawdata("AddToFileLib")
                result.CanOverwriteLib = rawdata("OverwriteLib")
                result.IsReadOnlyLib = rawdata("ReadOnlyLib")
                result.CanAddToHyperlinkLib = rawdata("AddToHyperlinkLib")
                ' CanAddToQuicklinkLib follows the Edit flag instead of reading a key of its own.
                result.CanAddToQuicklinkLib = rawdata("Edit")

                result.CanAddFolders = rawdata("AddFolders")
                result.CanEditFolders = rawdata("EditFolders")
                result.CanDeleteFolders = rawdata("DeleteFolders")
                result.IsCollections = rawdata("Collections")

                ' The key is spelled TransverseFolder here and in ManageItemPermission, so reads
                ' and writes use the same name.
                result.CanTraverseFolders = rawdata("TransverseFolder")
                result.IsAdmin = rawdata("IsAdmin")
                result.IsLoggedIn = rawdata("IsLoggedIn")
                result.IsInMemberShip = rawdata("InMembership")

                result.CanCreateTask = rawdata("CreateTask")
                result.CanRedirectTask = rawdata("RedirectTask")
                result.CanDestructTask = rawdata("DestructTask")
                result.CanEditApprovals = rawdata("EditApprovals")
            End If
        End If
    End Sub
    ''' <summary>
    ''' UpdateItemPermission and AddItemPermission build the same parameters through
    ''' ManageItemPermission. They differ only in which EkContent method is called at the end.
    ''' </summary>
    Public Function UpdateItemPermission(ByVal userPermData As UserPermissionData) As Boolean
        Return Me.ManageItemPermission(userPermData, False)

    End Function
    Public Function AddItemPermission(ByVal userPermData As UserPermissionData) As Boolean
        Return Me.ManageItemPermission(userPermData, True)

    End Function

    ''' <summary>
    ''' Builds a Collection keyed by permission name. Folder, content, user and group ids are always
    ''' sent, and the caller leaves the unused id at whatever value the data holds.
    ''' </summary>
    Private Function ManageItemPermission(ByVal userPermData As UserPermissionData, ByVal bAdd As Boolean) As Boolean
        Try
            Dim EkContent As Jallavik.Cms.Content.EkContent = Me.EkContentRef
            ' Collection.Add throws on a duplicate key. For that reason ReadOnly and ReadOnlyLib
            ' are removed before they are added again.
            Dim Params As New Collection
            Params.Add(userPermData.FolderId, "FolderID")
            Params.Add(userPermData.ContentId, "ContentID")
            Params.Add(userPermData.UserId, "UserID")
            Params.Add(userPermData.GroupId, "UserGroupID")
            Params.Add(EkFunctions.ConvertToInt(userPermData.IsReadOnly), "ReadOnly")
            Params.Add(EkFunctions.ConvertToInt(userPermData.CanTraverseFolders), "TransverseFolder")
            'so, NOW if ReadOnly is true then set everything to false first coz the user could have checked the boxes for some of the 10 permissions, in which case
            'they should now be unchecked.
            If userPermData.IsReadOnly Then
                Params.Add(0, "Add")
                Params.Add(0, "Edit")
                Params.Add(0, "Delete")
                Params.Add(0, "Restore")
                Params.Add(0, "AddFolders")
                Params.Add(0, "EditFolders")
                Params.Add(0, "DeleteFolders")
                Params.Add(0, "EditApprovals")
                Params.Add(0, "Collections")

            Else
                Params.Add(EkFunctions.ConvertToInt(userPermData.CanAdd), "Add")
                Params.Add(EkFunctions.ConvertToInt(userPermData.CanEdit), "Edit")
                Params.Add(EkFunctions.ConvertToInt(userPermData.CanDelete), "Delete")
                Params.Add(EkFunctions.ConvertToInt(userPermData.CanRestore), "Restore")
                Params.Add(EkFunctions.ConvertToInt(userPermData.CanAddFolders), "AddFolders")
                Params.Add(EkFunctions.ConvertToInt(userPermData.CanEditFolders), "EditFolders")
                Params.Add(EkFunctions.ConvertToInt(userPermData.CanDeleteFolders), "DeleteFolders")
                Params.Add(EkFunctions.ConvertToInt(userPermData.CanEditApprovals), "EditApprovals")
                Params.Add(EkFunctions.ConvertToInt(userPermData.CanEditCollections), "Collections")
                ' If any listed right is granted, ReadOnly is replaced with the converted True
                ' value. Example: IsReadOnly False and CanEdit True first add ConvertToInt(False),
                ' then swap it for ConvertToInt(True). CanApprove also counts here, though no key
                ' of its own is sent.
                If userPermData.CanAdd Or userPermData.CanAddFolders Or userPermData.CanDelete Or userPermData.CanApprove Or userPermData.CanDeleteFolders Or userPermData.CanEdit Or userPermData.CanEditApprovals Or userPermData.CanEditCollections Or userPermData.CanEditFolders Or userPermData.CanRestore Then
                    Params.Remove("ReadOnly")
                    Params.Add(EkFunctions.ConvertToInt(True), "ReadOnly")
                End If
            End If


            ' The library flags follow the same rule as the content flags. ReadOnlyLib clears the
            ' four library rights, and any granted library right forces ReadOnlyLib to the
            ' converted True value.
            Params.Add(EkFunctions.ConvertToInt(userPermData.IsReadOnlyLib), "ReadOnlyLib")
            If userPermData.IsReadOnlyLib Then
                Params.Add(0, "AddToHyperlinkLib")
                Params.Add(0, "AddToImageLib")
                Params.Add(0, "AddToFileLib")
                Params.Add(0, "OverwriteLib")
            Else
                Params.Add(EkFunctions.ConvertToInt(userPermData.CanAddToHyperlinkLib), "AddToHyperlinkLib")
                Params.Add(EkFunctions.ConvertToInt(userPermData.CanAddToImageLib), "AddToImageLib")
                Params.Add(EkFunctions.ConvertToInt(userPermData.CanAddToFileLib), "AddToFileLib")
                Params.Add(EkFunctions.ConvertToInt(userPermData.CanOverwriteLib), "OverwriteLib")
                If userPermData.CanAddToHyperlinkLib Or userPermData.CanAddToImageLib Or userPermData.CanAddToFileLib Or userPermData.CanOverwriteLib Then
                    Params.Remove("ReadOnlyLib")
                    Params.Add(EkFunctions.ConvertToInt(True), "ReadOnlyLib")
                End If
            End If
            ' Add and update receive the same Collection and return the EkContent result directly.
            If bAdd Then
                Return EkContent.AddItemPermission(Params)
            Else
                Return EkContent.UpdateItemPermissionv2_0(Params)
            End If
        Catch ex As Exception
            ' If control returns from ThrowException, the Boolean default False is returned.
            EkException.ThrowException(ex)
        End Try
    End Function
    ''' <summary>
    ''' Exactly one of UserID and UserGroupID carries id, and the other is sent as an empty string.
    ''' FolderID and ContentID are filled the same way.
    ''' </summary>
    Public Function DeleteItemPermission(ByVal id As Long, ByVal IsGroupId As Boolean, ByVal itemId As Long, ByVal itemType As Jallavik.Cms.Common.EkEnumeration.CMSObjectTypes) As Boolean
        ' bRetVal starts as True, so if control returns from ThrowException the method reports
        ' True.
        Dim bRetVal As Boolean = True
        Try
            Dim oEkContent As Jallavik.Cms.Content.EkContent = Me.EkContentRef
            Dim Params As New Collection
            If IsGroupId = False Then
                Params.Add(id, "UserID")
                Params.Add("", "UserGroupID")
            Else
                Params.Add("", "UserID")
                Params.Add(id, "UserGroupID")
            End If
            ' Only CMSObjectTypes.Folder sends itemId as FolderID. Every other item type sends it
            ' as ContentID.
            If itemType = EkEnumeration.CMSObjectTypes.Folder Then
                Params.Add(itemId, "FolderID")
                Params.Add("", "ContentID")
            Else
                Params.Add("", "FolderID")
                Params.Add(itemId, "ContentID")
            End If
            bRetVal = oEkContent.DeleteItemPermissionv2_0(Params)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return bRetVal
    End Function

#End Region

#Region "Workarea approve()"
    ''' <summary>
    ''' Copies the 1-based Collection into a 0-based array, with element j going to index j - 1. An
    ''' empty collection gives Nothing instead of an empty array.
    ''' </summary>
    Public Function GetCurrentApprovalInfoByID(ByVal Id As Long) As ApprovalData()
        Dim mretval As ApprovalData() = Nothing
        Try
            Dim coll As Collection = EkContentRef.GetCurrentApprovalInfoByIDv1_1(Id)

            Dim j As Integer = 0
            If coll.Count > 0 Then ReDim mretval(coll.Count - 1)
            For j = 1 To coll.Count
                mretval(j - 1) = New ApprovalData()
                mretval(j - 1).Type = coll(j)("ApproverType")
                ' CurrentApprover is converted with Convert.ToBoolean. A value that cannot be
                ' converted ends in the catch block, and the method returns Nothing.
                mretval(j - 1).IsCurrentApprover = Convert.ToBoolean(coll(j)("CurrentApprover"))
                ' Only the exact ApproverType "UserGroup" fills the group fields. Any other type
                ' fills the user fields from the same id, name and displayname keys.
                If mretval(j - 1).Type = "UserGroup" Then
                    mretval(j - 1).GroupId = coll(j)("id")
                    mretval(j - 1).DisplayUserGroupName = coll(j)("displayname")
                    mretval(j - 1).GroupName = coll(j)("name")
                Else
                    mretval(j - 1).UserId = coll(j)("id")
                    mretval(j - 1).UserName = coll(j)("name")
                    mretval(j - 1).DisplayUserName = coll(j)("displayname")
                End If
            Next
            Return mretval
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Sends ItemID and RequestType in a keyed Collection and maps each row to an ApprovalData. As
    ''' in GetCurrentApprovalInfoByID, an empty result gives Nothing.
    ''' </summary>
    Public Function GetAllUnassignedItemApprovals(ByVal Id As Long, ByVal ItemType As String) As ApprovalData()
        Dim mretval As ApprovalData() = Nothing
        Dim Params As Collection
        Dim coll As Collection
        Dim j As Integer = 0
        Try
            Params = New Collection()
            Params.Add(Id, "ItemID")
            Params.Add(ItemType, "RequestType")
            coll = EkContentRef.GetAllUnassignedItemApprovalsv2_0(Params)

            If coll.Count > 0 Then ReDim mretval(coll.Count - 1)
            For j = 1 To coll.Count
                mretval(j - 1) = New ApprovalData()
                ' The ids are copied only when GetValue yields something other than an empty
                ' string. Otherwise the id keeps the ApprovalData default, which lets one row
                ' describe either a user or a group.
                If GetValue(coll(j), "UserID", Nothing) <> "" Then
                    mretval(j - 1).UserId = GetValue(coll(j), "UserID", Nothing)
                End If
                If GetValue(coll(j), "UserGroupID", Nothing) <> "" Then
                    mretval(j - 1).GroupId = GetValue(coll(j), "UserGroupID", Nothing)
                End If
                ' Names, display names and domains are copied without a check, so a row for a
                ' group still sets the user fields to whatever GetValue returns.
                mretval(j - 1).UserName = GetValue(coll(j), "UserName", Nothing)
                mretval(j - 1).GroupName = GetValue(coll(j), "UserGroupName", Nothing)
                mretval(j - 1).DisplayUserName = GetValue(coll(j), "DisplayUserName", Nothing)
                mretval(j - 1).DisplayUserGroupName = GetValue(coll(j), "DisplayUserGroupName", Nothing)
                mretval(j - 1).UserDomain = GetValue(coll(j), "Domain", Nothing)
                mretval(j - 1).UserGroupDomain = GetValue(coll(j), "UserGroupDomain", Nothing)
            Next
        Catch ex As Exception
            EkException.ThrowException(ex)

        End Try
        ' If control returns from ThrowException, whatever mretval held at that point is returned.
        ' That is Nothing when the failure came before the ReDim.
        Return (mretval)
    End Function
#End Region

#End Region


End Class
