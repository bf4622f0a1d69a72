Imports Microsoft.VisualBasic
Imports System
Imports System.Web
Imports Jallavik.Cms.Common

Namespace API
	''' <summary>
	''' API for Jallavik Library.
	''' </summary>
	Public Class Library
		Inherits Common

		''' <summary>
		''' Add Load Balance Item
		''' </summary>
		''' <param name="Type"></param>
		''' <param name="pagedata"></param>
		Public Sub AddLoadBalanceItem(ByVal Type As String, ByVal pagedata As Collection)
			' Type is passed through as a plain string. There is no check here against the image,
			' flash or document kinds.
			Try
				contentAPI = ContentApiInstance
				contentAPI.AddLoadBalanceItem(Type, pagedata)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Sub
		'Delete Load Balance Item
		Public Sub DeleteLoadBalanceItem(ByVal Id As Long)
			Try
				contentAPI = ContentApiInstance
				contentAPI.DeleteLoadBalanceItemByID(Id)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Sub
		''' <summary>
		''' Delete Library Item (By Library Id)
		''' </summary>
		''' <param name="pagedata"></param>
		''' <remarks></remarks>
		Public Sub DeleteLibraryItem(ByVal pagedata As Collection)
			Try
				contentAPI = ContentApiInstance
				' This calls DeleteLibraryItemByIDExt, while DeleteLibraryItemById below calls the
				' service's DeleteLibraryItemById. Both take the same Collection.
				contentAPI.DeleteLibraryItemByIDExt(pagedata)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Sub

		Public Sub DeleteLibraryItemById(ByVal pagedata As Collection)
			Try
				contentAPI = ContentApiInstance
				contentAPI.DeleteLibraryItemById(pagedata)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Sub

		''' <summary>
		''' Get All Load Balance Paths
		''' </summary>
		''' <param name="Type">Location Type(Image, Flash, Document)</param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function GetAllLoadBalancePaths(ByVal Type As String) As LoadBalanceData()
			Try
				contentAPI = ContentApiInstance
				Return contentAPI.GetAllLoadBalancePaths(Type)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Function
		''' <summary>
		''' Get All Load Balance Paths (By Parent Folder Id)
		''' </summary>
		''' <param name="Id"></param>
		''' <param name="Type"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function GetAllLoadBalancePaths(ByVal Id As Long, ByVal Type As String) As LoadBalanceData()
			Try
				contentAPI = ContentApiInstance
				Return contentAPI.GetAllLoadBalancePathsExtn(Id, Type)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Function
		''' <summary>
		''' Retrieves a single Library Item
		''' </summary>
		''' <param name="Id">Library ID</param>
		''' <param name="ParentId"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function GetLibraryItem(ByVal Id As Long, ByVal ParentId As Long) As LibraryData
			Try
				contentAPI = ContentApiInstance
				Return contentAPI.GetLibraryItemByID(Id, ParentId)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Function

		''' <summary>
		''' Only the library id is taken, and the call goes to GetLibraryItemByID_UnAuth. The
		''' two-argument overload also passes ParentId and calls GetLibraryItemByID.
		''' </summary>
		Public Function GetLibraryItem(ByVal LibID As Long) As LibraryData
			Try
				contentAPI = ContentApiInstance
				Return contentAPI.GetLibraryItemByID_UnAuth(LibID)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Function
		''' <summary>
		''' Get Library Settings (by Library Id)
		''' </summary>
		''' <param name="Id"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function GetLibrarySettings(ByVal Optional Id As Long = -1) As LibraryConfigData
			' When Id is omitted it is -1, and that value is passed to the service as is.
			Try
				contentAPI = ContentApiInstance
				Return contentAPI.GetLibrarySettings(Id)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Function
		''' <summary>
		''' Get All Library Types (by Order)
		''' </summary>
		''' <param name="Id"></param>
		''' <param name="OrderBy"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function GetLibraryTypes(ByVal Id As Long, ByVal OrderBy As String) As LibraryTypeData()
			Try
				contentAPI = ContentApiInstance
				Return contentAPI.GetLibraryTypes(Id, OrderBy)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Function
		''' <summary>
		''' Update Library Item (By Library Id)
		''' </summary>
		''' <param name="pagedata"></param>
		Public Sub UpdateLibrary(ByVal pagedata As Collection)
			Try
				contentAPI = ContentApiInstance
				contentAPI.UpdateLibraryItemByID(pagedata)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Sub
		''' <summary>
		''' Update Library Settings
		''' </summary>
		''' <param name="pagedata"></param>
		Public Sub UpdateLibrarySettings(ByVal pagedata As Collection)
			Try
				contentAPI = ContentApiInstance
				contentAPI.UpdateLibrarySettings(pagedata)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Sub
		''' <summary>
		''' Update Load Balance Setting(By Load Balance Id)
		''' </summary>
		''' <param name="Id"></param>
		''' <param name="pagedata"></param>
		Public Sub UpdateLoadBalanceSettings(ByVal Id As String, ByVal pagedata As Collection)
			' Id is a String here, while DeleteLoadBalanceItem and GetLoadBalancePath take a Long.
			Try
				contentAPI = ContentApiInstance
				contentAPI.UpdateLoadBalanceSettingsByID(Id, pagedata)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Sub
		''' <summary>
		''' Internal Library Search
		''' </summary>
		''' <param name="pagedata"></param>
        ''' <param name="sar">SearchAssetRequest</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function InternalLibrarySearch(ByVal pagedata As Collection, ByVal Optional sar As Jallavik.Cms.Common.SearchAssetRequest = Nothing) As SearchResultData()
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.InternalLibrarySearch(pagedata, sar)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function
		''' <summary>
		''' Gets all library children items
		''' </summary>
		''' <param name="Type">Location Type(Image, Flash, Document)</param>
		''' <param name="ParentId"></param>
		''' <param name="OrderBy">Returns items ordered by column that's defined here.</param>
		''' <param name="pageSize"></param>
		''' <returns>Array of Library data.</returns>
		''' <remarks></remarks>
		Public Function GetAllChildLibItems(ByVal Type As String, ByVal ParentId As Long, ByVal OrderBy As String, ByVal currentPageNum As Integer, ByVal pageSize As Integer, ByRef totalPages As Integer) As LibraryData()
			' totalPages is ByRef so that a page count set by the service call can reach the
			' caller. The last argument is always an empty string from this wrapper.
			Try
				contentAPI = ContentApiInstance
				Return contentAPI.GetAllChildLibItemsByType(Type, ParentId, OrderBy, currentPageNum, pageSize, totalPages, "")
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Function
		''' <summary>
		''' Load Balance Path
		''' </summary>
		''' <param name="Id"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function GetLoadBalancePath(ByVal Id As Long) As LoadBalanceData
			Try
				contentAPI = ContentApiInstance
				Return contentAPI.GetLBPathByID(Id)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Function
		''' <summary>
		''' Update Qlink Templates 
		''' </summary>
		''' <param name="pagedata"></param>
		Public Sub UpdateQlinkTemplates(ByVal pagedata As Collection)
			Try
				contentAPI = ContentApiInstance
				contentAPI.UpdateQlinkTemplates(pagedata)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Sub

		''' <summary>
		''' Add Library Item
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function AddLibraryItem(ByRef libraryData As LibraryData) As Long
			' Thumbnail generation is on by default. Call the two-argument overload with False to
			' skip it.
			Return AddLibraryItem(libraryData, True)
		End Function

		Public Function AddLibraryItem(ByRef libraryData As LibraryData, ByVal doGenerateThumbnail As Boolean) As Long
			Try
				contentAPI = ContentApiInstance
				Call contentAPI.AddLibraryItem(libraryData)
				' The id is read back from libraryData after the service call, so it is whatever
				' value the service left in that object.
				AddLibraryItem = libraryData.Id

				' The thumbnail is made after the add. If it throws, the library item already
				' exists; the exception still passes through Finally, and the user is restored.
				If doGenerateThumbnail Then
					GenerateThumbnail(libraryData.FileName)
				End If
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Function

		''' <summary>
		''' This needs a current HTTP request, because HttpContext.Current is Nothing outside one.
		''' MapPath treats filePath as a virtual path.
		''' </summary>
		Private Sub GenerateThumbnail(ByVal filePath As String)
			Dim filename As String = ""
			Dim dest As String = ""
			' The size is fixed, and callers cannot request other dimensions.
			Dim iWidth As Integer = 125
			Dim iHeight As Integer = 125

			Try
				filename = HttpContext.Current.Server.MapPath(filePath)
				dest = EkFunctions.GetThumbnailForContent(filename)

				' A new EkFileIO is created here instead of using EkFileIOInstance, which the
				' FileIO class uses.
				Dim libraryMgr As New EkFileIO
				' A False result is turned into an exception, so this method either completes or
				' throws.
				If libraryMgr.CreateThumbnail(filename, dest, iWidth, iHeight) = False Then
					Throw New Exception()
				End If

			Catch ex As Exception
				' Only the message is carried into the new exception; the original type and stack
				' trace are not. The False case above arrives with the default Exception message.
				Throw New Exception(ex.Message)
			End Try
		End Sub

	End Class
End Namespace
