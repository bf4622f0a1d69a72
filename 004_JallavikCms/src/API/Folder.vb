Imports Microsoft.VisualBasic
Imports System
Imports System.IO
Imports System.Web
Imports Jallavik.Cms.Common

Namespace API
	''' <summary>
	''' API for Jallavik Folders.
	''' </summary>
	Public Class Folder
		Inherits Common

		''' <summary>
		''' Delete Jallavik Folder (By FolderId)
		''' </summary>
		''' <param name="Id">Id of content item</param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function DeleteFolderById(ByVal Id As Long) As Boolean
			' The Finally runs both on success and when the service call throws, so the acting
			' user is restored on every exit. Every service wrapper in this class follows this
			' shape.
			Try
				' The instance is fetched inside the Try so that a failure while obtaining it
				' still reaches the restore in Finally.
				contentAPI = ContentApiInstance
				Return contentAPI.DeleteFolderById(Id)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Function

		''' <summary>
		''' OrderBy is matched without regard to case against "id", "name" and "subfoldercount". Any
		''' other value keeps the Name default rather than raising an error.
		''' </summary>
		<Obsolete("Use new GetChildFolders with FolderOrderBy parameter.")>
		Public Function GetChildFolders(ByVal Id As Long, Optional ByVal Recursive As Boolean = False, Optional ByVal OrderBy As String = "name") As FolderData()
			Try
				Dim sortOrder As Jallavik.Cms.Common.EkEnumeration.FolderOrderBy = Jallavik.Cms.Common.EkEnumeration.FolderOrderBy.Name

				' A Nothing OrderBy throws here, before any service call, and the Finally below
				' still restores the user.
				Select Case OrderBy.ToLower
					Case "id"
						sortOrder = Jallavik.Cms.Common.EkEnumeration.FolderOrderBy.Id
					Case "name"
						sortOrder = Jallavik.Cms.Common.EkEnumeration.FolderOrderBy.Name
					Case "subfoldercount"
						sortOrder = Jallavik.Cms.Common.EkEnumeration.FolderOrderBy.SubFolderCount
				End Select

				' The enum overload restores the user in its own Finally, and this method's
				' Finally then restores it a second time.
				Return GetChildFolders(Id, Recursive, sortOrder)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Function

		''' <summary>
		''' The order arrives as the enum, so no string matching happens. Prefer this overload over
		''' the string one.
		''' </summary>
		Public Function GetChildFolders(ByVal id As Long, ByVal recursive As Boolean, ByVal orderBy As Jallavik.Cms.Common.EkEnumeration.FolderOrderBy) As FolderData()
			Try
				contentAPI = ContentApiInstance
				Return contentAPI.GetChildFolders(id, recursive, orderBy)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Function

		''' <summary>
		''' Retrieves the Folder Information.
		''' </summary>
		''' <param name="Id">Jallavik Folder ID</param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function GetFolder(ByVal Id As Long) As FolderData
			Try
				contentAPI = ContentApiInstance
				Return contentAPI.GetFolderById(Id)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Function

		''' <summary>
		''' Retrieves the Folder Information.
		''' </summary>
		''' <param name="Id">Jallavik Folder ID</param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function GetFolder(ByVal Id As Long, ByVal GetTaxonomy As Boolean) As FolderData
			' GetTaxonomy is passed straight through. The one-argument overload calls the service
			' without it.
			Try
				contentAPI = ContentApiInstance
				Return contentAPI.GetFolderById(Id, GetTaxonomy)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Function

		''' <summary>
		''' Retrieves the Folder Information.
		''' Also includes "Flags" as a field that can be accessed from the Folder Data object.
		''' </summary>
		''' <param name="Id">Jallavik Folder ID</param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function GetFolder(ByVal Id As Long, ByVal GetTaxonomy As Boolean, ByVal GetFlags As Boolean) As FolderData
			' GetFlags is passed straight through alongside GetTaxonomy.
			Try
				contentAPI = ContentApiInstance
				Return contentAPI.GetFolderById(Id, GetTaxonomy, GetFlags)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Function

		''' <summary>
		''' Returns the folder information and the permissions of the current user
		''' on the folder in one request instead of two separate requests. This done
		''' to reduce the number of database requests
		''' </summary>
		''' <param name="Id"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function GetFolderDataWithPermission(ByVal Id As Long) As FolderData
			Try
				contentAPI = ContentApiInstance
				Return contentAPI.GetFolderDataWithPermission(Id)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Function


		''' <summary>
		''' Gets the folder ID of the content, not the parent folder ID.
		''' </summary>
		''' <param name="Id"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function GetFolderId(ByVal Id As Long) As Long
			' Id here is a content id. The overload below tells them apart by taking a folder name
			' and parent id instead.
			Try
				contentAPI = ContentApiInstance
				Return contentAPI.GetJustFolderIdByContentId(Id)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Function
		''' <summary>
		''' Gets the folder ID of the folder directly under the parent.
		''' </summary>
		''' <param name="FolderName">Folder Name</param>
		''' <param name="ParentId">Parent of Folder ID</param>
		''' <returns>Folder's ID.</returns>
		''' <remarks></remarks>
		Public Function GetFolderId(ByVal FolderName As String, ByVal ParentId As Long) As Long
			Try
				contentAPI = ContentApiInstance
				Return contentAPI.GetJustFolderId(FolderName, ParentId)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Function
		''' <summary>
		''' Gets the Path of the folder.
		''' </summary>
		''' <param name="Id">ID of the Folder. </param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function GetPath(ByVal Id As Long) As String
			Try
				contentAPI = ContentApiInstance
				Return contentAPI.GetPathByFolderID(Id)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Function

		''' <summary>
		''' Checks if a folder is hidden from logged in user's permissiongs
		''' </summary>
		''' <param name="folderId"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function IsFolderHidden(ByVal folderId As Long) As Boolean
			Try
				contentAPI = ContentApiInstance
				Return contentAPI.IsFolderHidden(folderId)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Function

		''' <summary>
		''' Renames a folder with a new title
		''' </summary>
		''' <param name="cId"></param>
		''' <param name="title"></param>
		''' <returns>True/False</returns>
		''' <remarks></remarks>
		Public Function RenameFolder(ByVal cId As Long, ByVal title As String) As Boolean
			Try
				contentAPI = ContentApiInstance
				Return contentAPI.RenameFolderById(cId, title)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Function


		''' <summary>
		''' Creates a folder in the file system
		''' </summary>
		''' <param name="Path">path to create folder.</param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Overridable Function CreateFolder(ByVal Path As String) As Boolean
			CreateFolder = True
			Try
				' An existing directory counts as success. CreateDirectory also creates any
				' missing parent directories along the path.
				If Not Directory.Exists(Path) Then
					Directory.CreateDirectory(Path)
				End If
			Catch ex As Exception
				' False is set before rethrowing, so callers get the exception rather than a False
				' return.
				CreateFolder = False
				Throw ex
			End Try
		End Function
		''' <summary>
		''' Gets the Folder information and the current items in that folder.
		''' </summary>
		''' <param name="Path">Path to the folder.</param>
		''' <returns>Folder name and any items within the current folder.</returns>
		''' <remarks></remarks>
		Public Overridable Function GetFolderInfo(ByVal Path As String) As String()
			Try
				' A missing directory does not throw here. GetFiles lists only the files directly
				' in this directory; subdirectories and their contents are not included.
				If Directory.Exists(Path) Then
					GetFolderInfo = Directory.GetFiles(Path)
				Else
					GetFolderInfo = New String() {}
				End If
			Catch ex As Exception
				' The fallback value is assigned, but the rethrow below means the caller never
				' receives it.
				GetFolderInfo = Split("", ",")
				Throw ex
			End Try
		End Function
		''' <summary>
		''' Add a Folder to the CMS
		''' </summary>
		''' <param name="request"></param>
		Public Sub AddFolder(ByVal request As FolderRequest)
			Try
				contentAPI = ContentApiInstance
				contentAPI.AddFolder(request)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Sub

		Public Sub MoveFolder(ByVal sourceFolder As Long, ByVal destinationFolder As Long, ByVal breakInheritance As Boolean)
			Try
				contentAPI = ContentApiInstance
				contentAPI.MoveFolder(sourceFolder, destinationFolder, breakInheritance)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Sub

		Public Sub CopyFolder(ByVal sourceFolder As Long, ByVal destinationFolder As Long, ByVal breakInheritance As Boolean, ByVal copyItems As Boolean)
			Try
				contentAPI = ContentApiInstance
				contentAPI.CopyFolder(sourceFolder, destinationFolder, breakInheritance, copyItems)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Sub

		''' <summary>
		''' Add community Folder to the CMS
		''' </summary>
		''' <param name="request"></param>
		Public Sub AddCommunityFolder(ByVal request As FolderRequest)
			Try
				contentAPI = ContentApiInstance
				' Whatever FolderType the caller set on the request is replaced with Community
				' before the add.
				request.FolderType = Jallavik.Cms.Common.EkEnumeration.FolderType.Community
				contentAPI.AddFolder(request)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Sub

		''' <summary>
		''' Update Jallavik Folder
		''' </summary>
		''' <param name="request"></param>
		''' <remarks></remarks>
		Public Sub UpdateFolder(ByVal request As FolderRequest)
			Try
				contentAPI = ContentApiInstance
				contentAPI.UpdateFolder(request)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Sub

		Public Sub UpdateFolderApprovalMethod(ByVal request As FolderData)
			Try
				contentAPI = ContentApiInstance
				contentAPI.UpdateFolderApprovalMethod(request)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Sub

		''' <summary>
		''' This overload takes FolderData, where the one above takes FolderRequest. Both go to the
		''' service's UpdateFolder.
		''' </summary>
		Public Sub UpdateFolder(ByVal request As FolderData)
			Try
				contentAPI = ContentApiInstance
				contentAPI.UpdateFolder(request)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Sub

	End Class
End Namespace
