' Content history operations for EkContent: listing a content item's history entries, searching
' asset history, loading one history version as a keyed collection or a typed ContentData, and
' restoring a history version as the item's current content. The public methods resolve the owning
' content ID from a history or asset ID, check permission with IsAllowed, and then delegate the
' data work to a new EkContentRW built from m_RequestInfo. The typed wrappers copy fields by key
' out of the returned Collection objects. Restoring also checks the item's workflow status first.
' Most methods catch every exception and pass it to EkException.ThrowException.
Imports System.Web
Imports System.Web.HttpContext
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Workarea.Framework
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Framework.Search
Imports Jallavik.Cms.Localization
Imports Strings = Jallavik.Cms.Common.EkFunctions
Imports FileSystem = Jallavik.Cms.Common.EkFunctions
Imports Jallavik.Cms.BusinessObjects
Imports Jallavik.Cms.Meta
Imports Jallavik.Cms.DataIO.LibraryData
Imports Jallavik.Cms.Search
Imports Jallavik.Cms.Search.IndexMethod
Imports Jallavik.Cms.Search.LuceneV29
Imports Jallavik.Cms.Workarea
Imports System.Linq
Imports Jallavik.Cms.Content.EkContent

Partial Public Class EkContent
    Implements Cms.DataIO.IPermission

#Region "Member variables"

#End Region

