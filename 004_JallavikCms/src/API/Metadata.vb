' Forwards metadata type and integrated search folder requests to the content API held by the
' Common base class. Every method follows one pattern: store ContentApiInstance in the inherited
' contentAPI field, make a single call on it, then call restoreActualUserID for the Content
' instance type in a Finally block. No method has a Catch, so any exception from the content API
' reaches the caller, but the restore still runs first.
Imports Microsoft.VisualBasic
Imports System
Imports System.Web

Namespace API
	''' <summary>
	''' API for Jallavik Metadata.
	''' </summary>
	Public Class Metadata
		Inherits Common

		''' <summary>
		''' Add Meta Data Type to the CMS
		''' </summary>
		''' <param name="pagedata"></param>
		Public Sub AddMetaDataType(ByVal pagedata As Collection)
			Try
				' The field is set again on every call rather than kept from an earlier one, so
				' the call below always uses the instance the base class currently returns.
				contentAPI = ContentApiInstance
				contentAPI.AddMetaDataType(pagedata)
			Finally
				' Runs on both a normal return and an exception, so a failed add still triggers
				' the restore.
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Sub

		''' <summary>
		''' This overload takes a typed ContentMetaData object in place of a Collection of page
		''' fields, and hands it to the content API as is.
		''' </summary>
		Public Sub AddMetaDataType(ByRef metaDataItem As Jallavik.Cms.ContentMetaData)
			Try
				contentAPI = ContentApiInstance
				contentAPI.AddMetaDataType(metaDataItem)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Sub

		Public Sub DeleteMetadataType(ByVal Id As Long)
			Try
				contentAPI = ContentApiInstance
				contentAPI.DeleteMetadataType(Id)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Sub

		Public Function GetMetadataByFolder(ByVal folderId As Long) As ContentMetaData()
			Try
				contentAPI = ContentApiInstance
				Return contentAPI.GetMetadataByFolder(folderId)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Function

		Public Function GetContentMetadataList(ByVal ContentId As Long) As CustomAttributeList
			Try
				contentAPI = ContentApiInstance
				Return contentAPI.GetContentMetadataList(ContentId)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Function

		''' <summary>
		''' Same as the single-argument overload but passes the preview flag through unchanged; how
		''' the flag changes the result is left to the content API.
		''' </summary>
		Public Function GetContentMetadataList(ByVal ContentId As Long, ByVal preview As Boolean) As CustomAttributeList
			Try
				contentAPI = ContentApiInstance
				Return contentAPI.GetContentMetadataList(ContentId, preview)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Function
		''' <summary>
		''' Get Meta Data Types (by Order)
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function GetMetaDataTypes(ByVal OrderBy As String) As ContentMetaData()
			Try
				contentAPI = ContentApiInstance
				' OrderBy is passed through as given, with no validation or default applied here.
				Return contentAPI.GetMetaDataTypes(OrderBy)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Function
		''' <summary>
		''' Gets a specific Meta Data Information (By Meta Data Id)
		''' </summary>
		''' <param name="Id">Meta Data Id</param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function GetMetadataType(ByVal Id As Long) As ContentMetaData
			Try
				contentAPI = ContentApiInstance
				Return contentAPI.GetMetadataTypeByID(Id)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Function
		'Update Metadata Type(by Id)
		Public Sub UpdateMetadataType(ByVal pagedata As Collection)
			Try
				contentAPI = ContentApiInstance
				contentAPI.UpdateMetadataTypeByID(pagedata)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Sub

		'Get the entire list of custom integrated search folders
		Public Function GetIntegratedSearchFolders() As IntegratedFolderData()
			Try
				contentAPI = ContentApiInstance
				' Returns whatever array the content API gives, with no filtering or null check
				' here.
				Return contentAPI.GetIntegratedFolders()
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Function

		'Get the integrated search folder info
		Public Function GetIntegratedSearchFolder(ByVal Id As Long) As IntegratedFolderData
			Try
				contentAPI = ContentApiInstance
				Return contentAPI.GetIntegratedFolderByID(Id)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Function

		'Update an integrated search folder
		Public Sub UpdateIntegratedSearchFolder(ByVal integratedFolder As IntegratedFolderData)
			Try
				contentAPI = ContentApiInstance
				' The whole object is handed on, and the record to update is picked by the content
				' API from that object's contents.
				contentAPI.UpdateIntegratedFolderByID(integratedFolder)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Content)
			End Try
		End Sub
	End Class
End Namespace
