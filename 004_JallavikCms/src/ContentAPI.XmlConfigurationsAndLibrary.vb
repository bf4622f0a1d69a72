' Exposes XML configuration, content lookup, content saving and library item operations on the
' ContentAPI partial class by forwarding each call to EkContentRef, EkXmlIndexingRef or
' EkLibraryRef. Most methods pass a Collection keyed by field name downward and, for reads, turn
' the returned Collection into typed LibraryTypeData, LibraryData or LoadBalanceData objects,
' reading each field by key with CLng, CInt, CStr or CDate. Error handling differs by region: many
' methods hand exceptions to EkException.ThrowException, the library readers raise a new Exception
' carrying only the message, and a few lookups catch and drop errors so the caller gets a default
' value. DeleteLibraryItemForImageTool chains GetLibraryItemByUrl into DeleteLibraryItemById and
' depends on the ParentId that the URL lookup fills in.
Imports Jallavik.Cms.Commerce
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkFunctions
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Framework.UI.Controls.ZenteTo
Imports Jallavik.Cms.Framework.UI
Imports Publishing = Jallavik.Cms.Content.EkPublishing

Partial Public Class ContentAPI
    Inherits Jallavik.Cms.CommonApi

#Region "XmlStynlesheet"

    ''' <summary>
    ''' Returns whatever EkContentRef.AddXmlConfiguration returns; the result starts at 0, so 0 is
    ''' what comes back if the call raises and EkException.ThrowException returns instead of
    ''' raising.
    ''' </summary>
    Public Function AddXmlConfiguration(ByVal pagedata As Collection) As Long
        AddXmlConfiguration = 0
        Try
            AddXmlConfiguration = Me.EkContentRef.AddXmlConfiguration(pagedata)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return AddXmlConfiguration
    End Function

    ''' <summary>
    ''' Delegates straight to ReplicateXmlConfiguration, so both names give the same result for the
    ''' same Id and Title.
    ''' </summary>
    <Obsolete("The recommended alternative is ReplicateXmlConfiguration(ByVal Id As Integer, ByVal Title As String)")> _
    Public Function RelicateXmlConfiguration(ByVal Id As Long, ByVal Title As String) As Long

        Return ReplicateXmlConfiguration(Id, Title)

    End Function

    Public Function ReplicateXmlConfiguration(ByVal Id As Long, ByVal Title As String) As Long

        ReplicateXmlConfiguration = 0
        Try
            ' The EkContent member keeps the Relicate spelling; only this wrapper uses the
            ' Replicate name.
            ReplicateXmlConfiguration = EkContentRef.RelicateXmlConfiguration(Id, Title)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return ReplicateXmlConfiguration

    End Function

    Public Sub UpdateXmlConfiguration(ByVal pagedata As Collection)
        Try
            Me.EkContentRef.UpdateXmlConfiguration(pagedata)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    Public Sub DeleteXmlConfiguration(ByVal Id As Long)
        Try
            Me.EkContentRef.DeleteXmlConfiguration(Id)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Unlike the other members of this region, this goes through EkXmlIndexingRef, passing the
    ''' configuration Id and the label Collection unchanged.
    ''' </summary>
    Public Sub SetXpathLabels(ByVal Id As Long, ByVal items As Collection)
        Try
            Me.EkXmlIndexingRef.SetXpathLabels(Id, items)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    Public Sub UpdatexmlCollectionPackage(ByVal package As Collection)
        Try
            ' The current UserId is added at this point, so callers pass only the package
            ' Collection.
            Me.EkContentRef.UpdatexmlCollectionPackage(package, Me.UserId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
#End Region

#Region "Content retrieval"
    ''' <summary>
    ''' Use to load Teaser Text
    ''' </summary>
    Public Function GetJustTeaserByContentId(ByVal Id As Long, Optional ByVal intContentLanguage As Integer = -99) As String

        Dim strTeaserText As String = ""
        Try
            Dim obj As Content.EkContent = Me.EkContentRef

            ' UserOperationMode is set to FOR_USER on the object from EkContentRef before the
            ' lookup; intContentLanguage defaults to -99 and is passed through as given.
            obj.UserOperationMode = Content.EnumUserOperationMode.FOR_USER
            strTeaserText = obj.GetJustTeaserByContentId(Id, intContentLanguage)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return strTeaserText
    End Function
    Public Function GetJustMetaDataByContIdMetaId(ByVal ContId As Long, ByVal MetaId As Long) As String

        Try
            Dim obj As Content.EkContent = Me.EkContentRef

            obj.UserOperationMode = Content.EnumUserOperationMode.FOR_USER
            GetJustMetaDataByContIdMetaId = obj.GetJustMetaDataByContIdMetaId(ContId, MetaId)
        Catch ex As Exception
            EkException.ThrowException(ex)
            ' Runs only if EkException.ThrowException returns instead of raising, and then makes
            ' the result Nothing.
            GetJustMetaDataByContIdMetaId = Nothing
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Use to load folder id for the requested content
    ''' </summary>
    Public Function GetJustFolderIdByContentId(ByVal Id As Long) As Long

        Try
            GetJustFolderIdByContentId = 0
            Dim obj As Content.EkContent = Me.EkContentRef
            obj.UserOperationMode = Content.EnumUserOperationMode.FOR_USER
            ' The lookup result is converted with CLng; the 0 set above is what remains if the
            ' lookup raises and ThrowException returns.
            GetJustFolderIdByContentId = CLng(obj.GetJustFolderIdByContentId(Id))
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function
    Public Function GetJustFolderId(ByVal FolderName As String, ByVal ParentId As Long) As Long
        GetJustFolderId = 0
        Dim bReturnVal As Boolean
        Dim intFolderId As Long = 0
        Try
            GetJustFolderId = 0
            ' DoesFolderExistsWithName fills intFolderId through its third argument; the id is
            ' used only when the call returns True, so a name not found under ParentId gives 0.
            bReturnVal = Me.EkContentRef.DoesFolderExistsWithName(FolderName, ParentId, intFolderId)
            If (bReturnVal = True) Then
                GetJustFolderId = intFolderId
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function
    Public Function GetParentIdByFolderId(ByVal FolderId As Long) As Long
        GetParentIdByFolderId = -1
        Try
            ' Any exception is caught and discarded, so a failed lookup returns the -1 set before
            ' the Try rather than raising.
            GetParentIdByFolderId = Me.EkContentRef.GetParentIdByFolderId(FolderId)
        Catch ex As Exception
        End Try
        Return GetParentIdByFolderId
    End Function
    Public Function GetDomainByContentId(ByVal ContentId As Long) As String

        GetDomainByContentId = Nothing
        Try
            ' Exceptions are caught and discarded here too, so a failed lookup returns Nothing.
            GetDomainByContentId = Me.EkContentRef.GetDomainByContentId(ContentId)
        Catch ex As Exception
        End Try

        Return GetDomainByContentId
    End Function
#End Region

#Region "Content editing and updating"

    Function SaveContent(ByVal contentEditData As Jallavik.Cms.ContentEditData) As Boolean
        Dim pagedata As New Collection
        SaveContent = False

        Try
            ' SaveContentv2_0 takes the ContentEditData object directly. An exception is caught
            ' and dropped, leaving False, so callers learn of a failure only through the False
            ' result.
            SaveContent = Me.EkContentRef.SaveContentv2_0(contentEditData)
        Catch ex As Exception
        End Try

        Return SaveContent

    End Function

#End Region

#Region "Library"

    Public Function GetLibraryTypes(ByVal Id As Long, ByVal OrderBy As String) As Jallavik.Cms.LibraryTypeData()
        Dim ar_list As Collection
        Dim ar_list2() As Jallavik.Cms.LibraryTypeData = Nothing
        Dim i As Integer = 0
        Try
            With Me.EkLibraryRef
                Dim tempColl As New Collection
                ' GetLibraryTypes expects a Collection keyed FolderId and OrderBy; the OrderBy
                ' string is passed through without checks.
                tempColl.Add(Id, "FolderId", Nothing, Nothing)
                tempColl.Add(OrderBy, "OrderBy", Nothing, Nothing)
                ar_list = .GetLibraryTypes(tempColl)
            End With
            ' Each entry of ar_list is itself keyed by field name. The one-based Collection index
            ' i maps to array slot i - 1, so three entries fill slots 0 to 2. With no entries the
            ' method returns Nothing rather than an empty array.
            If ar_list.Count > 0 Then
                ReDim ar_list2(ar_list.Count - 1)
                With ar_list
                    For i = 1 To ar_list.Count
                        ar_list2(i - 1) = New Jallavik.Cms.LibraryTypeData
                        ar_list2(i - 1).Id = CLng(ar_list(i)("LibraryTypeID"))
                        ar_list2(i - 1).Name = CStr(ar_list(i)("LibraryTypeName"))
                        ar_list2(i - 1).Extensions = CStr(ar_list(i)("LibraryExtensions"))
                        ar_list2(i - 1).RelativeDirectory = CStr(ar_list(i)("RelativeDirectories"))
                    Next
                End With
            End If
            Return (ar_list2)
        Catch e As Exception
            ' Raises a plain Exception built from the message alone, so the original exception
            ' type and stack trace do not reach the caller.
            Throw New Exception(e.Message)
        End Try
    End Function
    Public Function GetAllChildLibItemsByType(ByVal Type As String, ByVal ParentId As Long, ByVal OrderBy As String, ByVal currentPageNum As Integer, ByVal pageSize As Integer, ByRef totalPages As Integer, Optional ByVal OrderByDirection As String = "") As Jallavik.Cms.LibraryData()
        ''''''''''' datanode for libraryitem ''''''''''''
        Try
            ' totalPages is ByRef and is filled by GetAllChildLibItemsByTypev5_0 for paging;
            ' OrderByDirection defaults to an empty string when omitted.
            Return (Me.EkLibraryRef.GetAllChildLibItemsByTypev5_0(Type, ParentId, OrderBy, currentPageNum, pageSize, totalPages, OrderByDirection))
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function
    Public Function GetLibraryItemByID(ByVal Id As Long, ByVal ParentId As Long) As Jallavik.Cms.LibraryData
        Dim tempCol As Collection
        Dim libItem As LibraryData = Nothing
        Dim prodDom As String = String.Empty
        Dim stageDom As String = String.Empty
        Dim type As String = String.Empty

        Try
            With Me.EkLibraryRef
                Dim tempColl As New Collection
                tempColl.Add(Id, "LibraryId", Nothing, Nothing)
                tempColl.Add(ParentId, "ParentID", Nothing, Nothing)
                ' The value from TellaraGetHttpType is taken here and is used only when building
                ' the staging file name below.
                type = Jallavik.Cms.Common.EkFunctions.TellaraGetHttpType(m_RequestInformation)
                tempCol = .GetLibraryItemByIDv2_0(tempColl)
            End With

            ' An empty result Collection leaves libItem as Nothing. Fields guarded by DoesKeyExist
            ' or IsNumeric are copied only when present or numeric, and otherwise keep their
            ' LibraryData defaults.
            If tempCol.Count > 0 Then
                libItem = New LibraryData
                libItem.Id = CLng(tempCol("LibraryID"))
                If (Jallavik.Cms.Common.EkFunctions.DoesKeyExist(tempCol, "ContentType")) Then
                    libItem.ContentType = CInt(tempCol("ContentType"))
                End If
                libItem.TypeId = CInt(tempCol("LibraryTypeId"))
                libItem.Title = CStr(tempCol("LibraryTitle"))
                libItem.LastEditDate = tempCol("LastEditDate")
                libItem.DisplayLastEditDate = tempCol("DisplayLastEditDate")
                libItem.DateCreated = CDate(tempCol("DateCreated"))
                libItem.DisplayDateCreated = tempCol("DisplayDateCreated")
                libItem.FileName = CStr(tempCol("LibraryFileName"))
                'If Staging and Prod Domain's are different then set LibraryData.StagingFileName
                If ((Me.RequestInformationRef.IsStaging) AndAlso (tempCol("ProductionDomain") <> "")) Then
                    prodDom = type & tempCol("ProductionDomain")
                    stageDom = type & tempCol("StagingDomain")
                    ' The value from TellaraGetHttpType is prefixed to both domains, so Replace swaps
                    ' only that prefixed production form. A bare occurrence of the domain
                    ' elsewhere in the name stays as it is.
                    libItem.StagingFileName = tempCol("LibraryFileName").ToString().Replace(prodDom, stageDom)
                End If
                If (Jallavik.Cms.Common.EkFunctions.IsNumeric(tempCol("ContentId"))) Then
                    libItem.ContentId = CLng(tempCol("ContentId"))
                End If
                libItem.UserId = CLng(tempCol("UserId"))
                libItem.Relative = CInt(tempCol("Relative"))
                libItem.EditorFirstName = CStr(tempCol("EditFname"))
                libItem.EditorLastName = CStr(tempCol("EditLname"))
                If (Jallavik.Cms.Common.EkFunctions.IsNumeric(tempCol("ContentLanguage"))) Then
                    libItem.LanguageId = CInt(tempCol("ContentLanguage"))
                End If
                ' FolderName is read through GetValue with an empty-string third argument, unlike
                ' the direct key reads around it.
                libItem.FolderName = CStr(GetValue(tempCol, "FolderName", ""))
                libItem.Type = CStr(tempCol("LibraryType"))

            End If
        Catch e As Exception
            Throw New Exception(e.Message)
        End Try
        Return (libItem)
    End Function
    Public Function GetLibraryItemByUrl(ByVal ItemUrl As String) As Jallavik.Cms.LibraryData
        Dim tempCol As Collection
        Dim libItem As LibraryData = Nothing

        Try
            With Me.EkLibraryRef
                Dim tempColl As New Collection
                tempColl.Add(ItemUrl, "LibraryUrl", Nothing, Nothing)
                ' The same GetLibraryItemByIDv4_5 call serves URL, id and content-id lookups; the
                ' key placed in the Collection picks which, and this caller passes True where the
                ' id-based callers pass False.
                tempCol = .GetLibraryItemByIDv4_5(tempColl, True, -9999)

            End With

            If tempCol.Count > 0 Then
                libItem = New LibraryData
                libItem.Id = CLng(tempCol("LibraryID"))
                If (Jallavik.Cms.Common.EkFunctions.DoesKeyExist(tempCol, "ContentType")) Then
                    libItem.ContentType = CInt(tempCol("ContentType"))
                End If
                libItem.TypeId = CInt(tempCol("LibraryTypeId"))
                libItem.Title = CStr(tempCol("LibraryTitle"))
                libItem.LastEditDate = tempCol("LastEditDate")
                libItem.DisplayLastEditDate = tempCol("DisplayLastEditDate")
                libItem.DateCreated = CDate(tempCol("DateCreated"))
                libItem.DisplayDateCreated = tempCol("DisplayDateCreated")
                libItem.FileName = CStr(tempCol("LibraryFileName"))
                If (Jallavik.Cms.Common.EkFunctions.IsNumeric(tempCol("ContentId"))) Then
                    libItem.ContentId = CLng(tempCol("ContentId"))
                End If
                libItem.UserId = CLng(tempCol("UserId"))
                libItem.Relative = CInt(tempCol("Relative"))
                libItem.EditorFirstName = CStr(tempCol("EditFname"))
                libItem.EditorLastName = CStr(tempCol("EditLname"))
                If (Jallavik.Cms.Common.EkFunctions.IsNumeric(tempCol("ContentLanguage"))) Then
                    libItem.LanguageId = CInt(tempCol("ContentLanguage"))
                End If
                libItem.FolderName = CStr(GetValue(tempCol, "FolderName", ""))
                libItem.Type = CStr(tempCol("LibraryType"))
                ' ParentId is read here because DeleteLibraryItemForImageTool hands it to the
                ' delete call together with the Id.
                libItem.ParentId = CType(tempCol("ParentID"), Long)

            End If
        Catch ex As Exception
            ' Errors here go through EkException.ThrowException, unlike the neighbouring library
            ' readers, which raise a new Exception.
            EkException.ThrowException(ex)
        End Try
        Return libItem
    End Function
    Public Function GetLibraryItemByID_UnAuth(ByVal LibID As Long) As LibraryData
        ''''''''''' datanode for Library item ''''''''''''
        Dim tempCol As LibraryData = Nothing
        Try
            Dim tempColl As New Collection
            With Me.EkLibraryRef
                tempColl.Add(LibID, "LibraryID", Nothing, Nothing)
                ' tempColl is reused: the request Collection is replaced by the result Collection
                ' before MakeLibraryItem maps it.
                tempColl = .GetLibraryItemByIDv4_5(tempColl, False, -9999)
                tempCol = MakeLibraryItem(tempColl)
            End With
        Catch e As Exception
            Throw New Exception(e.Message)
        End Try
        Return (tempCol)
    End Function
    Public Function GetLibraryItemByContentID(ByVal ContentID As Long) As LibraryData
        ''''''''''' datanode for Library item ''''''''''''
        Dim tempCol As LibraryData = Nothing
        Try
            Dim tempColl As New Collection
            With Me.EkLibraryRef
                tempColl.Add(ContentID, "ContentID", Nothing, Nothing)
                tempColl = .GetLibraryItemByIDv4_5(tempColl, False, -9999)
                tempCol = MakeLibraryItem(tempColl)
            End With
        Catch e As Exception
            Throw New Exception(e.Message)
        End Try
        Return (tempCol)
    End Function
    ''' <summary>
    ''' Maps a single-record result Collection to LibraryData, or returns Nothing when the
    ''' Collection is empty; GetLibraryItemByID_UnAuth and GetLibraryItemByContentID both build
    ''' their items here.
    ''' </summary>
    Private Function MakeLibraryItem(ByVal tempCol As Collection) As LibraryData
        Dim libItem As LibraryData = Nothing
        If tempCol.Count > 0 Then
            libItem = New LibraryData
            libItem.Id = CLng(tempCol("LibraryID"))
            If (Jallavik.Cms.Common.EkFunctions.DoesKeyExist(tempCol, "ContentType")) Then
                libItem.ContentType = CInt(tempCol("ContentType"))
            End If
            libItem.TypeId = CInt(tempCol("LibraryTypeId"))
            libItem.Title = CStr(tempCol("LibraryTitle"))
            libItem.LastEditDate = tempCol("LastEditDate")
            libItem.DisplayLastEditDate = tempCol("DisplayLastEditDate")
            libItem.DateCreated = CDate(tempCol("DateCreated"))
            libItem.DisplayDateCreated = tempCol("DisplayDateCreated")
            ' For file names containing downloadasset.aspx in any letter case, SitePath within
            ' ApplicationPath becomes "/" and the file name is appended, then "//" collapses to
            ' "/". Example: ApplicationPath "/site/workarea/" with SitePath "/site/" gives
            ' "/workarea/"; adding "/downloadasset.aspx?id=5" yields
            ' "/workarea//downloadasset.aspx?id=5", which becomes
            ' "/workarea/downloadasset.aspx?id=5".
            If tempCol("LibraryFileName").ToLower().Contains("downloadasset.aspx") Then
                libItem.FileName = (m_RequestInformation.ApplicationPath.Replace(m_RequestInformation.SitePath, "/") & tempCol("LibraryFileName")).ToString().Replace("//", "/")
            Else
                libItem.FileName = CStr(tempCol("LibraryFileName"))
            End If
            If (Jallavik.Cms.Common.EkFunctions.IsNumeric(tempCol("ContentId"))) Then
                libItem.ContentId = CLng(tempCol("ContentId"))
            End If
            libItem.UserId = CLng(tempCol("UserId"))
            libItem.Relative = CInt(tempCol("Relative"))
            libItem.EditorFirstName = CStr(tempCol("EditFname"))
            libItem.EditorLastName = CStr(tempCol("EditLname"))
            If (Jallavik.Cms.Common.EkFunctions.IsNumeric(tempCol("ContentLanguage"))) Then
                libItem.LanguageId = CInt(tempCol("ContentLanguage"))
            End If
            libItem.FolderName = CStr(GetValue(tempCol, "FolderName", ""))
            libItem.Type = CStr(tempCol("LibraryType"))
            ' ParentId is filled here and in GetLibraryItemByUrl; GetLibraryItemByID builds its
            ' item without it.
            libItem.ParentId = CType(tempCol("ParentID"), Long)
        End If
        Return libItem
    End Function
    Public Function GetAllLoadBalancePathsExtn(ByVal Id As Long, ByVal Type As String) As Jallavik.Cms.LoadBalanceData()
        Dim tempCol As Collection
        Dim tempColl As Collection
        Dim CollOfLBPath() As Jallavik.Cms.LoadBalanceData = Nothing
        Dim i As Integer = 0
        Try
            With Me.EkLibraryRef
                tempColl = New Collection
                ' GetAllLBPathsExt takes the folder as FolderID and the type as LibType. Only
                ' LoadBalancePath is copied into each LoadBalanceData, so the other fields keep
                ' their defaults, unlike in GetAllLoadBalancePaths.
                tempColl.Add(Id, "FolderID", Nothing, Nothing)
                tempColl.Add(Type, "LibType", Nothing, Nothing)
                tempCol = .GetAllLBPathsExt(tempColl)
            End With
            ' Returns Nothing, not an empty array, when no paths come back; slot i - 1 holds the
            ' i-th Collection entry.
            If tempCol.Count > 0 Then
                ReDim CollOfLBPath(tempCol.Count - 1)
                With tempCol
                    For i = 1 To tempCol.Count
                        CollOfLBPath(i - 1) = New Jallavik.Cms.LoadBalanceData
                        CollOfLBPath(i - 1).Path = CStr(tempCol(i)("LoadBalancePath"))
                    Next
                End With
            End If
            Return (CollOfLBPath)
        Catch e As Exception
            Throw New Exception(e.Message)
        End Try
    End Function

    Public Function GetAllLoadBalancePaths(ByVal Type As String) As Jallavik.Cms.LoadBalanceData()
        Dim tempCol As Collection
        Dim CollOfLBPath() As Jallavik.Cms.LoadBalanceData = Nothing
        Dim i As Integer = 0
        Try

            ' GetAllLBPaths takes the type string directly instead of a keyed Collection, and each
            ' returned entry gives all five LoadBalanceData fields.
            tempCol = Me.EkLibraryRef.GetAllLBPaths(Type)

            If tempCol.Count > 0 Then
                ReDim CollOfLBPath(tempCol.Count - 1)
                With tempCol
                    For i = 1 To tempCol.Count
                        CollOfLBPath(i - 1) = New Jallavik.Cms.LoadBalanceData
                        CollOfLBPath(i - 1).Path = CStr(tempCol(i)("LoadBalancePath"))
                        CollOfLBPath(i - 1).Id = CLng(tempCol(i)("LoadBalanceID"))
                        CollOfLBPath(i - 1).LibTypeID = CInt(tempCol(i)("LibTypeID"))
                        CollOfLBPath(i - 1).Type = CStr(tempCol(i)("LibType"))
                        CollOfLBPath(i - 1).MakeRelative = CInt(tempCol(i)("MakeRelative"))
                    Next
                End With
            End If

            Return (CollOfLBPath)
        Catch e As Exception
            Throw New Exception(e.Message)
        End Try
    End Function
    Public Function GetLBPathByID(ByVal Id As Long) As LoadBalanceData
        Dim tempCol As Collection
        Dim CollOfLBPath As Jallavik.Cms.LoadBalanceData = Nothing

        Try

            ' The result is a single record, so fields are read from tempCol by key rather than by
            ' index; an empty result returns Nothing.
            tempCol = Me.EkLibraryRef.GetLBPathByID(Id)

            If tempCol.Count > 0 Then
                CollOfLBPath = New Jallavik.Cms.LoadBalanceData
                CollOfLBPath.Path = CStr(tempCol("LoadBalancePath"))
                CollOfLBPath.Id = CLng(tempCol("LoadBalanceID"))
                CollOfLBPath.LibTypeID = CInt(tempCol("LibTypeID"))
                CollOfLBPath.Type = CStr(tempCol("LibType"))
                CollOfLBPath.MakeRelative = CInt(tempCol("MakeRelative"))
            End If

            Return (CollOfLBPath)
        Catch e As Exception
            Throw New Exception(e.Message)
        End Try
    End Function
    Public Sub DeleteLibraryItemById(ByVal pagedata As Collection)
        Try
            ' pagedata must carry the keys that DeleteLibraryItemByIDv2_0 reads;
            ' DeleteLibraryItemForImageTool supplies LibraryID and ParentID.
            Me.EkLibraryRef.DeleteLibraryItemByIDv2_0(pagedata)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    Public Sub DeleteLibraryItemForImageTool(ByVal url As String)
        Dim pagedata As Collection
        Dim library As Jallavik.Cms.Library.EkLibrary
        Try
            library = Me.EkLibraryRef
            ' An unknown URL gives Nothing, and nothing is deleted. Both Id and ParentId come from
            ' GetLibraryItemByUrl, which is the URL lookup that fills ParentId.
            Dim libraryDataToDelete As LibraryData = GetLibraryItemByUrl(url)
            If (libraryDataToDelete IsNot Nothing) Then
                pagedata = New Collection
                pagedata.Add(libraryDataToDelete.Id, "LibraryID", Nothing, Nothing)
                pagedata.Add(libraryDataToDelete.ParentId, "ParentID", Nothing, Nothing)
                DeleteLibraryItemById(pagedata)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return
    End Sub
    Public Sub AddAssetForImageTool(ByVal OldFilename As String, ByVal NewFilename As String)
        Dim library As Jallavik.Cms.Library.EkLibrary

        ' There is no Try here, so exceptions from the library call reach the caller unchanged;
        ' the same holds for DeleteAssetForImageTool.
        library = Me.EkLibraryRef
        library.AddAssetForImageTool(OldFilename, NewFilename)
    End Sub
    Public Sub DeleteAssetForImageTool(ByVal Filename As String)
        Dim library As Jallavik.Cms.Library.EkLibrary

        library = Me.EkLibraryRef
        library.DeleteAssetForImageTool(Filename)
    End Sub
    Public Sub UpdateQlinkTemplates(ByVal pagedata As Collection)
        Try
            ' The pagedata Collection is passed to EkLibraryRef unchanged, and exceptions go
            ' through EkException.ThrowException.
            Me.EkLibraryRef.UpdateQlinkTemplates(pagedata)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' add media data
    ''' </summary>
    Public Function AddLibraryItem(ByRef libraryData As LibraryData) As Long
        ' The item is added through EkContentRef, not EkLibraryRef, and the new id is returned.
        ' libraryData is ByRef, so the callee can replace the caller's object. The id stays 0 if
        ' the call raises and ThrowException returns.
        Dim libraryid As Long = 0
        Dim obj As EkContent
        Try
            obj = Me.EkContentRef

            libraryid = obj.AddLibraryItem(libraryData)

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return libraryid

    End Function
#End Region

End Class
