Imports System.Collections.Generic
Imports Jallavik.Cms.BusinessObjects.Localization
Imports System.Data

''' <summary>
''' Facade over L10nManager: each member forwards its arguments unchanged to the single manager this
''' instance holds and returns its result. TranslateUsingWorldLingo is the one exception, since it
''' calls the translation service directly.
''' </summary>
Public Class LocalizationAPI
    Inherits CommonApi
    ''' <summary>
    ''' VB runs field initializers after the base constructor, so RequestInformationRef is whatever
    ''' CommonApi set up by then; the manager is built once per instance.
    ''' </summary>
    Private m_objLocalization As New L10nManager(Me.RequestInformationRef)

    ''' <summary>
    ''' ListOfLanguageIDs is a single string. Leaving it out passes an empty string, and how that is
    ''' read is up to the manager.
    ''' </summary>
    Public Function StartExportFolderForTranslation(ByVal FolderID As Long, _
                                         ByVal ContentType As Integer, _
                                         ByVal IncludeSubfolders As Boolean, _
                                         Optional ByVal ListOfLanguageIDs As String = "") As Long
        Return m_objLocalization.StartExportFolderForTranslation(FolderID, ContentType, IncludeSubfolders, ListOfLanguageIDs)
    End Function

    Public Function StartExportContentForTranslation(ByVal ListOfContentIDs As String, Optional ByVal ListOfLanguageIDs As String = "") As Long
        Return m_objLocalization.StartExportContentForTranslation(ListOfContentIDs, ListOfLanguageIDs)
    End Function

    Public Function StartExportMenusForTranslation(Optional ByVal ListOfLanguageIDs As String = "") As Long
        Return m_objLocalization.StartExportMenusForTranslation(ListOfLanguageIDs)
    End Function

    Public Function StartExportTaxonomyForTranslation(Optional ByVal ListOfLanguageIDs As String = "") As Long
        Return m_objLocalization.StartExportTaxonomyForTranslation(ListOfLanguageIDs)
    End Function
    Public Function StartImportTranslation() As Long
        Return m_objLocalization.StartImportTranslation()
    End Function

    ''' <summary>
    ''' Returns nothing, so any failure reaches the caller only as an exception from the manager.
    ''' </summary>
    Public Sub CancelJob(ByVal JobID As Long)
        m_objLocalization.CancelJob(JobID)
    End Sub

    Public Sub DeleteJob(ByVal JobID As Long)
        m_objLocalization.DeleteJob(JobID)
    End Sub

    Public Function GetTranslationUploadDirectory() As String
        Return m_objLocalization.GetTranslationUploadDirectory()
    End Function
    ''' <summary>
    ''' The two overloads map one-to-one onto the manager's GetJobs overloads, one without arguments
    ''' and one taking ParentJobID.
    ''' </summary>
    Public Function GetJobs() As Jallavik.Cms.LocalizationJobDataSet.LocalizationJobDataTable
        Return m_objLocalization.GetJobs()
    End Function

    Public Function GetJobs(ByVal ParentJobID As Long) As Jallavik.Cms.LocalizationJobDataSet.LocalizationJobDataTable
        Return m_objLocalization.GetJobs(ParentJobID)
    End Function

    Public Function GetJobByID(ByVal JobID As Long) As Jallavik.Cms.LocalizationJobDataSet.LocalizationJobRow
        Return m_objLocalization.GetJobByID(JobID)
    End Function

    Public Function GetFileByID(ByVal FileID As Long) As Jallavik.Cms.LocalizationJobDataSet.LocalizationJobFileRow
        Return m_objLocalization.GetFileByID(FileID)
    End Function

    Public Function GetFilesByJob(ByVal JobID As Long) As Jallavik.Cms.LocalizationJobDataSet.LocalizationJobFileDataTable
        Return m_objLocalization.GetFilesByJob(JobID)
    End Function

    Public Function GetFilesInFile(ByVal FileID As Long) As Jallavik.Cms.LocalizationJobDataSet.LocalizationJobFileDataTable
        Return m_objLocalization.GetFilesInFile(FileID)
    End Function

    Public Function GetContentItemsByJob(ByVal JobID As Long) As Jallavik.Cms.LocalizationJobDataSet.LocalizationSkeletonDataTable
        Return m_objLocalization.GetContentItemsByJob(JobID)
    End Function

    Public Function GetInterchangeFilesInFile(ByVal FileID As Long) As Jallavik.Cms.LocalizationJobDataSet.LocalizationTargetDataTable
        Return m_objLocalization.GetInterchangeFilesInFile(FileID)
    End Function

    Public Function GetInterchangeFilesByContentItem(ByVal ItemID As Long) As Jallavik.Cms.LocalizationJobDataSet.LocalizationTargetDataTable
        Return m_objLocalization.GetInterchangeFilesByContentItem(ItemID)
    End Function

    Public Function GetInterchangeFileByID(ByVal ID As Long) As Jallavik.Cms.LocalizationJobDataSet.LocalizationTargetRow
        Return m_objLocalization.GetInterchangeFileByID(ID)
    End Function

    Public Function GetFlagUrlByLanguageID(ByVal LanguageID As Integer) As String
        Return m_objLocalization.GetFlagUrlByLanguageID(LanguageID)
    End Function
    ''' <summary>
    ''' Callers may pass either a LanguageDataSet row or a LanguageData object; the overload is
    ''' picked by the argument's static type.
    ''' </summary>
    Public Function GetFlagUrl(ByVal Data As LanguageDataSet.LanguageRow) As String
        Return m_objLocalization.GetFlagUrl(Data)
    End Function
    Public Function GetFlagUrl(ByVal Data As LanguageData) As String
        Return m_objLocalization.GetFlagUrl(Data)
    End Function
    Public Function GetLocalizationUrl() As String
        Return m_objLocalization.GetLocalizationUrl
    End Function

    ''' <summary>
    ''' Gets a list of available languages for the content with the given id.
    ''' </summary>
    ''' <param name="Id">Id of a piece of content</param>
    ''' <returns>An array of LanguageData objects</returns>
    Public Function DisplayAddViewLanguage(ByVal Id As Long) As LanguageData()
        Return m_objLocalization.DisplayAddViewLanguage(Id)
    End Function
    ''' <summary>
    ''' Gets a list of available languages for menus.
    ''' </summary>
    ''' <returns>An array of LanguageData objects</returns>
    Public Function DisplayAddViewLanguageForMenus() As LanguageData()
        Return m_objLocalization.DisplayAddViewLanguageForMenus
    End Function

    ''' <summary>
    ''' Gets a list of available languages for all content.
    ''' </summary>
    ''' <returns>An array of LanguageData objects</returns>
    Public Function DisplayAddViewLanguageForAllContent() As LanguageData()
        Return m_objLocalization.DisplayAddViewLanguageForAllContent
    End Function

    ''' <summary>
    ''' Builds a new service proxy for each call, sends Data with its type, the source and target
    ''' languages and a glossary, and returns the translated text.
    ''' </summary>
    Public Function TranslateUsingWorldLingo(ByVal Data As String, ByVal mineType As String, ByVal srclang As String, ByVal trglang As String, ByVal Glossary As String) As String
        ' Get the translation using WorldLingo Cloud Service Api.
        Dim svc As WorldLingoService.ServiceApiService = New WorldLingoService.ServiceApiService()
        Dim translation As WorldLingoService.TranslateResult
        Dim encoding As System.Text.Encoding = System.Text.Encoding.UTF8

        Try
            ' Both charset arguments are "utf8", and Nothing and Glossary are passed straight
            ' through.
            translation = svc.translate("YOUR_WORLDLINGO_ACCOUNT", "YOUR_WORLDLINGO_PASSWORD", Data, mineType, srclang, trglang, "utf8", "utf8", Nothing, Glossary)
            ' Encoding to UTF-8 and decoding back gives the same text, except that lone surrogate
            ' characters become U+FFFD.
            TranslateUsingWorldLingo = New String(encoding.GetChars(encoding.GetBytes(translation.data)))
        Catch
            Throw
        End Try

    End Function

End Class
