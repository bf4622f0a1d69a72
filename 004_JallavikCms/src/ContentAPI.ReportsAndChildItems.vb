' These ContentAPI members turn results from EkContentRef into typed arrays and objects for
' callers. Most methods follow the same path. They call the content layer, and if the returned
' Collection has rows they size an array to that count. Then they copy keyed fields from each
' 1-based row into the 0-based array. An empty result leaves the return value as Nothing rather
' than an empty array. Several overloads only fill in defaults and forward to a fuller sibling,
' while the error handling differs by method (EkException.ThrowException, log-and-rethrow, or
' wrapping).
Imports System.Xml
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Common.EkConstants
Imports System.Runtime.InteropServices
Imports Jallavik.Cms.DataIO.LicenseManager
Imports Jallavik.Cms.BusinessObjectsV2.Helpers
Imports Jallavik.Cms.Image
Imports Jallavik.Cms.User
Imports Jallavik.Cms.Framework.Personalization


Partial Public Class ContentAPI
    Inherits CommonApi

    ''' <summary>
    ''' Builds a paged content report. Each row of the collection from GetContentReportv2_0 becomes
    ''' one ContentData, and pagingInfo is passed through to that call unchanged.
    ''' </summary>
    Public Function GetContentReport(ByVal pagedata As Collection, ByVal pagingInfo As PagingInfo) As ContentData()
        Dim collData As Collection
        Dim data As ContentData() = Nothing
        Dim iRet As Integer = 0
        Try

            collData = EkContentRef.GetContentReportv2_0(pagedata, pagingInfo)
            If (collData.Count > 0) Then
                ' For example, three returned rows give data(0 To 2). Row iRet = 1 fills data(0)
                ' and row 3 fills data(2), so the loop below always subtracts one.
                ReDim data(0 To (collData.Count - 1))
                For iRet = 1 To collData.Count
                    data(iRet - 1) = New ContentData
                    data(iRet - 1).Id = collData(iRet)("ContentID")
                    data(iRet - 1).LanguageId = collData(iRet)("ContentLanguage")
                    data(iRet - 1).Path = collData(iRet)("Path")
                    ' FolderID and ContentType go through CLng/CInt, so a row value that cannot be
                    ' converted raises an exception that reaches the Catch below.
                    data(iRet - 1).FolderId = CLng(collData(iRet)("FolderID"))
                    data(iRet - 1).Title = collData(iRet)("ContentTitle")
                    data(iRet - 1).UserId = collData(iRet)("UserID")
                    data(iRet - 1).EditorLastName = collData(iRet)("EditorLName")
                    data(iRet - 1).EditorFirstName = collData(iRet)("EditorFName")
                    data(iRet - 1).DisplayEndDate = (collData(iRet)("DisplayEndDate"))
                    data(iRet - 1).DisplayLastEditDate = collData(iRet)("DisplayLastDateEdited")
                    data(iRet - 1).ContType = CInt(collData(iRet)("ContentType"))
                    data(iRet - 1).SubType = CType(collData(iRet)("ContentSubType"), EkEnumeration.CMSContentSubtype)
                    data(iRet - 1).DisplayGoLive = CStr(collData(iRet)("DisplayGoLive"))
                    ' Asset details are read only for rows whose AssetId converts to a non-empty
                    ' string. Non-asset rows leave FileExtension and Icon untouched.
                    If (CStr(collData(iRet)("AssetId")) <> "") Then
                        data(iRet - 1).AssetData.FileExtension = CType(collData(iRet)("FileExtension"), System.String)
                        data(iRet - 1).AssetData.Icon = CType(collData(iRet)("Icon"), System.String)
                    End If

                Next
            End If
        Catch ex As Exception
            ' Failures go to EkException.ThrowException. If that call returns, the method still
            ' returns whatever data held when the exception occurred.
            EkException.ThrowException(ex)
        End Try
        Return (data)

    End Function

    ''' <summary>
    ''' Unpaged convenience overload that forwards with a Nothing PagingInfo, so paging behaviour is
    ''' whatever GetContentReportv2_0 does with a missing PagingInfo.
    ''' </summary>
    Public Function GetContentReport(ByVal pagedata As Collection) As ContentData()
        Dim _pagingInfo As PagingInfo = Nothing
        Dim data As ContentData() = Nothing
        Try

            data = Me.GetContentReport(pagedata, _pagingInfo)

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (data)
    End Function

    ''' <summary>
    ''' Builds the report from a ContentReportData request rather than a caller-built collection.
    ''' The request's fields are packed into a new keyed Collection before calling the content
    ''' layer.
    ''' </summary>
    Public Function GetContentReport(ByVal ContReportData As ContentReportData) As ContentData()
        Dim collData As Collection
        Dim data As ContentData() = Nothing
        Dim iRet As Integer = 0
        Dim pagedata As New Collection
        Try
            ' The keys added here (StateWanted, OrderBy, FilterType, FilterId) are the names the
            ' content layer reads. StateWanted, OrderBy and FilterType are stored as their
            ' ToString text, while FilterID is added as its own value.
            pagedata.Add(ContReportData.StateWanted.ToString, "StateWanted")
            pagedata.Add(ContReportData.OrderBy.ToString, "OrderBy")
            pagedata.Add(ContReportData.FilterType.ToString, "FilterType")
            pagedata.Add(ContReportData.FilterID, "FilterId")
            ' This uses the single-argument GetContentReportv2_0, and the copied field set differs
            ' from the paged overload. It has no SubType or asset data, but adds EndDateAction,
            ' FolderName and ContentStatus.
            collData = EkContentRef.GetContentReportv2_0(pagedata)
            If (collData.Count > 0) Then
                ReDim data(0 To (collData.Count - 1))
                For iRet = 1 To collData.Count
                    data(iRet - 1) = New ContentData
                    data(iRet - 1).Id = collData(iRet)("ContentID")
                    data(iRet - 1).LanguageId = collData(iRet)("ContentLanguage")
                    data(iRet - 1).Path = collData(iRet)("Path")
                    data(iRet - 1).FolderId = CLng(collData(iRet)("FolderID"))
                    data(iRet - 1).Title = collData(iRet)("ContentTitle")
                    data(iRet - 1).UserId = collData(iRet)("UserID")
                    data(iRet - 1).EditorLastName = collData(iRet)("EditorLName")
                    data(iRet - 1).EditorFirstName = collData(iRet)("EditorFName")
                    data(iRet - 1).DisplayEndDate = collData(iRet)("DisplayEndDate")
                    data(iRet - 1).DisplayLastEditDate = collData(iRet)("DisplayLastDateEdited")
                    data(iRet - 1).ContType = CInt(collData(iRet)("ContentType"))
                    data(iRet - 1).DisplayGoLive = collData(iRet)("DisplayGoLive")
                    data(iRet - 1).EndDateAction = CInt(collData(iRet)("EndDateAction"))
                    data(iRet - 1).FolderName = collData(iRet)("FolderName")
                    data(iRet - 1).Status = CStr(collData(iRet)("ContentStatus"))
                Next
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (data)

    End Function

    ''' <summary>
    ''' Returns the asset super-type list exactly as EkContentRef supplies it, with no field
    ''' mapping.
    ''' </summary>
    Public Function GetAssetSupertypes() As AssetInfoData()
        Dim assetInfos As AssetInfoData()
        Try
            assetInfos = EkContentRef.GetAssetSuperTypes
        Catch ex As Exception
            EkException.ThrowException(ex)
            ' Reached only if ThrowException returns, making the method return Nothing after a
            ' failure.
            assetInfos = Nothing
        End Try

        Return assetInfos
    End Function

    ''' <summary>
    ''' Passes the history id straight to the content layer. This method does no validation of Id.
    ''' </summary>
    Public Sub RestoreHistoryContent(ByVal Id As Long)
        Try
            EkContentRef.RestoreHistoryContentv2_0(Id)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the report methods, the collection here is one keyed record, not a list of rows. An
    ''' empty collection yields Nothing, otherwise one populated XmlConfigData.
    ''' </summary>
    Public Function GetXmlConfiguration(ByVal Id As Long) As XmlConfigData
        Dim collXmlConfig As Collection
        Dim data As XmlConfigData = Nothing
        Try
            collXmlConfig = EkContentRef.GetXmlConfiguration(Id)
            If collXmlConfig.Count > 0 Then
                data = New XmlConfigData
                ' VB Collection key lookups ignore case, so "collectionId" matches the stored key
                ' regardless of how its letters are cased.
                data.Id = collXmlConfig("collectionId")
                data.Title = collXmlConfig("CollectionTitle")
                data.Description = collXmlConfig("CollectionDescription")
                data.EditXslt = collXmlConfig("EditXslt")
                data.SaveXslt = collXmlConfig("SaveXslt")
                data.Xslt1 = collXmlConfig("Xslt1")
                data.Xslt2 = collXmlConfig("Xslt2")
                data.Xslt3 = collXmlConfig("Xslt3")
                data.Xslt4 = collXmlConfig("Xslt4")
                data.Xslt5 = collXmlConfig("Xslt5")
                data.XmlSchema = collXmlConfig("XmlSchema")
                data.XmlNameSpace = collXmlConfig("XmlNameSpace")
                data.DateCreated = collXmlConfig("DateCreated")
                data.XmlAdvConfig = collXmlConfig("XmlAdvConfig")
                data.DisplayDateCreated = collXmlConfig("DisplayDateCreated")
                data.LastEditDate = collXmlConfig("LastEditDate")
                data.DisplayLastEditDate = collXmlConfig("DisplayLastEditDate")
                data.EditorFirstName = collXmlConfig("EditorFName")
                data.EditorLastName = collXmlConfig("EditorLName")
                data.PhysicalPath = collXmlConfig("PhysicalPath")
                data.LogicalPath = collXmlConfig("LogicalPath")
                data.DefaultXslt = collXmlConfig("DefaultXslt")
                data.PackageXslt = collXmlConfig("PackageXslt")
                data.PackageDisplayXslt = collXmlConfig("PackageDisplayXslt")
                data.LogicalPathComplete = collXmlConfig("LogicalPathComplete")
                data.PhysPathComplete = collXmlConfig("PhysPathComplete")
                data.DesignStyleSheet = collXmlConfig("DesignStyleSheet")
                data.FieldList = collXmlConfig("FieldList")
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (data)
    End Function

    ''' <summary>
    ''' Maps title-search hits to SearchResultData, copying id, title, language and folder id from
    ''' each row.
    ''' </summary>
    Public Function InternalContentTitleSearch(ByVal pagedata As Collection) As SearchResultData()
        Dim collData As Collection
        Dim data As SearchResultData() = Nothing
        Dim iRet As Integer = 0
        Try

            collData = EkContentRef.InternalContentTitleSearch(pagedata)
            If (collData.Count > 0) Then
                ReDim data(0 To (collData.Count - 1))
                For iRet = 1 To collData.Count
                    data(iRet - 1) = New SearchResultData
                    data(iRet - 1).ContentId = collData(iRet)("ContentID")
                    data(iRet - 1).Title = collData(iRet)("ContentTitle")
                    data(iRet - 1).Language = collData(iRet)("ContentLanguage")
                    data(iRet - 1).FolderId = collData(iRet)("FolderId")
                    ' GetValue is given Nothing as its fallback for FolderPath.
                    data(iRet - 1).FolderPath = GetValue(collData(iRet), "FolderPath", Nothing)
                Next
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (data)

    End Function

    ''' <summary>
    ''' Library search. The optional asset request lets callers narrow the search, and omitting it
    ''' still sends a request object to the content layer.
    ''' </summary>
    Public Function InternalLibrarySearch(ByVal pagedata As Collection, Optional ByVal sar As Common.SearchAssetRequest = Nothing) As SearchResultData()
        Dim collData As Collection
        Dim data As SearchResultData() = Nothing
        Dim iRet As Integer = 0
        Try

            ' A missing sar is replaced by a freshly constructed SearchAssetRequest, so
            ' InternalLibrarySearch never receives Nothing for it.
            collData = EkContentRef.InternalLibrarySearch(pagedata, If(sar Is Nothing, New Common.SearchAssetRequest, sar))
            If (collData.Count > 0) Then
                ReDim data(0 To (collData.Count - 1))
                For iRet = 1 To collData.Count
                    data(iRet - 1) = New SearchResultData
                    data(iRet - 1).LibraryId = collData(iRet)("LibID")
                    ' ContentID is read only when the row carries that key, and ContentTeaser
                    ' below is handled the same way. Rows without them leave those properties at
                    ' their defaults instead of failing on a missing key.
                    If EkFunctions.DoesKeyExist(collData(iRet), "ContentID") Then
                        data(iRet - 1).ContentId = collData(iRet)("ContentID")
                    End If
                    data(iRet - 1).Title = collData(iRet)("LibTitle")
                    data(iRet - 1).ParentId = collData(iRet)("ParentID")
                    ' Link is fetched with GetValue and a Nothing fallback, while LibID, LibTitle,
                    ' ParentID and LibTypeId are read directly.
                    data(iRet - 1).Link = GetValue(collData(iRet), "Link", Nothing)
                    data(iRet - 1).TypeId = collData(iRet)("LibTypeId")
                    If EkFunctions.DoesKeyExist(collData(iRet), "ContentTeaser") Then
                        data(iRet - 1).Teaser = collData(iRet)("ContentTeaser")
                    End If
                Next
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (data)

    End Function

    ''' <summary>
    ''' Returns comments matching the given key, comment, reference, reference type and user filters
    ''' in the requested order. All filtering and sorting happen in EkContentRef.GetAllComments.
    ''' </summary>
    Public Function GetAllComments(ByVal KeyId As Long, ByVal CommentId As Long, ByVal RefId As Long, ByVal RefType As String, ByVal UserId As Long, ByVal OrderBy As String) As CommentData()
        Dim collData As Collection
        Dim data As CommentData() = Nothing
        Dim iRet As Integer = 0
        Try
            collData = EkContentRef.GetAllComments(KeyId, CommentId, RefId, RefType, UserId, OrderBy)
            If (collData.Count > 0) Then
                ReDim data(0 To (collData.Count - 1))
                For iRet = 1 To collData.Count
                    data(iRet - 1) = New CommentData
                    ' Column keys are upper-case database-style names. Numeric ids are forced to
                    ' Long/Integer, and both dates are kept as strings rather than parsed.
                    data(iRet - 1).CommentKeyId = CLng(collData(iRet)("COMMENTKEY_ID"))
                    data(iRet - 1).CommentId = CLng(collData(iRet)("COMMENT_ID"))
                    data(iRet - 1).RefId = CLng(collData(iRet)("REF_ID"))
                    data(iRet - 1).Language = CInt(collData(iRet)("REFERENCE_LANGUAGE"))
                    data(iRet - 1).CommentText = CStr(collData(iRet)("COMMENTS_TEXT"))
                    data(iRet - 1).UserId = CLng(collData(iRet)("USER_ID"))
                    data(iRet - 1).DateModified = CStr(collData(iRet)("DATE_MODIFIED"))
                    data(iRet - 1).DateCreated = CStr(collData(iRet)("DATE_CREATED"))
                    data(iRet - 1).FirstName = CStr(collData(iRet)("FIRST_NAME"))
                    data(iRet - 1).LastName = CStr(collData(iRet)("LAST_NAME"))
                Next
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (data)

    End Function

    ''' <summary>
    ''' Translates the legacy string sort name into FolderOrderBy and delegates to GetChildFolders.
    ''' </summary>
    <Obsolete("Use new GetChildFolders with FolderOrderBy parameter.")>
    Public Function GetChildFoldersByFolderId(ByVal id As Long, Optional ByVal recursive As Boolean = False, Optional ByVal orderBy As String = "name") As FolderData()
        Dim sort As Jallavik.Cms.Common.EkEnumeration.FolderOrderBy = EkEnumeration.FolderOrderBy.Name
        ' Matching is case-insensitive. For example "SubFolderCount" lowers to "subfoldercount"
        ' and selects SubFolderCount, while an unrecognised value such as "date" falls to Case
        ' Else and keeps the default Name.
        Select Case orderBy.ToLowerInvariant()
            Case "id"
                sort = EkEnumeration.FolderOrderBy.Id
            Case "name"
                sort = EkEnumeration.FolderOrderBy.Name
            Case "subfoldercount"
                sort = EkEnumeration.FolderOrderBy.SubFolderCount
            Case Else
        End Select
        Return GetChildFolders(id, recursive, sort)
    End Function

    ''' <summary>
    ''' Thin wrapper over EkContentRef.GetChildFolders that returns its array as is.
    ''' </summary>
    Public Function GetChildFolders(ByVal id As Long, ByVal recursive As Boolean, ByVal orderBy As Common.EkEnumeration.FolderOrderBy) As FolderData()
        Dim data As FolderData()
        Try
            data = EkContentRef.GetChildFolders(id, recursive, orderBy)
        Catch ex As Exception
            ' The exception is logged first, then rethrown with a bare Throw, which keeps the
            ' original exception and its stack trace for the caller.
            EkException.LogException(ex)
            Throw
        End Try
        Return data
    End Function

    ''' <summary>
    ''' Keeps the older signature by forwarding every argument with ascending order ("asc"). The
    ''' default page size is 300 and the default page is 0.
    ''' </summary>
    Public Function GetChildContentByFolderId(ByVal Id As Long, Optional ByVal Recursive As Boolean = False, Optional ByVal OrderBy As String = "name", Optional ByVal currentPage As Integer = 0, Optional ByRef totalPages As Integer = 1, Optional ByVal pageSize As Integer = 300) As ContentData()
        Return Me.GetChildContentByFolderId(Id, Recursive, OrderBy, currentPage, totalPages, pageSize, "asc")
    End Function

    ''' <summary>
    ''' Gathers one page of viewable content in a folder. It builds a keyed parameter collection,
    ''' calls the paging query and converts each returned ContentBase into ContentData.
    ''' </summary>
    Public Function GetChildContentByFolderId(ByVal Id As Long, ByVal Recursive As Boolean, ByVal OrderBy As String, ByVal currentPage As Integer, ByRef totalPages As Integer, ByVal pageSize As Integer, ByVal OrderByDirection As String) As ContentData()
        Dim iCount As Integer

        Dim contentcol As Jallavik.Cms.Common.EkContentCol
        Dim data() As ContentData = Nothing
        Dim con As Jallavik.Cms.ContentData = New ContentData
        Dim parms As Collection
        parms = New Collection

        ' The pseudo sort "discussion" is turned into a filter plus a real sort. It adds
        ' ContentType = 1 and sorts by "title" instead, so "discussion" itself is never sent as
        ' the OrderBy value.
        If OrderBy = "discussion" Then
            parms.Add(1, "ContentType")
            OrderBy = "title"
        End If
        parms.Add(Id, "FolderID")
        parms.Add(OrderBy, "OrderBy")
        parms.Add(OrderByDirection, "OrderByDirection")
        ' The current content language is added under two keys, ContentLanguage and
        ' m_intContentLanguage. Both are sent to the content layer.
        parms.Add(MyBase.ContentLanguage, "ContentLanguage")
        parms.Add(MyBase.ContentLanguage, "m_intContentLanguage")

        Try

            ' totalPages is ByRef in this method. Any page count written by the paging call
            ' reaches the caller only if that call also takes it ByRef.
            contentcol = EkContentRef.GetAllViewableChildContentInfoV5_0(parms, currentPage, pageSize, totalPages)
            ' A Nothing or empty result leaves data as Nothing.
            If Not (IsNothing(contentcol)) AndAlso (contentcol.Count > 0) Then
                ReDim data(contentcol.Count - 1)
                ' This collection is indexed from 0, unlike the keyed Collections above, so iCount
                ' maps straight onto data(iCount).
                For iCount = 0 To contentcol.Count - 1
                    Dim cd As ContentBase = CType(contentcol(iCount), ContentBase)
                    Dim info As New ContentData
                    ' Only the XML configuration id (XMLCollectionID) is copied into this
                    ' XmlConfigData. Its other fields stay at their defaults.
                    Dim xml As New XmlConfigData
                    info.Comment = cd.Comment
                    info.DisplayDateCreated = cd.DisplayDateCreated
                    info.DisplayLastEditDate = cd.DisplayDateModified
                    info.DisplayGoLive = cd.DisplayGoLiveDate
                    info.DisplayEndDate = cd.DisplayEndDate
                    info.EditorFirstName = cd.LastEditorFname
                    info.EditorLastName = cd.LastEditorLname
                    info.Html = cd.Html
                    info.Id = cd.Id
                    info.LanguageId = cd.Language
                    info.Status = cd.ContentStatus
                    info.Teaser = cd.Teaser
                    info.Title = cd.Title
                    info.Type = cd.ContentType
                    info.AssetData = cd.AssetInfo
                    info.SubType = cd.ContentSubType
                    info.UserId = cd.UserId
                    info.Image = cd.Image
                    info.ImageThumbnail = cd.ImageThumbnail
                    info.Quicklink = cd.QuickLink
                    xml.Id = cd.XMLCollectionID
                    info.XmlConfiguration = xml
                    info.IsPublished = cd.IsPublished
                    data(iCount) = info
                Next
            End If
        Catch ex As Exception
            ' Any failure is replaced by a new System.Exception. Its message joins the original
            ' message, source and stack trace, followed by a bracketed method tag.
            Throw (New System.Exception(("" & ex.Message & " " & ex.Source & " " & ex.StackTrace & "") + "[ContentAPI->GetAllChildFoldersByFolderId]"))
        End Try
        Return (data)
    End Function

End Class
