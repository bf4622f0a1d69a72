' Wraps the content, module, font and library backend objects (EkContentRef, EkModuleRef,
' EkFontRef, EkLibraryRef) and turns their keyed Collection results into typed objects such as
' FormData, ContentHistoryData, ContentData, FolderData and LibraryConfigData. Most methods follow
' one pattern: call one backend method, check the returned collection's Count, copy named fields
' into a new object, and hand any exception to EkException.ThrowException. GetFormByHistoryId
' chains two lookups: it reads the history entry first, then the form record for the content id
' found there. GetFormTitleById differs by swallowing errors and returning an empty string. Where
' the backend finds nothing, the array-building and form methods return Nothing, while
' ShowContentById returns an empty ContentData and GetFontConfigList returns a disabled list
' element.
Imports System.Configuration
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.PageBuilder
Imports Jallavik.Cms.Search
Imports Jallavik.Cms.Framework.UI
Imports Jallavik.Cms.Framework.Settings

Partial Public Class ContentAPI
    Inherits CommonApi
#Region "Forms"

    ''' <summary>
    ''' Gets an arraylist of answer counts for the selected form data item
    ''' </summary>
    Public Function GetFormDataHistogramById(ByVal FormId As Long) As ArrayList
        ' Starts as Nothing, so Nothing is returned if the backend call fails and ThrowException
        ' returns without throwing.
        Dim arrReturnArray As ArrayList = Nothing
        Try
            ' The histogram list is passed through from the module object unchanged; no conversion
            ' happens here.
            arrReturnArray = EkModuleRef.GetFormDataHistogramById(FormId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return arrReturnArray
    End Function

    ''' <summary>
    ''' Gets the form design for the most recent history entry with the given history id
    ''' </summary>
    Function GetFormByHistoryId(ByVal hId As Long) As FormData
        Dim form_content As Collection = Nothing
        Dim fD As FormData = Nothing
        Try
            Dim cms_content As Jallavik.Cms.Content.EkContent = Me.EkContentRef
            'get back the content information so we know how to parse the form data 
            form_content = New Collection
            ' The history lookup's result replaces the empty collection created just above, and
            ' all keys read below (ContentId, ContentHtml, EditorFname and so on) come from this
            ' history record.
            form_content = cms_content.GetContentFromHistv2_0(hId)
            ' An empty collection means no history entry matched hId, so fD stays Nothing and the
            ' check below returns Nothing.
            If form_content.Count > 0 Then
                fD = New FormData()
                'POPULATE Object PROPERTIES
                fD.Id = form_content("ContentId")
                ' HistoryId is taken from the argument rather than the collection, so it always
                ' equals the id that was requested.
                fD.HistoryId = hId
                fD.Html = form_content("ContentHtml")
                fD.Title = form_content("ContentTitle")
                fD.Status = form_content("ContentStatus")
                fD.LanguageId = form_content("ContentLanguage")
                fD.DateCreated = form_content("DateCreated")
                fD.DisplayDateCreated = form_content("DisplayDateCreated")
                fD.DisplayLastEditDate = form_content("DisplayLastEditDate")
                fD.EditorFirstName = form_content("EditorFname")
                fD.EditorLastName = form_content("EditorLname")
                fD.FolderId = form_content("FolderId")
                fD.LastEditDate = form_content("LastEditDate")
                fD.DisplayLastEditDate = form_content("DisplayLastEditDate")
                fD.GoLive = form_content("GoLive")
                'sets the end date only if even exists, per EK-23156
                If Convert.ToString(form_content("EndDate")).Trim() <> "" Then
                    fD.EndDate = form_content("EndDate")
                End If
                fD.DisplayEndDate = form_content("DisplayEndDate")
                fD.DisplayGoLive = form_content("DisplayGoLive")
                fD.EndDateAction = form_content("EndDateAction")
            End If
            ' Returning here skips the second lookup, which needs fD.Id from the history record.
            If fD Is Nothing Then
                Return Nothing
            End If
            Dim fMdl = Me.EkModuleRef
            form_content = New Collection
            ' The second lookup uses the content id from the history entry to fetch the form
            ' record, which supplies the permission, mail, storage, autofill and description
            ' fields that the history collection does not provide.
            form_content = Me.EkModuleRef.GetFormById(fD.Id)
            ' If the form record is empty, the FormData is still returned with only the history
            ' fields filled in.
            If form_content.Count > 0 Then
                fD.IsInherited = form_content("InheritPermissions")
                fD.InheritedFrom = form_content("InheritPermissionsFrom")
                fD.IsPrivate = form_content("PrivateContent")
                fD.SendXmlPacket = form_content("SendXmlPacket")
                fD.MailCc = form_content("MailCc")
                fD.MailFrom = form_content("MailFrom")
                fD.MailPreamble = form_content("MailPreamble")
                fD.MailSubject = form_content("MailSubject")
                fD.MailTo = form_content("MailTo")
                fD.StoreDataTo = form_content("FormData")
                fD.Autofill = form_content("Autofill")
                fD.Description = form_content("FormDescription")

                ' EK-34749 - Restore the e-mail message that is set in "Title or Details" tab > Form Information
                fD.EmailMessage = form_content("EmailMessage")
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (fD)
    End Function

    ''' <summary>
    ''' Retrieves the form structure info for the most recent form matching the given form id
    ''' </summary>
    Function GetFormById(ByVal Id As Long) As FormData
        Dim fD As FormData = Nothing
        Dim form_content As Collection
        Try
            Dim fMdl = Me.EkModuleRef
            ' One call supplies every field; the key names differ from the history path (FormId,
            ' FormTitle, LastEditFName instead of ContentId, ContentTitle, EditorFname), and Html
            ' and HistoryId are left unset here.
            form_content = Me.EkModuleRef.GetFormById(Id)
            ' An empty collection means no form matched Id, so the method returns Nothing.
            If form_content.Count > 0 Then
                fD = New FormData()
                'POPULATE Object PROPERTIES
                fD.Id = form_content("FormId")
                fD.Title = form_content("FormTitle")
                fD.Status = form_content("ContentStatus")
                fD.LanguageId = form_content("ContentLanguage")
                fD.DateCreated = form_content("DateCreated")
                fD.DisplayDateCreated = form_content("DisplayDateCreated")
                fD.DisplayLastEditDate = form_content("DisplayLastEditDate")
                fD.EditorFirstName = form_content("LastEditFName")
                fD.EditorLastName = form_content("LastEditLName")
                fD.FolderId = form_content("FolderId")
                fD.LastEditDate = form_content("LastEditDate")
                fD.DisplayLastEditDate = form_content("DisplayLastEditDate")
                fD.IsInherited = form_content("InheritPermissions")
                fD.InheritedFrom = form_content("InheritPermissionsFrom")
                fD.IsPrivate = form_content("PrivateContent")
                fD.SendXmlPacket = form_content("SendXmlPacket")
                fD.MailCc = form_content("MailCc")
                fD.MailFrom = form_content("MailFrom")
                fD.MailPreamble = form_content("MailPreamble")
                fD.MailSubject = form_content("MailSubject")
                fD.MailTo = form_content("MailTo")
                fD.StoreDataTo = form_content("FormData")
                fD.Autofill = form_content("Autofill")
                fD.Description = form_content("FormDescription")
                fD.GoLive = form_content("GoLive")
                'sets the end date only if even exists, per EK-23156
                If Convert.ToString(form_content("EndDate")).Trim() <> "" Then
                    fD.EndDate = form_content("EndDate")
                End If
                fD.DisplayEndDate = form_content("DisplayEndDate")
                fD.DisplayGoLive = form_content("DisplayGoLive")
                fD.EndDateAction = form_content("EndDateAction")

                ' EK-34749 - Restore the e-mail message that is set in "Title or Details" tab > Form Information
                fD.EmailMessage = form_content("EmailMessage")
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (fD)
    End Function


    ''' <summary>
    ''' Gets the Form title for the form with the passed Id
    ''' </summary>
    Public Function GetFormTitleById(ByVal Id As Long) As String
        Dim strFormTitle As String
        Try
            ' Unlike the other methods, any failure is swallowed and yields an empty string, so an
            ' error cannot be told apart from a form with an empty title.
            strFormTitle = Me.EkModuleRef.GetFormTitleById(Id)
        Catch ex As Exception
            strFormTitle = ""
        End Try
        Return strFormTitle
    End Function