#Region "public functions"
#Region "Asset Content/ Asset history"
    ''' <summary>
    '''     A proxy call for GetHistoryListv2_0. Transforms the collection into a typed array.
    ''' </summary>
    ''' <param name="Id">Asset Id</param>
    ''' <returns>ContentHistoryData[], null on failure</returns>
    ''' <remarks></remarks>
    Public Function GetHistoryList(ByVal Id As Long) As Cms.ContentHistoryData()
        ' Builds a typed array from the 1-based Collection returned by GetHistoryListv2_0, so
        ' history entry n is stored at index n - 1.
        Dim aList As Collection
        Dim Result As ContentHistoryData() = Nothing
        Dim count As Long = 0

        Try
            aList = GetHistoryListv2_0(Id)
            ' When there are no history entries, Result is never allocated, so the caller gets
            ' Nothing rather than an empty array.
            If (aList.Count > 0) Then
                ' For example, three entries give ReDim Result(2), which holds indexes 0 to 2.
                ReDim Result(aList.Count - 1)
                For count = 1 To aList.Count
                    Result(count - 1) = New ContentHistoryData()
                    ' Each entry is itself a keyed collection, and these late-bound lookups copy
                    ' its values without explicit conversion.
                    Result(count - 1).Id = aList(count)("HistoryID")
                    Result(count - 1).Title = aList(count)("ContentTitle")
                    Result(count - 1).LanguageId = aList(count)("ContentLanguage")
                    Result(count - 1).Comment = aList(count)("Comment")
                    Result(count - 1).DateInserted = aList(count)("DateInserted")
                    Result(count - 1).Status = aList(count)("ContentStatus")
                    Result(count - 1).DisplayDateInserted = aList(count)("DisplayDateInserted")
                    Result(count - 1).UserName = aList(count)("UserName")
                    Result(count - 1).DisplayName = aList(count)("DisplayName")
                Next
            End If
        Catch ex As System.Exception
            EkException.ThrowException(ex)
        End Try

        Return Result
    End Function
    ''' <summary>
    ''' 	Retrieves a collection of Assets' History.
    ''' </summary>
    ''' <param name="cId">Asset content</param>
    ''' <param name="assetId">Asset content ID</param>
    ''' <param name="SearchText">Text for which to search</param>
    ''' <returns>Collection of Asset content items. Nothing on error.</returns>
    ''' <remarks></remarks>
    Public Function SearchAssetHistory(ByVal cId As Long, ByVal assetId As String, ByVal SearchText As String) As Collection

        Dim result As Collection = Nothing
        Try
            ' Permission is checked against the content that holds assetId, whose history is
            ' searched. assetId and SearchText go to the search unchanged.
            If False = Me.IsAllowed(GetContentIDFromAssetId(assetId), 0, "content", "ReadOnly", 0) Then
                Throw New System.Exception(GetMessage("com: user does not have permission"))
            End If
            ' A new EkContentRW is created for each call from the current request info, and the
            ' asset search runs only after the permission check above has passed.
            result = (New EkContentRW(m_RequestInfo)).SearchAssetHistory(assetId, SearchText)
        Catch ex As System.Exception
            EkException.ThrowException(ex)
        Finally
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Retrieve the data of a content history
    ''' </summary>
    ''' <param name="hId">the history id</param>
    ''' <returns>a collection with the history data</returns>
    Public Function GetContentFromHistv2_0(ByVal hId As Long) As Collection
        Dim oRs As New Collection
        Dim result As Collection = Nothing
        Dim iContentId As Long

        Try
            With New EkContentRW(m_RequestInfo)
                ' Permission is checked against the content item that owns this history record, so
                ' the history ID is first mapped back to its content ID.
                iContentId = .GetContentIdFromHistId(hId)
                If (Not (Me.IsAllowed(iContentId, 0, "content", "ReadOnly", 0))) Then
                    Throw New System.Exception(GetMessage("com: user does not have permission"))
                End If
                oRs = .GetHistoryContent(hId)

                ' The comment is copied under a second key, HistComment, so callers can read it
                ' under either name; this only happens when a Comment key exists.
                If (EkFunctions.DoesKeyExist(oRs, "Comment")) Then
                    oRs.Add(Item:=oRs("Comment"), Key:="HistComment")
                End If
            End With
            result = oRs
        Catch ex As System.Exception
            EkException.ThrowException(ex)
        Finally
            ' Clearing oRs here leaves result intact, because result already refers to the same
            ' collection.
            oRs = Nothing
        End Try
        Return result
    End Function

    Public Function GetContentByHistoryId(ByVal Id As Long) As ContentData
        Dim hData As Collection
        Dim cData As ContentData = Nothing
        Dim mData() As ContentMetaData = Nothing
        Try
            ' Read permission is enforced inside GetContentFromHistv2_0, so this typed wrapper
            ' needs no check of its own.
            hData = GetContentFromHistv2_0(Id)
            ' An empty history collection leaves cData as Nothing, which is what the caller
            ' receives.
            If (hData.Count > 0) Then
                cData = New ContentData()
                cData.HistoryId = CLng(hData("HistoryId"))
                cData.Id = CLng(hData("ContentID"))
                cData.Title = CStr(hData("ContentTitle"))
                cData.Status = CStr(hData("ContentStatus"))
                cData.Comment = CStr(hData("Comment"))
                cData.DateCreated = CDate(hData("DateCreated"))
                cData.DisplayDateCreated = CStr(hData("DisplayDateCreated"))
                cData.LastEditDate = CStr(hData("LastEditDate"))
                cData.DisplayLastEditDate = CStr(hData("DisplayLastEditDate"))
                cData.EditorFirstName = CStr(hData("EditorFname"))
                cData.EditorLastName = CStr(hData("EditorLname"))
                cData.LanguageId = CInt(hData("ContentLanguage"))
                cData.FolderId = CLng(hData("FolderID"))
                cData.Approver = CStr(hData("Approvers"))
                cData.GoLive = CStr(hData("GoLive"))
                cData.DisplayGoLive = CStr(hData("DisplayGoLive"))
                cData.EndDate = CStr(hData("EndDate"))
                cData.EndDateAction = CInt(hData("EndDateAction"))
                cData.DisplayEndDate = CStr(hData("DisplayEndDate"))
                cData.Type = CInt(hData("ContentType"))
                cData.SubType = CInt(hData("ContentSubType"))
                cData.AssetData = New Common.AssetData
                cData.AssetData.Id = CStr(hData("AssetID"))
                cData.AssetData.Version = CStr(hData("AssetVersion"))

                ' For content type 104, the stored HTML is cut just after the first "</root>" and
                ' passed to CreateMultimediaSnippetHtml; the 7 is the length of that tag. For
                ' example, if "</root>" starts at index 50, Substring(0, 57) keeps characters 0 to
                ' 56, ending at its '>'. If the tag is absent, IndexOf gives -1, so only the first
                ' six characters are kept.
                If cData.Type = 104 Then
                    Dim strHtml As String = String.Empty
                    strHtml = hData("ContentHTML").Substring(0, hData("ContentHTML").IndexOf("</root>") + 7)
                    cData.Html = CreateMultimediaSnippetHtml(strHtml, cData.Id, cData.IsPrivate)
                Else
                    cData.Html = CStr(hData("ContentHTML"))
                End If
                cData.Text = CStr(hData("ContentText"))
                cData.Teaser = CStr(hData("ContentTeaser"))
                ' The XML configuration is loaded only when the key exists and its ID is positive,
                ' and the item is then marked as inheriting it.
                If (EkFunctions.DoesKeyExist(hData, "XmlConfigID")) Then
                    If (CLng(hData("XmlConfigID")) > 0) Then
                        cData.IsXmlInherited = True
                        cData.XmlConfiguration = GetXmlConfigurationData(CLng(hData("XmlConfigID")))
                    End If
                End If
                ' The template is handled the same way: it is looked up only for a present,
                ' positive TemplateID.
                If (EkFunctions.DoesKeyExist(hData, "TemplateID")) Then
                    If (CLng(hData("TemplateID")) > 0) Then
                        cData.TemplateConfiguration = GetTemplateInfoByID(CLng(hData("TemplateID")))
                    End If
                End If
                ' "contentmetadata" holds a nested 1-based collection of entries keyed by
                ' MetaTypeName and MetaText, and these are copied into a 0-based array.
                If (hData("contentmetadata").count > 0) Then
                    ReDim mData(((hData("contentmetadata").count) - 1))
                    Dim i As Integer = 0
                    For i = 1 To hData("contentmetadata").count
                        mData(i - 1) = New ContentMetaData
                        mData(i - 1).TypeName = hData("contentmetadata").Item(i)("MetaTypeName")
                        mData(i - 1).Text = hData("contentmetadata").Item(i)("MetaText")
                    Next

                End If
                ' When there is no metadata, mData keeps its initial Nothing, so MetaData is
                ' Nothing rather than an empty array.
                cData.MetaData = mData
            End If
        Catch ex As System.Exception
            EkException.ThrowException(ex)
        End Try
        Return cData
    End Function

    Public Function GetXmlConfigurationData(ByVal Id As Long) As XmlConfigData
        Dim aList As Collection
        Dim cData As XmlConfigData = Nothing

        Try
            ' Fields are copied by key from the collection returned by GetXmlConfiguration, and an
            ' empty collection makes the method return Nothing.
            aList = GetXmlConfiguration(Id)
            If (aList.Count > 0) Then
                cData = New XmlConfigData()
                cData.Id = CLng(aList("collectionId"))
                cData.Title = CStr(aList("CollectionTitle"))
                cData.Description = CStr(aList("CollectionDescription"))
                cData.EditXslt = CStr(aList("EditXslt"))
                cData.SaveXslt = CStr(aList("SaveXslt"))
                cData.Xslt1 = CStr(aList("Xslt1"))
                cData.Xslt2 = CStr(aList("Xslt2"))
                cData.Xslt3 = CStr(aList("Xslt3"))
                cData.Xslt4 = CStr(aList("Xslt4"))
                cData.Xslt5 = CStr(aList("Xslt5"))
                cData.XmlSchema = CStr(aList("XmlSchema"))
                cData.XmlNameSpace = CStr(aList("XmlNameSpace"))
                cData.DateCreated = CStr(aList("DateCreated"))
                cData.XmlAdvConfig = CStr(aList("XmlAdvConfig"))
                cData.DisplayDateCreated = CStr(aList("DisplayDateCreated"))
                cData.LastEditDate = CDate(aList("LastEditDate"))
                cData.DisplayLastEditDate = CStr(aList("DisplayLastEditDate"))
                cData.EditorFirstName = CStr(aList("EditorFName"))
                cData.EditorLastName = CStr(aList("EditorLName"))
                cData.PhysicalPath = CStr(aList("PhysicalPath"))
                cData.LogicalPath = CStr(aList("LogicalPath"))
                cData.DefaultXslt = CStr(aList("DefaultXslt"))
                cData.PackageXslt = CStr(aList("PackageXslt"))
                cData.PackageDisplayXslt = CStr(aList("PackageDisplayXslt"))
                ' Both path-complete values are assigned without the CStr/CDate conversions used
                ' for the other fields.
                cData.LogicalPathComplete = aList("LogicalPathComplete")
                cData.PhysPathComplete = aList("PhysPathComplete")
                cData.DesignStyleSheet = CStr(aList("DesignStyleSheet"))
                cData.FieldList = CStr(aList("FieldList"))
            End If
        Catch ex As System.Exception
            EkException.ThrowException(ex)
        End Try

        Return cData
    End Function


    ''' <summary>
    ''' 	Restores the content of a history
    ''' </summary>
    ''' <param name="hId">the id of the history</param>
    ''' <returns>False; failures are raised as exceptions</returns>
    Public Function RestoreHistoryContentv2_0(ByVal hId As Long) As Boolean
        Dim contentRw As EkContentRW
        Dim elem As New Collection
        Dim uCol As Collection
        Dim uInfo As Collection
        Dim delContent As New Collection
        Dim uRw As New EkUserRW(m_RequestInfo)
        Dim iContent As Long

        Try
            contentRw = New EkContentRW(m_RequestInfo)
            ' The restore permission is checked on the content item that owns the history record,
            ' not on the history record itself.
            iContent = contentRw.GetContentIdFromHistId(hId)
            If (Not (Me.IsAllowed(iContent, 0, "content", "Restore", 0))) Then
                Throw New System.Exception(GetMessage("com: no restore permission"))
            End If
            uCol = contentRw.GetContentStatus(iContent)

            ' Status "S" or "P" blocks the restore. Status "O" blocks it only when CurrentUserID
            ' differs from the caller, compared as strings, so a caller can restore over their own
            ' checked-out copy.
            If (CStr(uCol("ContentStatus")) = "S" Or CStr(uCol("ContentStatus")) = "P") Then
                Throw New System.Exception(GetMessage("com: content in approval process"))
            ElseIf (CStr(uCol("ContentStatus")) = "O" And Not (CStr(uCol("CurrentUserID")) = CStr(m_iCallerId))) Then
                Throw New System.Exception(GetMessage("com: content locked"))
            Else
                ' delete content  which is in editing state before restoring the history
                If (CStr(uCol("ContentStatus")) <> "A") Then
                    contentRw.DeleteEditContent(iContent)  ' delete if item is checked out
                End If
                ' The caller's first and last names are written into the restore request as the
                ' editor.
                uInfo = uRw.GetUserByID(m_iCallerId, False, False)
                elem.Add("I", "ContentStatus")
                elem.Add(CStr(uInfo("FirstName")), "EditorFname")
                elem.Add(CStr(uInfo("LastName")), "EditorLname")
                elem.Add(m_iCallerId, "UserID")
                elem.Add(hId, "HistID")
                elem.Add(uCol("ContentType"), "ContentType")
                ' The request sent to RestoreHistoryContent carries status "I", the caller as
                ' user, the history ID, and the item's current content type.
                contentRw.RestoreHistoryContent(elem)
                ' After the restore, the item's state is set to "I" again, this time with empty
                ' editor names and an empty user ID.
                delContent.Add("I", "ContentStatus")
                delContent.Add(iContent, "ContentID")
                delContent.Add("", "EditorFname")
                delContent.Add("", "EditorLname")
                delContent.Add("", "UserID")
                contentRw.SetContentState(delContent, Nothing)
                ' The searchable data is then updated, with Nothing passed as the argument.
                contentRw.UpdateSearchable(Nothing)
            End If
            Return False
        Catch ex As System.Exception
            EkException.ThrowException(ex)
        Finally
            delContent = Nothing
            elem = Nothing
            uInfo = Nothing
            contentRw = Nothing
            uCol = Nothing
        End Try
    End Function

    ''' <summary>
    '''     Removes all HTML tags (<></>) from the supplied string
    ''' </summary>
    ''' <param name="HTMLContent">String to strip</param>
    ''' <returns>String with all HTML tags removed</returns>
    ''' <remarks></remarks>
    Public Function StripHTMLContent(ByRef HTMLContent As String) As String
        ' Works through the input one character at a time with Mid, which is 1-based, and keeps
        ' only the characters outside tags. An empty input skips the loop and returns "".
        Dim seg As String = ""
        Dim TagStart As String = ""
        ' QuoteType remembers which quote character opened an attribute value, so only the same
        ' character can close it.
        Dim QuoteType As String = ""
        Dim strResult As String = ""
        Dim x As Long = Nothing
        ' InQuote is True while inside a tag, between '<' and its closing '>'; only characters
        ' seen while it is False are copied to the result.
        Dim InQuote As Boolean = Nothing
        ' GetStopTag is True while inside a quoted attribute value. While it is set, the TagStart
        ' match is skipped, so a '>' inside quotes does not end the tag.
        Dim GetStopTag As Boolean = Nothing

        Try
            TagStart = "<"
            InQuote = False
            GetStopTag = False

            For x = 1 To Len(HTMLContent)
                seg = Mid(HTMLContent, x, 1) ' Get next character in html code
                ' TagStart alternates between "<" and ">". Tracing "a<b title=""x>y"">c": 'a' is
                ' kept, '<' enters the tag, the first quote sets GetStopTag, 'x>y' is ignored, the
                ' matching quote clears it, '>' leaves the tag, and 'c' is kept, giving "ac".
                If seg = TagStart And GetStopTag = False Then ' it's the start of a tag. ignore it
                    If TagStart = "<" Then ' switching to tag end
                        TagStart = ">"
                        InQuote = True
                    Else ' switching to tag beginning
                        TagStart = "<"
                        InQuote = False
                    End If
                ElseIf (seg = "'" Or seg = """") And InQuote = True Then ' it's beginning or end of an  attribute, depends on GetStopTag
                    If Not GetStopTag Then ' it's an beginning
                        If seg = "'" Then
                            QuoteType = "'"
                        Else
                            QuoteType = """"
                        End If
                        GetStopTag = True
                    Else ' it's an end
                        ' A different quote character inside a quoted value, such as an apostrophe
                        ' inside double quotes, does not close the value.
                        If seg = QuoteType Then
                            GetStopTag = False
                        End If
                    End If
                ElseIf Not InQuote Then ' it's part of a string outside of a tag
                    strResult = strResult & seg
                End If
            Next x

            Return strResult
        Catch ex As System.Exception
            EkException.ThrowException(ex)
        End Try

        ' This line is reached only when EkException.ThrowException returns instead of throwing.
        Return Nothing
    End Function

    Public Function InternalLibrarySearch(ByVal SearchObj As Collection, ByVal sar As Common.SearchAssetRequest) As Collection
        ' Delegates to InternalLibrarySearchEx with True as the third argument, passing the search
        ' collection and the asset request through unchanged.
        Return InternalLibrarySearchEx(SearchObj, sar, True)
    End Function

#End Region

#End Region

End Class
