' These are data-access methods for content, menus, folders, metadata and templates. Most of them
' create a fresh DataIO.EkContentRW built from the shared m_RequestInfo and hand its result back.
' Exceptions are routed through EkException.ThrowException, except in GetContentTemplateLink,
' which rethrows only the message. ContentColtoDS turns a raw content Collection into a
' ContentBase. It blanks unpublished bodies, reloads edit or show versions according to status,
' go-live and permission checks, and gates private content on the caller. The LoadContent
' overloads fill in default arguments and forward to a fuller overload.
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO

#Region "EkContent"
Partial Public Class EkContent
    Implements DataIO.IPermission
#Region "Members"

#End Region
#Region "Localization Menus"
    '----------Localized Menu
    Public Function GetTranslatedLangsForMenuID(ByVal inMenuID As Object, ByRef ErrorString As Object) As Collection
        ' Holds the menu's translated languages as returned by the data layer; the ErrorString
        ' argument plays no part in the lookup.
        Dim ContentLanguageCollection As Collection = Nothing

        Try
            ContentLanguageCollection = (New DataIO.EkContentRW(m_RequestInfo)).GetTranslatedLangsForMenuID(inMenuID)
        Catch ex As Exception
            ' Failures from the data layer are passed to EkException.ThrowException rather than
            ' rethrown directly.
            EkException.ThrowException(ex)
        Finally

        End Try

        Return ContentLanguageCollection
    End Function
    ''' <summary>
    ''' Counterpart of GetTranslatedLangsForMenuID that asks the data layer for the languages this
    ''' menu has not yet been translated into.
    ''' </summary>
    Public Function GetNonTranslatedLangsForMenuID(ByVal inMenuID As Object, ByRef ErrorString As Object) As Collection
        Dim ContentLanguageCollection As Collection = Nothing

        Try
            ContentLanguageCollection = (New DataIO.EkContentRW(m_RequestInfo)).GetNonTranslatedLangsForMenuID(inMenuID)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try

        Return ContentLanguageCollection
    End Function