#End Region
#Region "History"

    ''' <summary>
    ''' Gets an array of history items for a given content id
    ''' </summary>
    Public Function GetHistoryList(ByVal Id As Long) As ContentHistoryData()
        Dim arData() As ContentHistoryData = Nothing
        Try
            ' The history array is returned exactly as the content object builds it.
            arData = Me.EkContentRef.GetHistoryList(Id)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (arData)
    End Function

    ''' <summary>
    ''' Searches for asset history for content.
    ''' </summary>
    ''' <param name="Id">The id of the content to search</param>
    '''<param name="assetId">Id of the asset to search for</param>
    ''' <param name="SearchText">Text to search for</param>
    ''' <returns>An array containing historical asset versions</returns>
    Function SearchAssetHistory(ByVal Id As Long, ByVal assetId As String, ByVal SearchText As String) As ContentHistoryData()
        Dim coll As Collection
        Dim assetHistoryList As ContentHistoryData() = Nothing
        Dim cnt As Integer = 0
        Try
            ' Each item in the returned collection is itself a keyed collection describing one
            ' matching history row.
            coll = Me.EkContentRef.SearchAssetHistory(Id, assetId, SearchText)
            ' With no matching rows the method returns Nothing rather than an empty array.
            If coll.Count > 0 Then
                ' The Collection is 1-based and the array 0-based; for 3 rows ReDim sizes the
                ' array to indices 0..2, and the loop fills them as cnt runs 1..3 writing to cnt -
                ' 1.
                ReDim assetHistoryList(coll.Count - 1)
                For cnt = 1 To coll.Count
                    assetHistoryList(cnt - 1) = New ContentHistoryData
                    ' CLng, CStr, CInt and CDate raise an exception for a value they cannot
                    ' convert, and that exception is passed on to EkException.ThrowException, so
                    ' one bad row aborts the whole list.
                    assetHistoryList(cnt - 1).Id = CLng(coll(cnt)("HistoryID"))
                    assetHistoryList(cnt - 1).Title = CStr(coll(cnt)("ContentTitle"))
                    assetHistoryList(cnt - 1).LanguageId = CInt(coll(cnt)("ContentLanguage"))
                    assetHistoryList(cnt - 1).Comment = CStr(coll(cnt)("Comment"))
                    assetHistoryList(cnt - 1).DateInserted = CDate(coll(cnt)("DateInserted"))
                    assetHistoryList(cnt - 1).Status = CStr(coll(cnt)("ContentStatus"))
                    assetHistoryList(cnt - 1).DisplayDateInserted = CStr(coll(cnt)("DisplayDateInserted"))
                    assetHistoryList(cnt - 1).UserName = CStr(coll(cnt)("UserName"))
                Next
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (assetHistoryList)
    End Function

