' Extends EkContent with folder custom-field (metadata) assignment, subscription cleanup,
' pass-through lookups and content review and rating handling. Most public methods create an
' EkContentRW bound to m_RequestInfo for the single call and send any exception to
' EkException.ThrowException. The three field-list functions read space-separated tokens of the
' form "Assigned_<id>" and return Long ids. ProcessCustomFields uses them to activate fields,
' clears the folder's current field rows, and then writes an Assigned and Required flag for each
' listed id. ContentRatingAddEditRating finds the caller's or visitor's existing rating, edits a
' copy of it, and then either adds a new rating or updates the stored one against the untouched
' original.
Imports Jallavik.Cms.Interfaces.Context
Imports System.Drawing
Imports System.Drawing.Imaging
Imports Jallavik.Cms.Workarea
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Content.EkContentWorkarea
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.WebImage

Partial Public Class EkContent
    Implements Jallavik.Cms.DataIO.IPermission

#Region "Content Subscriptions"

#Region "Public Methods"

    ''' <summary>
    ''' Returns False when the folder yields no viewable child content, and in that case the data
    ''' layer is never called. Otherwise it returns whatever
    ''' EkContentRW.DeleteSubscriptionsForContentinFolder reports for the folder and the collected
    ''' content.
    ''' </summary>
    Public Function DeleteSubscriptionsForContentinFolder(ByVal folderid As Long) As Boolean
        Dim bResult As Boolean
        Dim db As Jallavik.Cms.DataIO.EkContentRW
        Dim col As Common.EkContentCol
        Dim crit As New Collection
        Try
            ' Administrators pass the check. Any other caller needs the SubscribeFolder role on
            ' this folder. If both checks fail, a localized message is thrown, which the Catch
            ' block routes through EkException.ThrowException.
            If Not IsAllowed(0, 0, "users", "IsAdmin", 0) AndAlso Not IsARoleMemberForFolder(EkEnumeration.CmsRoleIds.SubscribeFolder, folderid, m_RequestInfo.CallerId, False) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            End If
            db = New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
            ' The criteria are matched by key name: FolderID, an empty OrderBy and the request's
            ' content language. The collection is rebuilt here, so the instance created in the
            ' declaration is discarded.
            crit = New Collection()
            crit.Add(folderid, "FolderID")
            crit.Add("", "OrderBy")
            crit.Add(m_RequestInfo.ContentLanguage, "m_intContentLanguage")
            col = GetAllViewableChildInfov4_7(crit, EkEnumeration.CMSContentType.AllTypes, 1, 50)
            If col.Count > 0 Then
                bResult = db.DeleteSubscriptionsForContentinFolder(folderid, col)
            Else
                bResult = False
            End If
            Return bResult
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            db = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Collects the ids of tokens in newFieldList that contain "assigned_" in any letter case. For
    ''' example, "Assigned_12 Required_12 Assigned_7" gives [12, 7]. Convert.ToInt64 throws if the
    ''' rest of a matching token is not numeric: "Assigned_x" fails, and so does "preassigned_3",
    ''' because every occurrence of the prefix is removed and "pre3" remains.
    ''' </summary>
    Public Function NewAssignedFields(ByVal originalFieldList As String, ByVal newFieldList As String) As ArrayList
        Dim metaArray As String()
        Dim newMetaID As New ArrayList
        Dim metaString As String

        If newFieldList IsNot Nothing AndAlso newFieldList.Length > 0 Then
            ' Repeated spaces produce empty tokens. The empty check on the next line skips them.
            metaArray = newFieldList.Split(" ")
            For Each metaString In metaArray
                If metaString <> "" Then
                    If metaString.ToLower.IndexOf("assigned_") <> -1 Then
                        newMetaID.Add(Convert.ToInt64(metaString.ToLower.Replace("assigned_", "")))
                    End If
                End If
            Next
        End If
        Return newMetaID
    End Function

    ''' <summary>
    ''' Keeps only the original tokens that also appear as whole tokens in newFieldList, so these
    ''' are fields that stay assigned. For example, original "Assigned_3 Assigned_5" and new
    ''' "Assigned_5 Assigned_9" give [5].
    ''' </summary>
    Public Function OrigAssignedFields(ByVal originalFieldList As String, ByVal newFieldList As String) As ArrayList
        Dim metaArray As String()
        Dim origMetaID As New ArrayList
        Dim metaString As String
        If originalFieldList IsNot Nothing AndAlso originalFieldList.Length > 0 Then
            metaArray = originalFieldList.Split(" ")
            For Each metaString In metaArray
                If metaString <> "" Then
                    ' Padding both strings with spaces forces whole-token matches, so "Assigned_1"
                    ' is not found inside "Assigned_12". The match is case-sensitive. A Nothing
                    ' newFieldList concatenates as an empty string, so no token matches.
                    If (" " & newFieldList & " ").IndexOf(" " & metaString & " ") <> -1 Then
                        If metaString.ToLower.IndexOf("assigned_") <> -1 Then
                            origMetaID.Add(Convert.ToInt64(metaString.ToLower.Replace("assigned_", "")))
                        End If
                    End If
                End If
            Next
        End If
        Return origMetaID
    End Function

    ''' <summary>
    ''' The complement of OrigAssignedFields: it keeps original tokens missing from newFieldList.
    ''' With the same example, original "Assigned_3 Assigned_5" and new "Assigned_5 Assigned_9", the
    ''' result is [3].
    ''' </summary>
    Public Function UnAssignedFields(ByVal originalFieldList As String, ByVal newFieldList As String) As ArrayList
        Dim metaArray As String()
        Dim removedMetaID As New ArrayList
        Dim metaString As String

        If originalFieldList IsNot Nothing AndAlso originalFieldList.Length > 0 Then
            metaArray = originalFieldList.Split(" ")
            For Each metaString In metaArray
                If metaString <> "" Then
                    ' Uses the same whole-token, case-sensitive test as OrigAssignedFields, but
                    ' keeps the tokens that are not found.
                    If (" " & newFieldList & " ").IndexOf(" " & metaString & " ") = -1 Then
                        If metaString.ToLower.IndexOf("assigned_") <> -1 Then
                            removedMetaID.Add(Convert.ToInt64(metaString.ToLower.Replace("assigned_", "")))
                        End If
                    End If
                End If
            Next
        End If
        Return removedMetaID
    End Function

    ''' <summary>
    ''' The public entry point always passes forceParentMeta as True, so every field assigned to the
    ''' parent is added to the folder's assignment string when inheritance is broken.
    ''' </summary>
    Public Sub ProcessCustomFields(ByVal folderID As Long, ByVal break_inherit As String, ByVal folder_cfld_assignments As String, ByVal parentId As Long)
        ProcessCustomFields(folderID, break_inherit, folder_cfld_assignments, parentId, True)
    End Sub

    ''' <summary>
    ''' Applies the folder's custom-field settings in a fixed order. First it activates fields, or
    ''' defers to the parent when inheritance holds. Next it writes every current folder field as
    ''' unassigned and adds the -1 default row. Last, when inheritance is broken, it writes Assigned
    ''' "1" rows for each listed id. The final writes come after the reset rows, so the call order
    ''' decides which flags the folder ends with.
    ''' </summary>
    Private Sub ProcessCustomFields(ByVal folderID As Long, ByVal break_inherit As String, ByVal folder_cfld_assignments As String, ByVal parentId As Long, ByVal forceParentMeta As Boolean)
        Dim i As Integer
        Dim folder_cfld_asignments_str As Object
        Dim folder_cfld_asignments_array As [Object] = Nothing
        Dim index As Integer
        Dim field_name As String

        Dim meta_id As String = ""
        Dim cfld_assignment As String
        Dim orig_cfld_assignment_str As String = ""
        Dim x As String, y As String
        Dim temp_val As String
        Dim updateMetadataDefinitions As Object
        Dim updateMetadataDefinition As Object
        Dim col1 As Collection = Nothing
        Dim col As Collection = Nothing
        Dim old_required As Collection = Nothing
        Dim assignedFieldIds As ArrayList
        Dim removedFieldIds As ArrayList

        ' Checks break_inherit to see if inheritance was broken. If it was, then go through
        ' all the metadata by folderid and assign all metadata attached to parent folder to current folder.
        orig_cfld_assignment_str = Trim(break_inherit)
        cfld_assignment = folder_cfld_assignments
        ' Inheritance counts as broken when the trimmed break_inherit is neither empty nor "false"
        ' in any letter case. The root folder (id 0) always takes this branch.
        If (orig_cfld_assignment_str <> "" AndAlso orig_cfld_assignment_str.ToLower() <> "false") Or folderID = 0 Then ' break inherit checkbox was checked or root folder
            ' assign all the metadata attached to parent folder to this folder:
            If forceParentMeta Then
                ' Each parent field flagged Assigned is appended as " Assigned_<id> ". If the
                ' caller's string already lists that id, the token appears twice, and that field
                ' is written twice further down.
                updateMetadataDefinitions = GetAllFields(parentId, 0)
                For Each updateMetadataDefinition In updateMetadataDefinitions
                    If updateMetadataDefinition("Assigned") Then
                        cfld_assignment = cfld_assignment & " Assigned_" & updateMetadataDefinition("CustomFieldID") & " "
                    End If
                Next
            End If

            ' meta_id is still empty here. So assignedFieldIds receives every Assigned_ id in
            ' cfld_assignment, and UnAssignedFields has no original tokens to compare.
            assignedFieldIds = NewAssignedFields(meta_id, cfld_assignment)
            ' Breaking parent inheritance is actually removing then assigning
            removedFieldIds = UnAssignedFields(meta_id, cfld_assignment)

            If assignedFieldIds.Count > 0 Then
                ' assign
                ActivateMetadataToFolder(folderID, assignedFieldIds.ToArray(Type.GetType("System.Int64")))
            End If
            If removedFieldIds.Count > 0 Then
                ' remove
                DeactivateMetadataToFolder(folderID, removedFieldIds.ToArray(Type.GetType("System.Int64")))
            End If
        Else 'inherit is not broken. get the parent folder's settings
            ' On this path the caller's folder_cfld_assignments string is not applied. The
            ' per-field block below is guarded by the same condition, so it is skipped too.
            UpdateMetadataToFolder(parentId)
        End If
        '
        'MERGE DEFAULT ASSIGNED FIELDS
        updateMetadataDefinitions = GetFieldsByFolder(folderID, 0)
        ' Every field currently reported for the folder is written with Assigned and Required set
        ' to "0". Any field missing from the new list keeps these zero flags, and listed fields
        ' are written again below.
        For Each updateMetadataDefinition In updateMetadataDefinitions
            col1 = New Collection()
            col1.Add(CStr(folderID), "FolderID")
            col1.Add(updateMetadataDefinition("CustomFieldID"), "CustomFieldID")
            col1.Add("0", "Assigned")
            col1.Add("0", "Required")
            AssignFieldToFolder(col1)
            col1 = Nothing
        Next
        'ADD THE FOLDER DEFAULT = -1 TO THE FOLDER ASSIGNMENT TABLE.
        col = New Collection()
        col.Add(CStr(folderID), "FolderID")
        col.Add("-1", "CustomFieldID")
        col.Add("0", "Assigned")
        col.Add("0", "Required")
        AssignFieldToFolder(col)
        col = Nothing
        '
        If (orig_cfld_assignment_str <> "" AndAlso orig_cfld_assignment_str.ToLower() <> "false") Or folderID = 0 Then
            old_required = New Collection()
            i = 0
            x = "Assigned_"
            y = "Required_"
            ' Len on a String converts to Boolean here: any non-zero length is True. An empty
            ' assignment string skips parsing and leaves i at 0.
            If Len(cfld_assignment) Then
                cfld_assignment = Trim(cfld_assignment)
                folder_cfld_asignments_str = Split(cfld_assignment, " ")
                ' The array holds one slot per token, which is enough because each token adds at
                ' most one Assigned_ id.
                folder_cfld_asignments_array = New [Object](UBound(folder_cfld_asignments_str, 1)) {}
                Dim lb As Integer = LBound(folder_cfld_asignments_str, 1)
                Dim ub As Integer = UBound(folder_cfld_asignments_str, 1)
                index = lb
                Do While (index <= ub)
                    temp_val = folder_cfld_asignments_str(index)
                    If InStr(temp_val, x) > 0 Then
                        ' Mid takes the text from character 10 onward, just past "Assigned_". So
                        ' "Assigned_42" stores "42". This assumes the token starts with the
                        ' prefix.
                        folder_cfld_asignments_array(i) = Mid(temp_val, Len(x) + 1)
                        i = i + 1
                    End If
                    If InStr(temp_val, y) > 0 Then
                        ' "Required_42" adds the key "42" to old_required. Collection keys must be
                        ' unique, so a repeated Required_ token for the same id raises an error at
                        ' Add.
                        field_name = Trim(Mid(temp_val, Len(y) + 1))
                        If Len(field_name) Then
                            old_required.Add("1", field_name)
                        End If
                    End If
                    index = index + 1
                Loop
            End If
            '
            If i > 0 Then
                Dim mdfn As Integer = 0
                Dim mdLimit As Integer = i - 1
                Do While (mdfn <= mdLimit)
                    col = New Collection()
                    col.Add(CStr(folderID), "FolderID")
                    col.Add(CStr(folder_cfld_asignments_array(mdfn)), "CustomFieldID")
                    col.Add("1", "Assigned")
                    ' The required flag is "1" only when a Required_ token names the same id. For
                    ' example, "Assigned_42 Required_42 Assigned_7" writes 42 as required and 7 as
                    ' not required. A Required_ token whose id is never assigned has no effect.
                    If EkFunctions.DoesKeyExist(old_required, folder_cfld_asignments_array(mdfn)) Then
                        col.Add("1", "Required")
                    Else
                        col.Add("0", "Required")
                    End If
                    AssignFieldToFolder(col)
                    col = Nothing
                    mdfn = mdfn + 1
                Loop

            Else
                ' When no Assigned_ token is present, a non-root folder gets the -1 default row
                ' again, now with Assigned "1". The root folder gets no such row.
                If folderID <> 0 Then 'IF NONE IS BEING ASSIGNED TO THE FOLDER, JUST ASSIGN THE DEFAULT -1.
                    col = New Collection()
                    col.Add(CStr(folderID), "FolderID")
                    col.Add("-1", "CustomFieldID")
                    col.Add("1", "Assigned")
                    col.Add("0", "Required")
                    AssignFieldToFolder(col)
                    col = Nothing
                End If
            End If
        End If
        '
    End Sub

    ''' <summary>
    ''' Returns all the parent folder ID from folderID.
    ''' </summary>
    ''' <param name="folderid">Child Folder ID.</param>
    ''' <returns>String of all the parent folder.  each separated by '\'.</returns>
    Public Function GetFolderParentFolderIdRecursive(ByVal folderid As Long) As String


        Try
            Dim db As Jallavik.Cms.DataIO.EkContentRW
            db = New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
            ' Passes the folder id straight to the data layer. This method does no formatting of
            ' its own.
            Return db.GetFolderParentFolderIdRecursive(folderid)

        Catch ex As Exception
            EkException.ThrowException(ex)
            ' Nothing is returned to the caller if control comes back from
            ' EkException.ThrowException.
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' returns a collection of content
    ''' </summary>
    ''' <returns>collections of content</returns>
    Public Function GetAllContentByXmlConfigID(ByVal XMLConfigID As Long) As Collection

        Try
            ' The lookup goes through EkSearchRW rather than EkContentRW, and the returned
            ' collection is handed back unchanged.
            Return New EkSearchRW(m_RequestInfo).GetAllDocByConfig(XMLConfigID)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try

    End Function

    ''' <summary> Returns the domain name for a given ContentID. </summary>
    ''' <param name="ContentId">Content ID</param>
    ''' <returns>String that contains domain name</returns>
    Public Function GetDomainByContentId(ByVal ContentId As Long) As String
        Try
            ' Passes the content id straight to EkContentRW.GetDomainForContentID. Nothing is
            ' returned if control comes back from EkException.ThrowException.
            Return (New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo).GetDomainForContentID(ContentId))
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Used to determine if an Asset Media Block of type "Block" or "Form Block" is allowed to be associated
    ''' to a content patterned off of a content template. If this method returns "true" then
    ''' allow fields of type "Block" and "Form Block" to be added to a template.
    ''' </summary>
    Public Function IsAssetMediaBlock(ByVal MimeType As String) As Boolean
        Try
            ' Passes the MIME type to the data layer. The method falls back to False when
            ' EkException.ThrowException returns control.
            Return (New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo).IsAssetMediaBlock(MimeType))
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally

        End Try
        Return False
    End Function