#End Region

    ''' <summary>
    ''' Builds a link to a content item through its folder's template, for example a template
    ''' "page.aspx" and contId 42 give the site-path form of "page.aspx?id=42".
    ''' </summary>
    Public Function GetContentTemplateLink(ByVal contId As Long, ByVal folderID As Long) As String
        Dim siteTemplate As TemplateData = Nothing
        Dim returnUrl As String
        Dim separator As String

        Try
            ' A folder with no template gives Nothing here, so reading FileName fails and lands in
            ' the Catch below.
            siteTemplate = (New EkContentRW(m_RequestInfo)).GetTemplateByFolderId(folderID)
            returnUrl = AppendSitePathToFile(siteTemplate.FileName)

            ' If the template file already carries a query string, for example "page.aspx?mode=1",
            ' the id is appended with "&" instead, giving "page.aspx?mode=1&id=42".
            If (InStr(returnUrl, "?") > 0) Then
                separator = "&"
            Else
                separator = "?"
            End If
            returnUrl = returnUrl & separator & "id=" & contId
        Catch ex As Exception
            ' Only the message is kept in the new exception, so the original exception type and
            ' stack trace are lost to callers.
            Throw (New Exception(ex.Message))
        Finally
            siteTemplate = Nothing
        End Try

        Return returnUrl
    End Function

    <Obsolete("Use new GetChildFolders with FolderOrderBy parameter.")>
    Public Function GetAllChildFoldersByFolderId(ByVal Id As Long, Optional ByVal Recursive As Boolean = False, Optional ByVal OrderBy As String = "Name") As FolderData()
        Dim folderData As Jallavik.Cms.FolderData() = Nothing

        ' Name is the default, so an OrderBy string that matches none of the cases below sorts by
        ' name.
        Dim orderByInput As EkEnumeration.FolderOrderBy = EkEnumeration.FolderOrderBy.Name

        Try

            ' The match ignores case, so "ID", "Id" and "id" all select FolderOrderBy.Id. A
            ' Nothing OrderBy throws here and goes to the Catch.
            Select Case OrderBy.ToLowerInvariant()
                Case "id"
                    orderByInput = EkEnumeration.FolderOrderBy.Id
                Case "name"
                    orderByInput = EkEnumeration.FolderOrderBy.Name
                Case "subfoldercount"
                    orderByInput = EkEnumeration.FolderOrderBy.SubfolderCount
            End Select

            folderData = (New DataIO.EkContentRW(m_RequestInfo)).GetChildFolders(Id, Recursive, orderByInput)

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return folderData
    End Function

    ''' <summary>
    ''' Typed replacement for GetAllChildFoldersByFolderId that passes the enum straight to the data
    ''' layer.
    ''' </summary>
    Public Function GetChildFolders(ByVal Id As Long, ByVal Recursive As Boolean, ByVal OrderBy As EkEnumeration.FolderOrderBy) As FolderData()
        Dim folderData As Jallavik.Cms.FolderData() = Nothing

        Try
            folderData = (New DataIO.EkContentRW(m_RequestInfo)).GetChildFolders(Id, Recursive, OrderBy)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return folderData

    End Function

    ''' <summary>
    ''' With preview set, the metadata comes from the edit version of the content. Otherwise it
    ''' comes from the shown version.
    ''' </summary>
    Public Function GetContentMetadataList(Contentid As Long, Optional preview As Boolean = False) As Collection
        Dim result As New Collection
        Dim dao As DataIO.EkContentRW
        Try
            dao = New DataIO.EkContentRW(m_RequestInfo)
            If preview Then
                result = dao.GetEditMetadata(Contentid)
            Else
                result = dao.GetContentMetadata(Contentid)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Flattens the shown metadata into a Hashtable keyed by MetaTypeName, with MetaText as the
    ''' value.
    ''' </summary>
    Public Function GetContentMetadata(ByVal ContentId As Long) As Hashtable
        Dim _metaTypes As New Hashtable
        Dim tempList As Collection
        Dim metaItem As Collection

        Try
            tempList = GetContentMetadataList(ContentId)
            If tempList IsNot Nothing AndAlso tempList.Count > 0 Then
                For Each metaItem In tempList
                    ' Hashtable.Add throws on a repeated or Nothing MetaTypeName. That exception
                    ' goes to EkException.ThrowException, so a single duplicate fails the whole
                    ' call.
                    Call _metaTypes.Add(metaItem("MetaTypeName"), metaItem("MetaText"))
                Next
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try
        Return _metaTypes
    End Function

    ''' <summary>
    ''' Hands the template collection to the data layer unchanged. The return value is not assigned,
    ''' so the Boolean comes back as its default.
    ''' </summary>
    Public Function LinkTemplateToFolderv2_0(ByVal TemplateInfo As Collection) As Boolean
        Try
            Call (New DataIO.EkContentRW(m_RequestInfo)).LinkTemplateToFolderv2_0(TemplateInfo)

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' cCont is a reference, so the Remove and Add calls below change the caller's Collection until
    ''' cCont is replaced by a reload.
    ''' </summary>
    Public Function ContentColtoDS(ByVal cCont As Collection, ByVal Preview As Boolean) As ContentBase
        Dim result As New ContentBase
        Dim PrivateContent As Boolean = False
        Dim IsOk As Boolean
        Dim ContentState As Long
        Dim err_string As String = ""
        Dim TempId As Long
        Dim TempUserId As Long
        Dim XmlconfigPaths As Collection
        Dim xmlConfig As Collection
        Dim PhysPathComp As Collection
        Dim LogicalPathComp As Collection

        TempUserId = m_RequestInfo.CallerId
        ContentState = 0
        IsOk = False
        ' An empty collection leaves IsOk false, and the method falls through to the blank
        ' ContentBase at the end.
        If cCont.Count > 0 Then
            IsOk = True
        End If

        Try
            Dim m_rw As New EkContentRW(m_RequestInfo)

            If IsOk Then
                TempId = cCont("ContentID")
                ' VB Collection items cannot be overwritten in place, so each key is removed and
                ' re-added. For published-only views of unpublished content, this blanks the body
                ' and shows a placeholder title. Remove throws if any of these keys is absent.
                If cCont("Published") = False And Preview = False Then
                    cCont.Remove("ContentHtml")
                    cCont.Remove("ContentTeaser")
                    cCont.Remove("ContentTitle")
                    cCont.Remove("XmlConfiguration")
                    cCont.Add("", "ContentHtml")
                    cCont.Add("", "ContentTeaser")
                    cCont.Add("Content to be Published", "ContentTitle")
                    cCont.Add(New Collection, "XmlConfiguration")
                End If

                ' Status "P" that is unpublished with a future GoLive gets the same blanking but a
                ' "Pending Published" title. For a non-preview call this overrides the title set
                ' just above.
                If ((cCont("ContentStatus") = "P") And cCont("Published") = False And cCont("GoLive") > Date.UtcNow) Then
                    cCont.Remove("ContentHtml")
                    cCont.Remove("ContentTeaser")
                    cCont.Remove("ContentTitle")
                    cCont.Remove("XmlConfiguration")
                    cCont.Add("", "ContentHtml")
                    cCont.Add("", "ContentTeaser")
                    cCont.Add("Pending Published", "ContentTitle")
                    cCont.Add(New Collection, "XmlConfiguration")
                End If

            End If
            If IsOk Then
                ' Preview of content whose status is neither "A" nor "D": a non-member with
                ' ReadOnly rights gets the edit version reloaded and ContentState 2. A non-member
                ' without those rights gets ContentState 1. Members keep ContentState 0.
                If (((CStr(cCont("ContentStatus")) = "A" Or CStr(cCont("ContentStatus")) = "D") = False) And Preview = True) Then
                    Dim member As Boolean = IsUserInMembership()
                    If err_string.Length > 0 Then
                        Throw New Exception(err_string)
                    End If
                    If (member = False) Then
                        If IsAllowed(TempId, 0, "content", "ReadOnly", 0) Then
                            If err_string.Length > 0 Then
                                Throw New Exception(err_string)
                            End If
                            IsOk = False
                            cCont = m_rw.GetContentToEdit(TempId)
                            If cCont.Count > 0 Then
                                IsOk = True
                            End If
                            ContentState = 2
                        Else
                            ContentState = 1
                        End If
                    End If
                End If
                If IsOk Then
                    ' A nonzero result from pCheckGoLive means the shown version must be reloaded
                    ' before the checks below.
                    Dim state As Boolean = pCheckGoLive(CStr(cCont("ContentStatus")), TempId, cCont("GoLive")) <> 0
                    If err_string.Length > 0 Then
                        Throw New Exception(err_string)
                    End If
                    If state Then
                        cCont = m_rw.GetContentToShow(TempId)
                    End If
                    ' A reload can come back empty, which drops the item.
                    IsOk = cCont.Count > 0
                    If IsOk Then
                        ' pCheckEndDate_action returning True means the item is past its end-date
                        ' handling and must not be returned.
                        If pCheckEndDate_action(cCont, False) Then
                            IsOk = False
                        End If
                    End If
                End If

                If Len(err_string) Then
                    IsOk = False
                End If
            End If
            If IsOk Then
                ' Private content is shown only to a caller with a nonzero CallerId. ContentState
                ' 2 passes because ReadOnly was already confirmed. ContentState 0 checks ReadOnly
                ' now. ContentState 1 is always refused.
                If cCont("PrivateContent") = True Then
                    IsOk = False
                    PrivateContent = True
                    If Not ((TempUserId = 0) Or (CStr(TempUserId) = "")) Then
                        If ContentState = 2 Then
                            IsOk = True
                        ElseIf ContentState = 0 Then
                            If IsAllowed(TempId, 0, "content", "ReadOnly", 0) Then
                                If err_string.Length > 0 Then
                                    Throw New Exception(err_string)
                                End If
                                IsOk = True
                            End If
                        End If
                    End If
                End If
            End If
            If IsOk Then
                result.Id = TempId
                result.Html = cCont("ContentHtml")
                result.Teaser = cCont("ContentTeaser")
                result.Title = cCont("ContentTitle")
                result.Language = cCont("ContentLanguage")
                result.FolderId = cCont("FolderID")
                result.ContentType = cCont("ContentType")
                result.ContentStatus = cCont("ContentStatus")
                ' An empty EndDate string maps to DateTime.MinValue, meaning no end date. GoLive
                ' is treated the same way below.
                If cCont("EndDate") = "" Then
                    result.EndDate = DateTime.MinValue
                Else
                    result.EndDate = cCont("EndDate")
                End If
                result.EndDateAction = cCont("EndDateAction")
                result.DisplayEndDate = cCont("DisplayEndDate")
                If cCont("GoLive") = "" Then
                    result.GoLiveDate = DateTime.MinValue
                Else
                    result.GoLiveDate = cCont("GoLive")
                End If
                ' StartDate and DisplayStartDate mirror the go-live values rather than coming from
                ' separate keys.
                result.StartDate = result.GoLiveDate
                result.DisplayGoLiveDate = cCont("DisplayGolive")
                result.DisplayStartDate = result.DisplayGoLiveDate
                result.DateModified = cCont("DateModified")
                result.DisplayDateModified = cCont("DisplayDateModified")
                result.DateCreated = cCont("DateCreated")
                result.DisplayDateCreated = cCont("DisplayDateCreated")
                result.LastEditorFname = cCont("EditorFname")
                result.LastEditorLname = cCont("EditorLname")
                result.UserId = cCont("UserID")
                result.Comment = cCont("Comment")
                ' Image keys are optional in the collection, so the image fields are set only when
                ' the key exists.
                If EkFunctions.DoesKeyExist(cCont, "Image") Then
                    result.Image = cCont("Image")
                    result.ImageThumbnail = cCont("ImageThumbnail")
                End If
                result.IsPrivate = PrivateContent

                ' The configuration needs at least one entry. pCompleteXmlPaths is expected to add
                ' PhysPathComplete and LogicalPathComplete collections, which are read below.
                If EkFunctions.DoesKeyExist(cCont, "XmlConfiguration") AndAlso cCont("XmlConfiguration").Count Then
                    XmlconfigPaths = cCont("XmlConfiguration")
                    Me.pCompleteXmlPaths(XmlconfigPaths)

                    If err_string.Length > 0 Then
                        Throw New Exception(err_string)
                    End If

                    xmlConfig = cCont("XmlConfiguration")
                    PhysPathComp = xmlConfig("PhysPathComplete")
                    LogicalPathComp = xmlConfig("LogicalPathComplete")

                    ' For each of the five XSLT slots, the physical path wins when it is
                    ' non-empty. Otherwise the logical path is used, for example an empty Xslt1
                    ' physical path with a logical "x.xsl" gives "x.xsl".
                    If Len(PhysPathComp("Xslt1")) Then
                        result.Xslt1 = PhysPathComp("Xslt1")
                    Else
                        result.Xslt1 = LogicalPathComp("Xslt1")
                    End If

                    If Len(PhysPathComp("Xslt2")) Then
                        result.Xslt2 = PhysPathComp("Xslt2")
                    Else
                        result.Xslt2 = LogicalPathComp("Xslt2")
                    End If

                    If Len(PhysPathComp("Xslt3")) Then
                        result.Xslt3 = PhysPathComp("Xslt3")
                    Else
                        result.Xslt3 = LogicalPathComp("Xslt3")
                    End If

                    If Len(PhysPathComp("Xslt4")) Then
                        result.Xslt4 = PhysPathComp("Xslt4")
                    Else
                        result.Xslt4 = LogicalPathComp("Xslt4")
                    End If

                    If Len(PhysPathComp("Xslt5")) Then
                        result.Xslt5 = PhysPathComp("Xslt5")
                    Else
                        result.Xslt5 = LogicalPathComp("Xslt5")
                    End If
                    result.DefaultXslt = xmlConfig("DefaultXslt")
                    result.PackageDisplayXslt = xmlConfig("PackageDisplayXslt")
                    result.FieldList = xmlConfig("FieldList")
                Else
                    ' Without XML configuration, all XSLT paths are empty and DefaultXslt falls
                    ' back to 1, the same defaults used for the blank result.
                    result.Xslt1 = ""
                    result.Xslt2 = ""
                    result.Xslt3 = ""
                    result.Xslt4 = ""
                    result.Xslt5 = ""
                    result.PackageDisplayXslt = ""
                    result.DefaultXslt = 1
                    result.FieldList = ""
                End If
                ' The configuration is removed from the collection after use. When no reload
                ' happened, this also removes it from the caller's collection.
                If EkFunctions.DoesKeyExist(cCont, "XmlConfiguration") Then
                    cCont.Remove("XmlConfiguration")
                End If
            Else
                ' Any rejection, whether empty input, failed permission, expired content or
                ' private content, yields a blank ContentBase with Id 0. IsPrivate tells a caller
                ' whether privacy was the cause.
                cCont = New Collection
                result = New ContentBase
                result.Id = 0
                result.Language = 0
                result.Html = ""
                result.Teaser = ""
                result.Title = ""
                result.FolderId = 0
                result.ContentType = EkEnumeration.CMSContentType.Content
                result.Xslt1 = ""
                result.Xslt2 = ""
                result.Xslt3 = ""
                result.Xslt4 = ""
                result.Xslt5 = ""
                result.PackageDisplayXslt = ""
                result.DefaultXslt = 1
                result.FieldList = ""
                result.ContentStatus = ""
                result.EndDateAction = EkEnumeration.CMSEndDateAction.Archive_Display
                result.DisplayEndDate = ""
                result.DisplayGoLiveDate = ""
                result.DisplayDateModified = ""
                result.DisplayDateCreated = ""
                result.LastEditorFname = ""
                result.LastEditorLname = ""
                result.Comment = ""
                result.IsPrivate = PrivateContent
            End If
        Catch ex As Exception
            ' Rethrowing with Throw (ex) resets the stack trace to this method.
            Throw (ex)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Convenience overload that loads the standard Content subtype.
    ''' </summary>
    Public Function LoadContent(ByVal ID As Long, ByVal Preview As Boolean) As ContentBase
        Return Me.LoadContent(ID, Preview, Jallavik.Cms.Common.EkEnumeration.CMSContentSubtype.Content)
    End Function

    Public Function LoadContent(ByVal ID As Long, ByVal Preview As Boolean, ByVal subType As EkEnumeration.CMSContentSubtype) As ContentBase
        ' Forwards with False as the fourth argument, so the two shorter overloads share a single
        ' implementation.
        Return Me.LoadContent(ID, Preview, subType, False)
    End Function

End Class
#End Region