#End Region
#Region "GetShowContent"

    ''' <summary>
    ''' Gets the requested Content
    ''' </summary>
    ''' <param name="Id">Id of the Content item</param>
    ''' <param name="Preview">Whether or not you want the Preview (unPublished) version or the Approved (visible) version</param>
    ''' <returns>Jallavik.Cms.ContentData</returns>
    Public Function ShowContentById(ByVal Id As Long, ByVal Preview As Boolean, Optional ByVal Published As Boolean = False) As ContentData
        Dim SCB As Jallavik.Cms.Common.ShowContentBlock
        Dim ctnt As Jallavik.Cms.ContentData = Nothing
        Dim cms_content As Jallavik.Cms.Content.EkContent
        ' Created up front but attached to the result only when a content block is found.
        Dim xmlStruct As XmlConfigData = New XmlConfigData

        Try
            cms_content = Me.EkContentRef
            ' Preview and Published are passed straight through; ShowContentv2_0 decides which
            ' version of the content comes back.
            SCB = cms_content.ShowContentv2_0(Id, Preview, Published)
            ' A missing block yields an empty ContentData with default values instead of Nothing,
            ' so callers cannot test for Nothing to detect absent content.
            If IsNothing(SCB) = False Then
                ctnt = New Jallavik.Cms.ContentData()
                'POPULATE Object PROPERTIES
                ctnt.Id = SCB.ContentID
                ctnt.LanguageId = SCB.ContentLanguage
                ctnt.Status = SCB.ContentStatus
                ctnt.Type = SCB.ContentType
                ctnt.DisplayEndDate = SCB.DisplayEndDate
                ctnt.DisplayGoLive = SCB.DisplayGoLiveDate
                ctnt.EndDate = SCB.EndDate
                ctnt.EndDateAction = SCB.EndDateAction
                ctnt.FolderId = SCB.FolderID
                ctnt.GoLive = SCB.GoLiveDate
                ctnt.Html = SCB.Html
                ctnt.Title = SCB.Title
                'the XML Config stuff should go into it's own object and be 'attached' to the details
                xmlStruct.DefaultXslt = CType(SCB.DefaultXslt, String)
                xmlStruct.PackageXslt = SCB.PackageDisplayXslt
                xmlStruct.FieldList = SCB.FieldList
                xmlStruct.Xslt1 = SCB.Xslt1
                xmlStruct.Xslt2 = SCB.Xslt2
                xmlStruct.Xslt3 = SCB.Xslt3
                xmlStruct.Xslt4 = SCB.Xslt4
                xmlStruct.Xslt5 = SCB.Xslt5
                ctnt.XmlConfiguration = xmlStruct
                ' A second backend call resolves the template details from the block's TemplateID.
                ctnt.TemplateConfiguration = cms_content.GetTemplateInfoByID(SCB.TemplateID)
                ctnt.AssetData = SCB.AssetData
            Else
                ctnt = New Jallavik.Cms.ContentData()
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (ctnt)
    End Function

    ''' <summary>
    ''' Returns the backend result directly; if the call throws and ThrowException returns, the
    ''' function ends with no Return and Visual Basic gives the default value, Nothing.
    ''' </summary>
    Public Function GetContentByHistoryId(ByVal Id As Long) As ContentData
        Try
            Return (Me.EkContentRef.GetContentByHistoryId(Id))
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function
#End Region
#Region "Fonts"

    ''' <summary>
    ''' Gets a listing of fonts in XML format
    ''' </summary>
    Function GetFontConfigList() As String
        Dim strReturn As String
        Dim colFonts, myhash As Collection
        Dim result As String = ""
        Try
            ' Each item in colFonts is a keyed collection whose FontFace entry becomes one list
            ' choice.
            colFonts = Me.EkFontRef.GetAllFontsv2_0()

            ' With no fonts, the result is an empty element with enabled set to false, so a
            ' consumer can disable the font picker.
            If (colFonts.Count = 0) Then
                result = "<selections name=""fontnamelist"" enabled=""false"">"
                result += "</selections>"
            Else
                result = "<selections name=""fontnamelist"" enabled=""true"">"
                For Each myhash In colFonts
                    ' For fonts Arial and Verdana, the result becomes the opening selections tag
                    ' with enabled true, then one listchoice element for Arial, one for Verdana,
                    ' then the closing tag.
                    result = result & "<listchoice>" & myhash("FontFace") & "</listchoice>"
                Next
                result = result & "</selections>"
            End If
            strReturn = result
        Catch ex As Exception
            EkException.ThrowException(ex)
            ' Nothing is returned if the font lookup fails and ThrowException returns without
            ' throwing.
            strReturn = Nothing
        End Try
        Return (strReturn)
    End Function

#End Region
#Region "Library"

    ''' <summary>
    ''' Gets the Library Settings Config Data Object.
    ''' </summary>
    ''' <param name="Id">Optional.  Pass the Folder ID of the Library, if you want the settings for a particular Library.  If you don't include the Id, it will get the setting for Library 0</param>
    ''' <returns>Jallavik.Cms.Common.LibraryConfigData</returns>
    Public Function GetLibrarySettings(Optional ByVal Id As Long = -1) As LibraryConfigData
        Dim libData As Collection
        Dim libData2 As Collection
        Dim libc As LibraryConfigData = Nothing
        Try
            Dim ekLib As Jallavik.Cms.Library.EkLibrary = Me.EkLibraryRef
            ' The default of -1 selects the general settings call; any other Id, including 0, goes
            ' to the versioned call with a folder-specific argument collection.
            If (Id = -1) Then
                libData = ekLib.GetLibrarySettingsv2_0
            Else
                libData2 = New Collection
                ' Collection.Add takes the item first and the key second, so Id is stored under
                ' the key FolderID for the library object to read.
                libData2.Add(Id, "FolderID")
                libData = ekLib.GetLibrarySettingsv2_2(libData2)
            End If
            ' An empty settings collection leaves libc as Nothing.
            If libData.Count > 0 Then
                libc = New LibraryConfigData
                ' Each setting is read through GetValue with an empty-string fallback argument,
                ' once per key.
                libc.FileDirectory = GetValue(libData, "FileDirectory", "")
                libc.FileExtensions = GetValue(libData, "FileExtensions", "")
                libc.ImageDirectory = GetValue(libData, "ImageDirectory", "")
                libc.ImageExtensions = GetValue(libData, "ImageExtensions", "")
                libc.RelativeFiles = GetValue(libData, "RelativeFiles", "")
                libc.RelativeImages = GetValue(libData, "RelativeImages", "")
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (libc)
    End Function