#End Region
#End Region

#Region "Content Reviews/Ratings"

    ''' <summary>
    ''' Retrieves the content review totals
    ''' </summary>
    Public Function GetUserReviewTotals(ByVal MaxNumber As Integer, ByRef iTotal As Integer, ByVal pagingInfo As PagingInfo) As ContentReviewData()

        ' result starts as a zero-length array, so a caller gets an empty array rather than
        ' Nothing if the call fails and control returns.
        Dim db As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
        Dim result As ContentReviewData() = CType(System.Array.CreateInstance(GetType(ContentReviewData), 0), ContentReviewData())
        Dim perms_data As New PermissionData

        Try
            ' Administrators pass -1 as the user argument. Everyone else is limited to their own
            ' UserId. iTotal is passed ByRef and filled in by the data layer.
            If IsAllowed(0, 0, "users", "IsAdmin", 0) Then
                result = db.GetReviewTotals(Nothing, -1, MaxNumber, iTotal, pagingInfo)
            Else
                result = db.GetReviewTotals(Nothing, m_RequestInfo.UserId, MaxNumber, iTotal, pagingInfo)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Retrieves the content review totals
    ''' </summary>
    Public Function GetUserReviewTotals(ByVal UserID As Long, ByVal folderIDs As Long(), ByVal maxnumber As Integer, ByVal pagingInfo As PagingInfo) As ContentReviewData()
        ' i receives the total count from the data layer. This overload does not return that count
        ' to the caller.
        Dim db As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
        Dim i As Integer = 0
        Dim result As ContentReviewData() = CType(System.Array.CreateInstance(GetType(ContentReviewData), 0), ContentReviewData())

        Try
            result = db.GetReviewTotals(folderIDs, UserID, maxnumber, i, pagingInfo)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Retrieves the most active raters
    ''' </summary>
    Public Function GetMostActiveRaters(ByVal maxnumber As Integer) As Collection
        Dim db As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
        Dim result As New Collection
        Try
            ' A default TimeSpan has zero length. It is passed to the same data-layer call that
            ' the Period overload uses.
            result = db.GetMostActiveRaters(maxnumber, New TimeSpan())
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Retrieves the most active raters that have rated in a specified amount of time
    ''' </summary>
    Public Function GetMostActiveRaters(ByVal maxnumber As Integer, ByVal Period As TimeSpan) As Collection
        Dim db As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
        Dim result As New Collection
        Try
            result = db.GetMostActiveRaters(maxnumber, Period)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Builds a new ContentReviewData by assigning each listed property from crd. If building it
    ''' throws, for example when crd is Nothing, crd itself is returned.
    ''' </summary>
    Public Function CopyContentReviewData(ByVal crd As ContentReviewData) As ContentReviewData
        Dim result As ContentReviewData
        Try
            result = New ContentReviewData With {
                .AverageRating = crd.AverageRating,
                .ContentHTML = crd.ContentHTML,
                .ContentID = crd.ContentID,
                .ContentLanguage = crd.ContentLanguage,
                .ContentTitle = crd.ContentTitle,
                .ID = crd.ID,
                .NumberofRatings = crd.NumberofRatings,
                .RatingDate = crd.RatingDate,
                .Rating = crd.Rating,
                .State = crd.State,
                .UserAvatar = crd.UserAvatar,
                .UserComments = crd.UserComments,
                .UserDisplayName = crd.UserDisplayName,
                .UserFirstName = crd.UserFirstName,
                .UserID = crd.UserID,
                .UserLastName = crd.UserLastName,
                .Username = crd.Username,
                .VisitorID = crd.VisitorID
            }
        Catch ex As Exception
            Return crd
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Handles adding/editing a user's rating. Will either add or edit rating. 
    ''' </summary>
    Public Function ContentRatingAddEditRating(ByVal contentID As Long, ByVal visitorid As String, ByVal ratingValue As Integer, ByVal Approved As Boolean, Optional ByVal reviewtext As String = "") As ContentReviewData
        Dim createdNewReview As Boolean
        Dim ratingdata As New ContentReviewData
        Dim originalrating As ContentReviewData = Nothing
        Dim ratingcol As ContentReviewData() = CType(System.Array.CreateInstance(GetType(ContentReviewData), 0), ContentReviewData())
        createdNewReview = True
        Dim db As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)

        Try
            ' The lookup covers every review state for the caller and visitor. Only the first
            ' match is used.
            ratingcol = GetContentRating(0, contentID, m_RequestInfo.CallerId, EkEnumeration.ContentReviewState.All, visitorid, "")
            If ratingcol IsNot Nothing AndAlso ratingcol.Length > 0 Then
                originalrating = ratingcol(0)
                ' The edits go to a copy, so originalrating keeps the stored values that
                ' UpdateContentReview receives for comparison.
                ratingdata = CopyContentReviewData(originalrating)
                ' A rating first stored anonymously, with UserID 0, is claimed by a logged-in
                ' caller here.
                If (ratingdata.UserID = 0) And (m_RequestInfo.CallerId > 0) Then
                    ratingdata.UserID = m_RequestInfo.CallerId
                End If
                createdNewReview = False
            Else
                ratingdata = New ContentReviewData
                ratingdata.VisitorID = visitorid
                ratingdata.UserID = m_RequestInfo.CallerId
                ratingdata.ContentID = contentID
            End If
            ' A blank or whitespace-only reviewtext leaves the existing comments as they are.
            If reviewtext.Trim.Length > 0 Then
                ratingdata.UserComments = reviewtext
                ' Only an edited comment on an existing, unapproved save moves the review to
                ' UnapprovedReview. Otherwise the state is copied from the stored rating.
                If (Not Approved) AndAlso (Not originalrating Is Nothing) AndAlso (Not ratingdata Is Nothing) Then
                    If originalrating.UserComments <> ratingdata.UserComments Then
                        ratingdata.State = EkEnumeration.ContentReviewState.UnapprovedReview
                    End If
                End If
            End If
            ratingdata.Rating = ratingValue
            If (createdNewReview) Then
                ContentRatingAddRating(ratingdata.ContentID, ratingdata.VisitorID, ratingdata.Rating, ratingdata.UserComments, Approved)
            Else
                db.UpdateContentReview(ratingdata, originalrating)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return ratingdata
    End Function

    ''' <summary>
    ''' Returns a single rating.
    ''' </summary>
    ''' <param name="rating_id">ID of the rating.</param>
    ''' <returns>ContentReviewData object, empty if not found.</returns>
    Public Function GetContentRating(ByVal rating_id As Long) As ContentReviewData
        ' Looks up the rating by id alone. Zero ids and empty strings fill the other filters.
        Dim db As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
        Dim ratings As ContentReviewData() = CType(System.Array.CreateInstance(GetType(ContentReviewData), 0), ContentReviewData())
        Dim result As New ContentReviewData

        Try
            ratings = GetContentRating(rating_id, 0, 0, EkEnumeration.ContentReviewState.All, "", "")
            ' If the id is not found, the freshly constructed empty ContentReviewData is returned.
            If ratings.Length > 0 Then
                result = ratings(0)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return result
    End Function

    'Gets ReviewTotals for smart form views
    Public Function GetSmartFormReviewTotals(ByVal SmartFormIDlist() As Long, ByVal folderidlist() As Long) As Hashtable
        Dim db As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
        Dim result As Hashtable

        Try
            ' Returns the data layer's Hashtable unchanged. The result becomes Nothing if
            ' EkException.ThrowException returns control.
            result = db.GetSmartFormReviewTotals(SmartFormIDlist, folderidlist)
        Catch ex As Exception
            EkException.ThrowException(ex)
            result = Nothing
        End Try
        Return result
    End Function


    ''' <summary> Retrieves content review data based on searchtext. </summary>
    ''' <param name="SearchTerms">[String()]  Search Strings</param>
    ''' <param name="SearchType">[EkEnumeration.SearchTypes]   Type of search</param>
    ''' <param name="folderidlist">[Long()]  Folders to search in</param>
    ''' <param name="SmartFormIDlist">[Long()]  Forms to search in</param>
    ''' <param name="Results">[Long]   Highest number of results</param> 
    ''' <param name="sortby">[String]   Sorting</param> 
    ''' <returns>[ContentReviewData()]  Array of ContentReviewDatas, or Nothing.</returns>
    Public Function GetContentReviews(ByVal SearchTerms() As String, ByVal SearchType As Common.EkEnumeration.SearchTypes, ByVal folderidlist() As Long, ByVal SmartFormIDlist() As Long, ByVal Results As Long, Optional ByVal sortby As String = "") As ContentReviewData()
        Dim db As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
        Dim result As ContentReviewData()

        Try
            ' Only these fixed column expressions ever reach the data layer, so the caller's
            ' sortby text is never passed on. A trailing "-" selects descending order, the key is
            ' matched in any letter case, and an unknown key becomes an empty sort. For example,
            ' "Date-" becomes "content_rating_tbl.rating_date desc".
            If sortby <> "" Then
                Select Case sortby.ToLower()
                    Case "title"
                        sortby = "content.content_title asc"
                    Case "title-"
                        sortby = "content.content_title desc"
                    Case "date"
                        sortby = "content_rating_tbl.rating_date asc"
                    Case "date-"
                        sortby = "content_rating_tbl.rating_date desc"
                    Case "myrating"
                        sortby = "content_rating_tbl.user_rating asc"
                    Case "myrating-"
                        sortby = "content_rating_tbl.user_rating desc"
                    Case Else
                        sortby = ""
                End Select
            End If
            ' CInt narrows Results. A value outside the Int32 range throws OverflowException,
            ' which is then routed through EkException.ThrowException.
            result = db.GetContentReviews(SearchTerms, SearchType, folderidlist, SmartFormIDlist,
                                         CInt(Results), sortby)

        Catch ex As Exception
            EkException.ThrowException(ex)
            result = Nothing
        End Try
        Return result
    End Function


#End Region


End Class
