' Folder-level reads and writes for the content class: listing the viewable children of a folder,
' reading folder info with its stylesheet, XML paths and path, looking up folder type, template,
' preapproval data and stylesheet, and saving folder properties and taxonomies. Almost every
' method builds a DataIO.EkContentRW from the shared m_RequestInfo and exchanges VB Collections
' keyed by string names with it, so key spelling is the contract between layers. Reads are gated
' by IsAllowed checks on the folder, and child listings also check each item that is not
' inherited. The two listing methods save the request's ContentLanguage before calling the reader
' and write it back afterwards. Writes first assemble a complete keyed Collection and then make
' one properties-update call.
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Library


Partial Public Class EkContent

#Region "Member Variables"

#End Region


#Region "API"
    ''' <summary>
    ''' Casts the loosely typed argument to a Collection (any other object raises
    ''' InvalidCastException) and lists archived forms through the v4_7 listing; a ContentType key
    ''' inside the collection still overrides this default.
    ''' </summary>
    <Obsolete("Use GetAllViewChildArchiveFormsInfov5_0")>
    Public Function GetAllViewChildArchiveFormsInfoV4_7(ByVal contentObj As Object) As EkContentCol
        Return Me.GetAllViewableChildInfov4_7(CType(contentObj, Collection), Common.EkEnumeration.CMSContentType.ArchiveForm)
    End Function
    ''' <summary>
    ''' Same cast and delegation as above, with ArchiveContent as the default type for the v4_7
    ''' listing.
    ''' </summary>
    <Obsolete("Use GetAllViewArchiveContentInfov5_0 or GetContentList()")>
    Public Function GetAllViewArchiveContentInfov4_7(ByVal contentObj As Object) As EkContentCol
        Return Me.GetAllViewableChildInfov4_7(CType(contentObj, Collection), Common.EkEnumeration.CMSContentType.ArchiveContent)
    End Function
    '
    <Obsolete("Use GetAllViewableChildContentInfov5_0 or GetContentList()")>
    Public Function GetAllViewableChildContentInfoV4_7(ByVal ContentObj As Collection) As EkContentCol
        Return Me.GetAllViewableChildInfov4_7(ContentObj, Common.EkEnumeration.CMSContentType.Content)
    End Function
    '
    <Obsolete("Use GetAllViewableChildFormsInfov5_0 or GetContentList()")>
    Public Function GetAllViewableChildFormsInfoV4_7(ByVal ContentObj As Collection) As EkContentCol
        Return Me.GetAllViewableChildInfov4_7(ContentObj, Common.EkEnumeration.CMSContentType.Forms)
    End Function
    '
    <Obsolete("Use GetAllViewableChildInfov5_0 or GetContentList()")>
    Public Function GetAllViewableChildInfov4_7(ByVal ContentObj As Collection, Optional ByVal ContentType As EkEnumeration.CMSContentType = EkEnumeration.CMSContentType.Content, Optional ByVal currentPage As Integer = 1, Optional ByRef totalPages As Integer = 50) As EkContentCol
        ' Reads FolderID and OrderBy from the collection; a missing key fails at the Collection
        ' indexer and the exception goes to EkException.ThrowException. After the folder read
        ' check, the reader returns one page, each item gets a QuickLink built from the folder
        ' template, and only items the caller may read are kept. totalPages is passed ByRef to the
        ' reader, so the caller sees whatever the reader sets; its default of 50 is only the value
        ' sent when the caller omits it.
        Dim tmpEnumerator As System.Collections.IEnumerator
        Dim tmpContentList, returnContentCol As EkContentCol
        Dim db_reader As DataIO.EkContentRW
        Dim folderid As Long
        Dim orderBy As String
        Dim contentType_int As Integer
        Dim contentlanguage As Long
        Dim isContentType As Boolean = False
        Dim result As EkContentCol
        Dim tmpCnt As ContentBase
        Dim FolderTemplate As String = ""
        ' The query separator depends on the template: "page.aspx" gives "page.aspx?id=42", while
        ' "page.aspx?x=1" switches Delim to "&" and gives "page.aspx?x=1&id=42".
        Dim Delim As String = "?"

        ' Preset to Nothing so any path that reaches the final Return without the success
        ' assignment returns Nothing.
        returnContentCol = Nothing

        Try
            contentType_int = ContentType ' set default 
            'parse contentobject
            folderid = ContentObj("FolderID")
            orderBy = ContentObj("OrderBy")
            '
            If EkFunctions.DoesKeyExist(ContentObj, "ContentType") Then
                contentType_int = ContentObj("ContentType") ' overrides content
                isContentType = True
            Else
                contentType_int = ContentType
                isContentType = False
            End If
            '
            db_reader = New EkContentRW(Me.m_RequestInfo)
            ' The current request language is saved here and written back after the listing; that
            ' write-back sits inside the Try, so it runs only when the listing completes.
            contentlanguage = CType(Me.m_RequestInfo.ContentLanguage, Long)
            result = New EkContentCol
            '
            If (IsAllowed(folderid, 0, "folder", "ReadOnly", 0)) Then
                'If we can't see the directory, we can't see the content in it, so don't bother checking.
                tmpContentList = db_reader.GetAllChildContentInfov4_7(folderid, orderBy, contentType_int, isContentType, currentPage, totalPages)
                ' An empty page skips the template lookup and returns an empty collection.
                If tmpContentList.Count <> 0 Then
                    '
                    FolderTemplate = (Me.GetTemplateByFolderID(folderid)).FileName
                    If (FolderTemplate.IndexOf("?") <> -1) Then
                        Delim = "&"
                    End If
                    '
                    tmpEnumerator = tmpContentList.GetEnumerator()
                    Do While (tmpEnumerator.MoveNext())
                        tmpCnt = CType(tmpEnumerator.Current, ContentBase)
                        ' With no folder template, QuickLink is left as the reader supplied it.
                        If (FolderTemplate <> "") Then
                            ' Forms and archived forms link with ekfrm=<id>; non-asset types and
                            ' MediaImage link with id=<id>; every other asset type keeps the
                            ' QuickLink it came with.
                            If (tmpCnt.ContentType = Common.EkEnumeration.CMSContentType.Forms OrElse tmpCnt.ContentType = Common.EkEnumeration.CMSContentType.ArchiveForm) Then
                                tmpCnt.QuickLink = FolderTemplate & Delim & CStr((("ekfrm=" & tmpCnt.Id)))
                            ElseIf (Common.EkConstants.IsAssetContentType(CType(tmpCnt.ContentType, Long), True) = False OrElse tmpCnt.ContentType = Common.EkEnumeration.CMSContentType.MediaImage) Then
                                tmpCnt.QuickLink = FolderTemplate & Delim & CStr(("id=" & tmpCnt.Id))
                            End If
                        End If
                        ' Inherited items rely on the folder check already passed, while the rest
                        ' need their own ReadOnly check, so the result can hold fewer items than
                        ' the page the reader returned.
                        If (tmpCnt.IsInherited = False) Then ' this content is not inherited. It must check permissions.
                            If (IsAllowed(tmpCnt.Id, 0, "content", "ReadOnly", 0)) Then
                                result.Add(tmpCnt)
                            End If
                        Else
                            result.Add(tmpCnt)
                        End If
                    Loop
                End If
            Else
                ' Without folder read rights the caller gets an empty collection, not Nothing, and
                ' the reader is never called, so totalPages keeps the value passed in.
                result = New EkContentCol
            End If
            '
            Me.m_RequestInfo.ContentLanguage = contentlanguage
            returnContentCol = result
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' EXCEPTION SAFE
            tmpContentList = Nothing
            db_reader = Nothing
        End Try

        ' Returns the filtered list, an empty list when the folder is not readable, or Nothing if
        ' the Try did not reach its final assignment.
        Return returnContentCol
    End Function

    ''' <summary>
    ''' Passes subtype -1 so that GetAllViewableChildInfov5_0 lets a ContentSubType key in the
    ''' collection decide the subtype.
    ''' </summary>
    Public Function GetAllViewChildArchiveFormsInfoV5_0(ByVal contentObj As Object, ByVal currentPage As Integer, ByVal pageSize As Integer, ByRef totalPages As Integer) As EkContentCol
        Return Me.GetAllViewableChildInfov5_0(CType(contentObj, Collection), currentPage, pageSize, totalPages, Common.EkEnumeration.CMSContentType.ArchiveForm, CType(-1, Common.EkEnumeration.CMSContentSubtype))
    End Function


    ''' <summary>
    ''' Archive-content variant; ArchiveContent as the type parameter sends the listing to the
    ''' archive reader.
    ''' </summary>
    Public Function GetAllViewArchiveContentInfov5_0(ByVal contentObj As Object, ByVal currentPage As Integer, ByVal pageSize As Integer, ByRef totalPages As Integer) As EkContentCol
        Return Me.GetAllViewableChildInfov5_0(CType(contentObj, Collection), currentPage, pageSize, totalPages, Common.EkEnumeration.CMSContentType.ArchiveContent, CType(-1, Common.EkEnumeration.CMSContentSubtype))
    End Function

    '
    Public Function GetAllViewableChildContentInfoV5_0(ByVal ContentObj As Collection, currentPage As Integer, pageSize As Integer, ByRef totalPages As Integer) As EkContentCol
        ' Lists ordinary content with subtype left to the collection; paging values go straight
        ' through.
        Dim result as EkContentCol = Me.GetAllViewableChildInfov5_0(ContentObj, currentPage, pageSize, totalPages, Common.EkEnumeration.CMSContentType.Content, CType(-1, Common.EkEnumeration.CMSContentSubtype))
        Return result
    End Function
    '
    Public Function GetAllViewableChildFormsInfoV5_0(ByVal ContentObj As Collection, currentPage As Integer, pageSize As Integer, ByRef totalPages As Integer) As EkContentCol
        ' Lists forms with subtype left to the collection; paging values go straight through.
        Dim result as EkContentCol = Me.GetAllViewableChildInfov5_0(ContentObj, currentPage, pageSize, totalPages, Common.EkEnumeration.CMSContentType.Forms, CType(-1, Common.EkEnumeration.CMSContentSubtype))
        Return result
    End Function
    '
    Public Function GetAllViewableChildInfov5_0(ByVal ContentObj As Collection, currentPage As Integer, pageSize As Integer, ByRef totalPages As Integer, Optional ByVal ContentType As EkEnumeration.CMSContentType = EkEnumeration.CMSContentType.Content, Optional ByVal SubType As EkEnumeration.CMSContentSubtype = -1, Optional ByVal IncludePrimaryAlias As Boolean = True) As EkContentCol
        ' Like the v4_7 listing but with explicit page size, optional OrderByDirection,
        ' ContentSubType and ContentLanguage keys, a separate archive reader, and no QuickLink
        ' building. The permission filtering and the language save and restore work the same way.
        Dim tmpContentList, returnContentCol As EkContentCol
        Dim db_reader As EkContentRW
        Dim folderid As Long
        Dim orderBy As String
        Dim orderByDirection As String = ""
        Dim contentType_int As Integer
        Dim contentlanguage As Long
        Dim isContentType As Boolean = False
        Dim cnt As Integer
        Dim result As EkContentCol

        returnContentCol = Nothing

        Try
            contentType_int = ContentType ' set default
            'parse contentobject
            folderid = ContentObj("FolderID")
            orderBy = ContentObj("OrderBy")
            If EkFunctions.DoesKeyExist(ContentObj, "OrderByDirection") Then
                orderByDirection = ContentObj("OrderByDirection")
            End If
            If EkFunctions.DoesKeyExist(ContentObj, "ContentType") Then
                contentType_int = ContentObj("ContentType") ' overrides content
                isContentType = True
            Else
                contentType_int = ContentType
                isContentType = False
            End If
            ' The collection's ContentSubType applies only when the caller left SubType at -1; an
            ' explicit subtype such as 2 is kept even if the collection holds another.
            If EkFunctions.DoesKeyExist(ContentObj, "ContentSubType") AndAlso CType(SubType, Integer) = -1 Then
                SubType = ContentObj("ContentSubType") ' overrides SubType
            End If
            ' The collection's ContentLanguage goes to the regular reader in cnt; when the key is
            ' absent, cnt stays at its Integer default of 0.
            If EkFunctions.DoesKeyExist(ContentObj, "ContentLanguage") Then
                cnt = ContentObj("ContentLanguage")
            End If
            db_reader = New EkContentRW(Me.m_RequestInfo)
            contentlanguage = CType(Me.m_RequestInfo.ContentLanguage, Long)
            result = New EkContentCol
            '
            If (IsAllowed(folderid, 0, "folder", "ReadOnly", 0)) Then
                'If we can't see the directory, we can't see the content in it, so don't bother checking.
                If ContentType <> Common.EkEnumeration.CMSContentType.ArchiveContent Then

                    ' Only the regular reader receives the language and IncludePrimaryAlias; the
                    ' archive reader takes orderByDirection as its last argument and gets neither.
                    tmpContentList = db_reader.GetAllChildContentInfov5_0(folderid, orderBy, orderByDirection, currentPage, pageSize, totalPages, contentType_int, isContentType, SubType, cnt, IncludePrimaryAlias)
                Else
                    tmpContentList = db_reader.GetAllChildArchiveContentInfov5_0(folderid, orderBy, currentPage, pageSize, totalPages, contentType_int, isContentType, SubType, orderByDirection)
                End If
                If tmpContentList.Count <> 0 Then
                    For Each contentObject As ContentBase In tmpContentList
                        ' Same rule as v4_7: inherited items pass on the folder check, others need
                        ' their own ReadOnly right, so the page can come back shorter.
                        If (contentObject.IsInherited = False) Then ' this content is not inherited. It must check permissions.
                            If (IsAllowed(contentObject.Id, 0, "content", "ReadOnly", 0)) Then
                                result.Add(contentObject)
                            End If
                        Else
                            result.Add(contentObject)
                        End If


                    Next
                End If
            Else
                ' An unreadable folder yields an empty collection, and totalPages is left as
                ' passed in.
                result = New EkContentCol
            End If
            '
            Me.m_RequestInfo.ContentLanguage = contentlanguage
            returnContentCol = result
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' EXCEPTION SAFE
            tmpContentList = Nothing
            db_reader = Nothing
        End Try

        Return returnContentCol
    End Function
    '
    Public Function GetFolderInfoWithPath(ByVal folderID As Long) As Collection
        ' Makes no IsAllowed call of its own. It fills an empty StyleSheet from the folder-based
        ' lookup and flags StyleSheetInherited as 1, otherwise 0, then completes the XML
        ' configuration paths and appends the folder's Path.
        Dim reader As DataIO.EkContentRW
        Dim returnCol As Collection
        Dim result As Collection = Nothing
        Dim tmpStylesheet As Collection
        returnCol = Nothing


        Try
            reader = New DataIO.EkContentRW(Me.m_RequestInfo)
            result = reader.GetFolderInfov2_0(folderID, True, False, True)
            'completes the xml paths
            If (EkFunctions.DoesKeyExist(result, "StyleSheet")) Then
                ' An empty StyleSheet means the folder has none of its own, so the value comes
                ' from GetStyleSheetByFolderId and StyleSheetInherited becomes 1; a non-empty one
                ' is kept and flagged 0.
                If (CType(result("StyleSheet"), String).Length = 0) Then
                    'calculates stylesheet on base folder
                    tmpStylesheet = New Collection
                    tmpStylesheet.Add(reader.GetStyleSheetByFolderId(folderID), "StyleSheet")
                    If (EkFunctions.DoesKeyExist(tmpStylesheet, "StyleSheet")) Then
                        ' Collection keys cannot be reassigned, so the old entry is removed before
                        ' the looked-up value is added under the same key.
                        result.Remove("StyleSheet")
                        result.Add(CType(tmpStylesheet("StyleSheet"), String), "StyleSheet")
                    End If
                    ' Collection.Add raises an error on a duplicate key, so this relies on the
                    ' reader's collection not already holding StyleSheetInherited.
                    result.Add(CType(1, Long), "StyleSheetInherited")
                Else
                    result.Add(CType(0, Long), "StyleSheetInherited")
                End If
            Else
                result.Add(CType(0, Long), "StyleSheetInherited")
            End If
            ' The nested XmlConfiguration collection is handed over by reference, so whatever
            ' pCompleteXmlPaths changes in it shows up in the returned result.
            If (EkFunctions.DoesKeyExist(result, "XmlConfiguration")) Then
                Dim xmlPaths As Collection
                xmlPaths = CType(result("XmlConfiguration"), Collection)
                Me.pCompleteXmlPaths(xmlPaths)
            End If
            ' Path is added last under a new key; a Path key already present in the reader's
            ' result would make this Add fail.
            result.Add(GetFolderPath(folderID), "Path")
            returnCol = result
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' Exception safe
            reader = Nothing
            ' Clearing result does not affect the return value, because returnCol already holds
            ' the same reference.
            result = Nothing
            tmpStylesheet = Nothing
        End Try

        Return returnCol
    End Function

    '
    Public Function GetFolderType(ByVal folderId As Long) As Common.EkEnumeration.FolderType
        ' Folder 0 is answered as Root without touching the data layer; any other id is asked of
        ' the reader. Errors are logged and rethrown with Throw, which keeps the original stack
        ' trace.
        Try
            If (folderId = 0) Then
                Return Common.EkEnumeration.FolderType.Root
            Else
                Return (New DataIO.EkContentRW(Me.m_RequestInfo).GetFolderType(folderId))
            End If
        Catch ex As Exception
            EkException.LogException(ex)
            Throw
        Finally
        End Try

    End Function
    '
    Public Function GetFolderInfov2_0(ByVal folderID As Long) As Collection
        ' Overload that asks for neither taxonomy nor flags.
        Return GetFolderInfov2_0(folderID, False, False)
    End Function
    Public Function GetFolderInfov2_0(ByVal folderID As Long, ByVal GetTaxonomy As Boolean) As Collection
        ' Overload that asks for taxonomy only, with flags off.
        Return GetFolderInfov2_0(folderID, GetTaxonomy, False)
    End Function
    Public Function GetFolderInfov2_0(ByVal folderID As Long, ByVal GetTaxonomy As Boolean, ByVal GetFlags As Boolean) As Collection
        ' Returns the folder's collection with StyleSheet filled and StyleSheetInherited set,
        ' Nothing when the reader finds no folder or when a logged-in user lacks rights on the
        ' root, and an exception when the caller has no qualifying right at all.
        Dim reader As DataIO.EkContentRW
        Dim returnCol As Collection
        Dim result As Collection = New Collection
        Dim tmpStylesheet As Collection = New Collection
        Dim isMemberServices As Boolean = False

        returnCol = Nothing

        Try
            'Throws an exception if the user doesn't have sufficient rights
            If (folderID = 0 AndAlso Me.m_RequestInfo.IsMembershipUser = 1) Then
                isMemberServices = True
            End If
            ' ReadOnly, ReadOnlyLib or TransverseFolder on the folder, or the membership root
            ' case, is enough to read its info; OrElse stops at the first check that passes.
            If (Me.IsAllowed(folderID, 0, "folder", "ReadOnly", 0) OrElse Me.IsAllowed(folderID, 0, "folder", "ReadOnlyLib", 0) OrElse Me.IsAllowed(folderID, 0, "folder", "TransverseFolder", 0) OrElse isMemberServices = True) Then
                reader = New DataIO.EkContentRW(Me.m_RequestInfo)
                result = reader.GetFolderInfov2_0(folderID, True, GetTaxonomy, GetFlags)
                ' A missing FolderID key means the reader found no folder row, and the method
                ' returns Nothing instead of a collection.
                If (EkFunctions.DoesKeyExist(result, "FolderID")) Then
                    ' Unlike GetFolderInfoWithPath, this branch indexes StyleSheet and
                    ' XmlConfiguration directly, so the reader's collection must contain both
                    ' whenever it contains FolderID.
                    If (CType(result("StyleSheet"), String).Length = 0) Then
                        'calculates stylesheet on base folder
                        tmpStylesheet = New Collection
                        tmpStylesheet.Add(reader.GetStyleSheetByFolderId(folderID), "StyleSheet")
                        result.Remove("StyleSheet")
                        result.Add(CType(tmpStylesheet("StyleSheet"), String), "StyleSheet")
                        ' Inherited stylesheets are flagged 1 here and own stylesheets 0, the same
                        ' convention as GetFolderInfoWithPath.
                        result.Add(CType(1, Long), "StyleSheetInherited")
                    Else
                        result.Add(CType(0, Long), "StyleSheetInherited")
                    End If
                    'completes the xml paths
                    Dim xmlPaths As Collection
                    xmlPaths = CType(result("XmlConfiguration"), Collection)
                    Me.pCompleteXmlPaths(xmlPaths)
                    returnCol = result
                Else
                    returnCol = Nothing
                    ' no read permission.
                End If
            ElseIf (Me.IsAllowed(folderID, 0, "folder", "TransverseFolder", 0) OrElse (folderID = 0 AndAlso Me.IsAllowed(0, 0, "users", "IsLoggedIn", 0)) = True) Then
                returnCol = Nothing
            Else
                'no right to view folder info
                Dim message As String
                message = "com: user does not have permission"
                ' The message text is resolved by key through GetMessage before being wrapped in
                ' the exception.
                EkException.ThrowException(New Exception(Me.GetMessage(message)))
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' Exception safe
            reader = Nothing
            result = Nothing
            tmpStylesheet = Nothing
        End Try

        Return returnCol
    End Function
    '
    Public Function IsFolderHidden(ByVal folderId As Long) As Boolean
        ' Makes no permission check and forwards the id to the data layer.
        Return (New DataIO.EkContentRW(Me.m_RequestInfo).IsFolderHidden(folderId))
    End Function
    '
    Public Function GetTemplateByFolderID(ByVal Id As Long) As TemplateData
        ' Supplies the template whose FileName the v4_7 listing uses as the QuickLink base; reader
        ' errors go to EkException.ThrowException, and the result stays Nothing if that handler
        ' returns.
        Dim db_reader As DataIO.EkContentRW
        Dim returnTemplateData As TemplateData
        db_reader = Nothing
        returnTemplateData = Nothing
        Try
            db_reader = New DataIO.EkContentRW(Me.m_RequestInfo)
            returnTemplateData = db_reader.GetTemplateByFolderId(Id)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return returnTemplateData
    End Function
    '
    Public Function GetFolderPreapprovalGroup(ByVal folderID As Long) As Collection
        '
        Dim result As New Collection
        Dim returnCol As Collection
        returnCol = Nothing
        '
        Try
            ' Either ReadOnly or ReadOnlyLib on the folder allows the read; TransverseFolder alone
            ' is not enough here, unlike GetFolderInfov2_0.
            If (Me.IsAllowed(folderID, 0, "folder", "ReadOnly", 0) OrElse Me.IsAllowed(folderID, 0, "folder", "ReadOnlyLib", 0)) Then
                returnCol = (New DataIO.EkContentRW(Me.m_RequestInfo)).GetFolderPreapprovalGroup(folderID)
            Else
                'no right to view folder info
                Dim message As String
                message = "com: user does not have permission"
                Throw (New Exception(Me.GetMessage(message)))
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' Exception safe
        End Try
        Return returnCol
    End Function

    '
    Public Function GetPreapprovalReport(ByVal ReportObj As Collection) As Collection

        '
        Dim result As New Collection
        Dim returnCol As Collection
        returnCol = Nothing
        '
        Try
            ' The OrderBy key is required and is checked before any rights, so a request without
            ' it fails even for users who have no access.
            If (EkFunctions.DoesKeyExist(ReportObj, "OrderBy") = False) Then
                Throw (New Exception(GetMessage("com: generic missing parameter")))
            End If
            ' Rights are checked against folder id 0 rather than any folder named in the report
            ' request.
            If (Me.IsAllowed(0, 0, "folder", "ReadOnly", 0) OrElse Me.IsAllowed(0, 0, "folder", "ReadOnlyLib", 0)) Then
                returnCol = (New DataIO.EkContentRW(Me.m_RequestInfo)).GetPreapprovalReport(ReportObj("OrderBy"))
            Else
                'no right to view folder info
                Dim message As String
                message = "com: user does not have permission"
                Throw (New Exception(Me.GetMessage(message)))
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' Exception safe
        End Try

        Return returnCol
    End Function

    '
    Public Function GetStyleSheetByFolderIDv2_0(ByVal folderID As Long) As Collection
        Dim reader As DataIO.EkContentRW
        Dim returnCollection As Collection
        Dim result As New Collection
        returnCollection = Nothing

        Try
            ' Only the ReadOnly right is accepted here, which is narrower than the set
            ' GetFolderInfov2_0 allows.
            If Not (Me.IsAllowed(folderID, 0, "folder", "ReadOnly", 0)) Then
                Dim message As String
                message = "com: user does not have permission"
                Throw (New Exception(Me.GetMessage(message)))
            Else
                reader = New DataIO.EkContentRW(Me.m_RequestInfo)
                result = New Collection
                ' The returned collection holds a single StyleSheet entry taken from the
                ' folder-based lookup.
                result.Add(reader.GetStyleSheetByFolderId(folderID), "StyleSheet")
                returnCollection = result
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' Exception Safe
            reader = Nothing
        End Try

        Return returnCollection
    End Function

    ''' <summary>
    ''' Flattens a FolderRequest into the keyed Collection that UpdateFolderPropertiesv2_0 consumes,
    ''' so each key name here must match what that method reads. It also adds absolute library
    ''' directories, subscriptions, publish flags and domain settings, then saves everything in one
    ''' call.
    ''' </summary>
    Public Sub UpdateFolder(ByVal request As FolderRequest)
        '
        Dim requestCollection As New Collection
        Dim tmpCollection As New Collection
        Dim folderSubs As New Collection
        Dim tmp As Collection
        '
        requestCollection.Add(request.FolderName, "FolderName")
        requestCollection.Add(request.FolderDescription, "FolderDescription")
        requestCollection.Add(request.ParentId, "ParentID")
        requestCollection.Add(request.TemplateFileName, "TemplateFileName")
        requestCollection.Add(request.StyleSheet, "StyleSheet")
        requestCollection.Add(request.SiteMapPathInherit, "SitemapPathInherit")
        requestCollection.Add(request.SiteMapPath, "SitemapPath")
        requestCollection.Add(request.FolderId, "FolderID")
        ' domain
        requestCollection.Add(request.MetaInherited, "InheritMetadata")
        requestCollection.Add(request.MetaInheritedFrom, "InheritMetadataFrom")
        ' libraries
        tmp = (New EkLibrary(Me.m_RequestInfo)).GetLibrarySettingsv2_0()
        Dim scratch As String
        scratch = CType(tmp("ImageDirectory"), String)
        requestCollection.Add(EkFunctions.TellaraMapPath(scratch), "AbsImageDirectory")
        scratch = CType(tmp("FileDirectory"), String)
        requestCollection.Add(EkFunctions.TellaraMapPath(scratch), "AbsFileDirectory")
        ' alert subscribers
        If (Len(Trim(request.ContentSubAssignments)) <> 0) Then
            Dim arrSub() As String
            ' Tokens are split on single spaces and each keeps the text from its 10th character
            ' on: "abcdefghi17" gives ID 17. Two spaces in a row leave an empty token, and CInt on
            ' its empty remainder raises an error.
            arrSub = Split(Trim(request.ContentSubAssignments), " ")
            If (arrSub.Length > 0) Then
                For cnt As Integer = 0 To (arrSub.Length - 1)
                    tmpCollection = New Collection
                    tmpCollection.Add(CInt(Mid(arrSub(cnt), 10)), "ID")
                    folderSubs.Add(tmpCollection)
                Next
            End If
        Else
            ' A blank assignment string sends Nothing as the subscription list instead of an empty
            ' collection.
            folderSubs = Nothing
        End If
        tmpCollection = Nothing
        ' With notifications suppressed, neither subscription key is added, so the update receives
        ' no subscription data at all.
        If (Not (request.suppressNotification)) Then
            requestCollection.Add(request.SubscriptionProperties, "SubscriptionProperties")
            requestCollection.Add(CType(folderSubs, Collection), "Subscriptions")
        End If
        ' xml
        requestCollection.Add(request.XmlInherited, "XmlInherited")
        requestCollection.Add(request.XmlConfiguration, "XmlConfiguration")
        ' publishing
        If (Not (request.PublishActive Is Nothing) AndAlso request.PublishActive.ToLower <> "false") Then
            If (request.PublishActive = "PublishPdfActive") Then
                requestCollection.Add(True, "PublishPdfActive")
                requestCollection.Add(False, "PublishHtmlActive")
            ElseIf (request.PublishActive = "PublishHtmlActive") Then
                requestCollection.Add(False, "PublishPdfActive")
                requestCollection.Add(True, "PublishHtmlActive")
            End If
        Else
            ' If user attempts to remove all format restrictions,
            ' we need to make sure NONE of the formats are marked as active.
            ' "PublishHtmlActive" should be more accurately called "PublishItemActive", but renaming it
            ' adds risk to the fix (for defect # 129885).
            requestCollection.Add(False, "PublishPdfActive")
            requestCollection.Add(False, "PublishHtmlActive")
        End If
        requestCollection.Add(request.BreakInheritButton, "break_inherit_button")
        ' custom field
        requestCollection.Add(request.FolderCfldAssignments, "folder_cfld_assignments")
        ' domain folder
        If ((request.IsDomainFolder = True) AndAlso ((request.DomainProduction <> "") Or (request.DomainStaging <> ""))) Then
            requestCollection.Add(True, "IsDomainFolder")
            Dim domainStaging As String = request.DomainStaging
            Dim domainProduction As String = request.DomainProduction

            If (domainStaging Is Nothing) Then domainStaging = String.Empty
            If (domainProduction Is Nothing) Then domainProduction = String.Empty
            ' Only one trailing slash is removed: "host/" becomes "host", but "host//" becomes
            ' "host/".
            If domainStaging.EndsWith("/") Then
                domainStaging = domainStaging.Substring(0, domainStaging.Length - 1)
            End If
            If domainProduction.EndsWith("/") Then
                domainProduction = domainProduction.Substring(0, domainProduction.Length - 1)
            End If
            ' if no staging domain is provided, assign production domain to the staging domain
            If domainStaging = String.Empty Then
                domainStaging = domainProduction
            End If

            requestCollection.Add(domainStaging, "DomainStaging")
            requestCollection.Add(domainProduction, "DomainProduction")
        Else
            requestCollection.Add(request.IsDomainFolder, "IsDomainFolder")
        End If
        '
        ' taxonomy
        requestCollection.Add(request.TaxonomyInherited, "InheritTaxonomy")
        requestCollection.Add(request.TaxonomyInheritedFrom, "InheritTaxonomyFrom")
        requestCollection.Add(request.CategoryRequired, "CategoryRequired")
        requestCollection.Add(request.TaxonomyIdList, "TaxonomyList")
        '
        ' flags
        requestCollection.Add(request.FlagInherited, "InheritFlag")
        requestCollection.Add(request.FlagInheritedFrom, "InheritFlagFrom")
        requestCollection.Add(request.FlagDefIdList, "FlagList")
        '
        ' searchable/nonsearchable
        requestCollection.Add(request.IsContentSearchableInherited, "IsContentSearchableInherited")
        requestCollection.Add(request.IsContentSearchableInheritedFrom, "IsContentSearchableInheritedFrom")

        ' Everything above only builds the collection; an error from the library settings or the
        ' subscription parsing stops the method before anything is saved.
        Me.UpdateFolderPropertiesv2_0(requestCollection)
    End Sub

    Public Sub UpdateFolderTaxonomies(folderid As Long, TaxonomiesIdList As List(Of Long))
        ' The folder row is written below, so the caller needs the rights UpdateFolderPropertiesv2_0 asks for.
        Dim folderType As EkEnumeration.FolderType = GetFolderType(folderid)
        ' VB binds AndAlso tighter than OrElse, so this throws only when the caller lacks
        ' EditFolders and also lacks the matching role: CommerceAdmin for a catalog folder, or
        ' EditorAdmin on this folder for any other type.
        If Not IsAllowed(folderid, 0, "folder", "EditFolders", 0) AndAlso (folderType = EkEnumeration.FolderType.Catalog AndAlso Not IsARoleMember(EkEnumeration.CmsRoleIds.CommerceAdmin, m_RequestInfo.CallerId, False) OrElse Not folderType = EkEnumeration.FolderType.Catalog AndAlso Not IsARoleMemberForFolder(EkEnumeration.CmsRoleIds.EditorAdmin, folderid, m_RequestInfo.CallerId, False)) Then
            Throw New Exception(GetMessage("com: user does not have permission"))
        End If
        ' The current folder values are read back through the permission-checked getter; if it
        ' returns Nothing, the Contains call below raises a NullReferenceException.
        Dim folderInfoCollection As Collection = Me.GetFolderInfov2_0(folderid)
        If (folderInfoCollection.Contains("TaxonomyList")) Then
            folderInfoCollection.Remove("TaxonomyList")
        End If
        Dim sb As New System.Text.StringBuilder()
        For Each tax As Long In TaxonomiesIdList
            sb.Append(tax.ToString())
            sb.Append(",")
        Next
        ' Ids are joined with trailing commas and then trimmed: [5, 12] becomes "5,12", and an
        ' empty list becomes "".
        Dim tmpTaxonomyList As String = sb.ToString().Trim(","c)
        folderInfoCollection.Add(tmpTaxonomyList, "TaxonomyList")
        If (folderInfoCollection.Contains("InheritTaxonomy")) Then
            folderInfoCollection.Remove("InheritTaxonomy")
        End If
        ' InheritTaxonomy is replaced with 0 whatever the folder held before, while every other
        ' value read back is written unchanged.
        folderInfoCollection.Add(0, "InheritTaxonomy")
        Dim reader As DataIO.EkContentRW
        reader = New DataIO.EkContentRW(Me.m_RequestInfo)
        ' Writes straight to the data layer with the whole read-back collection, so keys the
        ' getter added, such as StyleSheetInherited, are sent along as well.
        reader.UpdateFolderPropertiesv2_0(folderInfoCollection)
    End Sub
#End Region

End Class
