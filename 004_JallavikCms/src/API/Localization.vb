Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Web
Imports Jallavik.Cms.Common

Namespace API
	''' <summary>
	''' API for Jallavik Localizations.
	''' </summary>
	Public Class Localization
		Inherits Common

		''' <summary>
		''' Return a list of languages that the user has access.
		''' </summary>
		''' <param name="Id">ID of the Content.</param>
		''' <returns>The user can View or Add language.</returns>
		''' <remarks></remarks>
		Public Function GetAddViewLanguage(ByVal Id As Long) As LanguageData()
			' Methods in this class fetch and restore the Localization instance, while the Folder,
			' Font, Metadata and Library classes restore Content. Keep the type passed to
			' restoreActualUserID matched to the instance fetched above it.
			Try
				' The instance is fetched inside the Try so that a failure while obtaining it
				' still reaches the restore.
				localizationAPI = LocalizationApiInstance
				Return localizationAPI.DisplayAddViewLanguage(Id)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Localization)
			End Try
		End Function

		''' <summary>
		''' Return a list of languages that the user has access.
		''' </summary>
		''' <returns>The user can View or Add language.</returns>
		''' <remarks></remarks>
		Public Function GetAddViewLanguageForAllContent() As LanguageData()
			Try
				localizationAPI = LocalizationApiInstance
				Return localizationAPI.DisplayAddViewLanguageForAllContent()
			Finally
				restoreActualUserID(CmsApi.InstanceType.Localization)
			End Try
		End Function

		''' <summary>
		''' Return a list of languages that the user has access and the menus exist.
		''' </summary>
		''' <returns>The language id and the language string.</returns>
		''' <remarks></remarks>
		Public Function GetAddViewLanguageForMenus() As LanguageData()
			Try
				localizationAPI = LocalizationApiInstance
				Return localizationAPI.DisplayAddViewLanguageForMenus()
			Finally
				restoreActualUserID(CmsApi.InstanceType.Localization)
			End Try
		End Function

		''' <summary>
		''' Retrieves an existing File entry for an existing Localization packaging job.
		''' </summary>
		''' <param name="JobID">Job identification number.</param>
		''' <returns>Returns a dataset of content skeletons.</returns>
		''' <remarks></remarks>
		Public Function GetContentItems(ByVal JobID As Long) As LocalizationJobDataSet.LocalizationSkeletonDataTable
			Try
				localizationAPI = LocalizationApiInstance
				Return localizationAPI.GetContentItemsByJob(JobID)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Localization)
			End Try
		End Function
		''' <summary>
		''' Retrieves an existing file entry for an existing Localization packaging job.
		''' </summary>
		''' <param name="FileID">Identification number of the file.</param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function GetFile(ByVal FileID As Long) As LocalizationJobDataSet.LocalizationJobFileRow
			' This returns a single typed row. GetFiles below returns the whole table for a job.
			Try
				localizationAPI = LocalizationApiInstance
				Return localizationAPI.GetFileByID(FileID)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Localization)
			End Try
		End Function
		''' <summary>
		''' Retrieves an existing File entry for an existing Localization packaging job.
		''' </summary>
		''' <param name="JobID">Job identification number.</param>
		''' <returns>Returns a dataset of files.</returns>
		''' <remarks></remarks>
		Public Function GetFiles(ByVal JobID As Long) As LocalizationJobDataSet.LocalizationJobFileDataTable
			Try
				localizationAPI = LocalizationApiInstance
				Return localizationAPI.GetFilesByJob(JobID)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Localization)
			End Try
		End Function
		''' <summary>
		''' Retrieves an existing file entry for an existing Localization packaging job.
		''' </summary>
		''' <param name="FileID">Identification number of the file.</param>
		''' <returns>Returns a dataset of files.</returns>
		''' <remarks></remarks>
		Public Function GetFilesInZipFile(ByVal FileID As Long) As LocalizationJobDataSet.LocalizationJobFileDataTable
			' FileID selects one file entry, and the result is a table of entries rather than a
			' single row.
			Try
				localizationAPI = LocalizationApiInstance
				Return localizationAPI.GetFilesInFile(FileID)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Localization)
			End Try
		End Function
		''' <summary>
		''' Returns the flag for the requested language.
		''' </summary>
		''' <param name="Data">Language information.</param>
		''' <returns>Requested language flag.</returns>
		''' <remarks></remarks>
		Public Function GetFlagUrl(ByVal Data As LanguageDataSet.LanguageRow) As String
			' Three GetFlagUrl overloads accept a typed LanguageRow, a LanguageData object or a
			' numeric id. Only the id form calls GetFlagUrlByLanguageID.
			Try
				localizationAPI = LocalizationApiInstance
				Return localizationAPI.GetFlagUrl(Data)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Localization)
			End Try
		End Function
		''' <summary>
		'''Returns the flag for the requested language.
		''' </summary>
		''' <param name="Data">Language information.</param>
		''' <returns>Requested language flag.</returns>
		''' <remarks></remarks>
		Public Function GetFlagUrl(ByVal Data As LanguageData) As String
			Try
				localizationAPI = LocalizationApiInstance
				Return localizationAPI.GetFlagUrl(Data)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Localization)
			End Try
		End Function
		''' <summary>
		'''Returns the flag for the requested language.
		''' </summary>
		''' <param name="LanguageID">Identification number of the language.</param>
		''' <returns>Requested language flag.</returns>
		''' <remarks></remarks>
		Public Function GetFlagUrl(ByVal LanguageID As Integer) As String
			' LanguageID is an Integer, while the other ids in this class are Long.
			Try
				localizationAPI = LocalizationApiInstance
				Return localizationAPI.GetFlagUrlByLanguageID(LanguageID)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Localization)
			End Try
		End Function

		''' <summary>
		'''Retrieves an Interchange File.
		''' </summary>
		''' <param name="ID">Identification number of an Interchange File.</param>
		''' <returns>Returns a Data Table Row of the results that match the parameter.</returns>
		''' <remarks></remarks>
		Public Function GetInterchangeFile(ByVal ID As Long) As LocalizationJobDataSet.LocalizationTargetRow
			' This looks up one target row by its own id. GetInterchangeFiles takes a content item
			' id and returns a table.
			Try
				localizationAPI = LocalizationApiInstance
				Return localizationAPI.GetInterchangeFileByID(ID)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Localization)
			End Try
		End Function

		''' <summary>
		'''Retrieves an Interchange File.
		''' </summary>
		''' <param name="ItemID">Identification number of a Content Item.</param>
		''' <returns>Returns a Data Table with matching Interchange Files in it.</returns>
		''' <remarks></remarks>
		Public Function GetInterchangeFiles(ByVal ItemID As Long) As LocalizationJobDataSet.LocalizationTargetDataTable
			Try
				localizationAPI = LocalizationApiInstance
				Return localizationAPI.GetInterchangeFilesByContentItem(ItemID)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Localization)
			End Try
		End Function
		''' <summary>
		'''Retrieves an Interchange File.
		''' </summary>
		''' <param name="FileID">Identification number of a specific file.</param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function GetInterchangeFilesInZipFile(ByVal FileID As Long) As LocalizationJobDataSet.LocalizationTargetDataTable
			Try
				localizationAPI = LocalizationApiInstance
				Return localizationAPI.GetInterchangeFilesInFile(FileID)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Localization)
			End Try
		End Function
		''' <summary>
		'''Returns a dataset of all the existing Localization Jobs.
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function GetJobs() As LocalizationJobDataSet.LocalizationJobDataTable
			Try
				localizationAPI = LocalizationApiInstance
				Return localizationAPI.GetJobs()
			Finally
				restoreActualUserID(CmsApi.InstanceType.Localization)
			End Try
		End Function
		''' <summary>
		'''Returns a dataset of all the existing Localization Jobs.
		''' </summary>
		''' <param name="ParentJobID">Identification number of the Parent Job.</param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function GetJobs(ByVal ParentJobID As Long) As LocalizationJobDataSet.LocalizationJobDataTable
			' The parameterless overload calls GetJobs with no argument. This one passes
			' ParentJobID through unchanged.
			Try
				localizationAPI = LocalizationApiInstance
				Return localizationAPI.GetJobs(ParentJobID)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Localization)
			End Try
		End Function
		''' <summary>
		'''Retrieves the URL of the Translation Manager.
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function GetLocalizationUrl() As String
			Try
				localizationAPI = LocalizationApiInstance
				Return localizationAPI.GetLocalizationUrl()
			Finally
				restoreActualUserID(CmsApi.InstanceType.Localization)
			End Try
		End Function
		''' <summary>
		'''Gets the directory defined by the external translation tool where Jallavik drops files.
		''' </summary>
		''' <returns>Returns the directory defined by the external translation tool where Jallavik drops files.</returns>
		''' <remarks></remarks>
		Public Function GetTranslationUploadDirectory() As String
			Try
				localizationAPI = LocalizationApiInstance
				Return localizationAPI.GetTranslationUploadDirectory()
			Finally
				restoreActualUserID(CmsApi.InstanceType.Localization)
			End Try
		End Function
		''' <summary>
		'''Initiates the content translation export process.
		''' </summary>
		''' <param name="ListOfContentIDs">List of content IDs being translated. Separated by commas.</param>
		''' <remarks></remarks>
		Public Sub StartExportContentForTranslation(ByVal ListOfContentIDs As String, Optional ByVal ListOfLanguageIDs As String = "")
			' ListOfContentIDs is passed as one string, without splitting or validating here.
			' ListOfLanguageIDs defaults to an empty string and is passed through as given.
			Try
				localizationAPI = LocalizationApiInstance
				localizationAPI.StartExportContentForTranslation(ListOfContentIDs, ListOfLanguageIDs)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Localization)
			End Try
		End Sub
		''' <summary>
		'''Initiates the content translation export process.
		''' </summary>
		''' <param name="FolderID">ID of the Folder.</param>
		''' <param name="ContentType">Types of Content items. Collected in a System.Integer</param>
		''' <param name="IncludeSubfolders">Includes Sub folders if true. Else false.</param>
		''' <remarks></remarks>
		Public Sub StartExportFolderForTranslation(ByVal FolderID As Long, ByVal ContentType As Integer, ByVal IncludeSubfolders As Boolean, Optional ByVal ListOfLanguageIDs As String = "")
			' ContentType is an Integer passed through unchanged. This wrapper does not check it
			' against any set of content types.
			Try
				localizationAPI = LocalizationApiInstance
				localizationAPI.StartExportFolderForTranslation(FolderID, ContentType, IncludeSubfolders, ListOfLanguageIDs)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Localization)
			End Try
		End Sub
		''' <summary>
		'''Initiates the content translation export process.
		''' </summary>
		''' <remarks></remarks>
		Public Sub StartExportMenusForTranslation(Optional ByVal ListOfLanguageIDs As String = "")
			' No folder or content ids are taken here, only the optional language list.
			Try
				localizationAPI = LocalizationApiInstance
				localizationAPI.StartExportMenusForTranslation(ListOfLanguageIDs)
			Finally
				restoreActualUserID(CmsApi.InstanceType.Localization)
			End Try
		End Sub

		''' <summary>
		'''Initiates the content translation import process.
		''' </summary>
		''' <remarks></remarks>
		Public Sub StartImportTranslation()
			' No job, file or language is named here. What gets imported is decided by the
			' service.
			Try
				localizationAPI = LocalizationApiInstance
				localizationAPI.StartImportTranslation()
			Finally
				restoreActualUserID(CmsApi.InstanceType.Localization)
			End Try
		End Sub

	End Class
End Namespace