#End Region

#Region "Operations"

    ''' <summary>
    ''' pagedata is passed unchanged to GetContentToExpire as the lookup criteria, and each returned
    ''' row becomes one ContentData.
    ''' </summary>
    Public Function GetExpireContent(ByVal pagedata As Collection) As ContentData()
        Dim members As Collection
        Dim aContent() As ContentData = Nothing
        Dim i As Integer = 0
        Try
            members = Me.EkContentRef.GetContentToExpire(pagedata)
            If members.Count > 0 Then
                ' Same 1-based to 0-based mapping as in SearchAssetHistory: row i is written to
                ' index i - 1.
                ReDim aContent(members.Count - 1)
                For i = 1 To members.Count
                    aContent(i - 1) = New ContentData
                    aContent(i - 1).Id = members(i)("ContentID")
                    aContent(i - 1).LanguageId = members(i)("ContentLanguage")
                    aContent(i - 1).Path = members(i)("Path")
                    aContent(i - 1).FolderId = members(i)("FolderID")
                    aContent(i - 1).Title = members(i)("ContentTitle")
                    aContent(i - 1).UserId = members(i)("UserID")
                    aContent(i - 1).EditorLastName = members(i)("EditorLName")
                    aContent(i - 1).EditorFirstName = members(i)("EditorFName")
                    aContent(i - 1).DisplayEndDate = members(i)("DisplayEndDate")
                    aContent(i - 1).ContType = members(i)("ContentType")
                    ' Only rows with a non-empty AssetId get FileExtension and Icon copied into
                    ' AssetData; other rows leave those fields untouched.
                    If (members(i)("AssetId") <> "") Then
                        aContent(i - 1).AssetData.FileExtension = members(i)("FileExtension")
                        aContent(i - 1).AssetData.Icon = members(i)("Icon")
                    End If
                Next
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (aContent)
    End Function

    ''' <summary>
    ''' Each row of the report collection becomes one FolderData holding a folder's total content
    ''' count and its count of updates.
    ''' </summary>
    Public Function GetSiteActivityReport(ByVal pagedata As Collection) As FolderData()
        Dim members As Collection
        Dim aContent() As FolderData = Nothing
        Dim i As Integer = 0
        Try
            members = Me.EkContentRef.GetSiteActivityReport(pagedata)
            ' With no report rows the method returns Nothing rather than an empty array.
            If members.Count > 0 Then
                ReDim aContent(members.Count - 1)
                For i = 1 To members.Count
                    aContent(i - 1) = New FolderData
                    aContent(i - 1).TotalContent = members(i)("Total")
                    aContent(i - 1).UpdatedContent = members(i)("Updates")
                    aContent(i - 1).Name = members(i)("FolderName")
                    aContent(i - 1).Id = members(i)("FolderID")
                Next
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (aContent)
    End Function

    ''' <summary>
    ''' Makes the same backend call as GetSiteActivityReport but returns the raw collection, so
    ''' callers read the Total, Updates, FolderName and FolderID keys themselves.
    ''' </summary>
    Public Function GetSiteActivityReportv2_0(ByVal pagedata As Collection) As Collection
        Dim returnCol As Collection = Nothing
        Try
            returnCol = Me.EkContentRef.GetSiteActivityReport(pagedata)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (returnCol)
    End Function

#End Region

End Class
