' Handles administration of integrated folders and metadata types, reads and saves a content
' item's metadata, and builds a page's merged meta tags. Each public Add or Delete method checks
' for administrator rights, either the users/IsAdmin permission or the Administrator role, and
' then hands off to a private p-prefixed twin that calls the EkContentRW data layer. Metadata
' editing follows the content's status. Editing may check the item out first, and saving writes to
' either the edit copy or the live metadata, depending on status and holder. GetPageMetadataEx
' loads each requested item, screens it, then merges values per metadata type into one tag string
' each. Most methods route caught exceptions through EkException.ThrowException.
Imports System.Text.RegularExpressions
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.EventLog
Imports Jallavik.Cms.CommonApi
Imports Jallavik.Cms.Content.Util
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Macro
Imports System.Collections.Generic


Partial Public Class EkContent
    Implements Jallavik.Cms.DataIO.IPermission

    ' this procedure adds a integrated folder data
    Public Function AddIntegratedFolder(ByVal integratedFolder As IntegratedFolderData) As Boolean
        Try
            Dim bAdd As Boolean

            ' Only an administrator may add. The generic users/IsAdmin check or Administrator role
            ' membership for the request's caller is enough, and anything else throws before the
            ' data layer is touched.
            bAdd = (IsAllowed(0, 0, "users", "IsAdmin", 0) OrElse IsARoleMember(EkEnumeration.CmsRoleIds.Administrator, m_RequestInfo.CallerId, False))

            If (bAdd = False) Then
                Throw (New Exception(GetMessage("com: user does not have permission")))
            End If
            AddIntegratedFolder = pAddIntegratedFolder(integratedFolder)
        Catch ex As Exception
            ' Permission failures thrown above are caught here too, so they take the same
            ' ThrowException path as data errors.
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Writes through a new EkContentRW bound to the current request. The Boolean is inverted from
    ''' the data call's result: a value above zero gives False, and zero or a negative number gives
    ''' True.
    ''' </summary>
    Private Function pAddIntegratedFolder(ByVal integratedFolder As IntegratedFolderData) As Boolean
        Dim dataObject As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
        Try
            If dataObject.AddIntegratedFolder(integratedFolder) > 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        Finally
            dataObject = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Uses the same administrator gate as AddIntegratedFolder. The Boolean comes unchanged from
    ''' the data layer's DeleteMetadataType.
    ''' </summary>
    Public Function DeleteMetadataType(ByVal ID As Long) As Boolean
        Try
            Dim del As Boolean
            del = (IsAllowed(0, 0, "users", "IsAdmin", 0) OrElse IsARoleMember(EkEnumeration.CmsRoleIds.Administrator, m_RequestInfo.CallerId, False))
            If (del = False) Then
                Throw (New Exception(GetMessage("com: user does not have permission")))
            End If
            DeleteMetadataType = pDeleteMetadataType(ID)
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
    End Function
    Private Function pDeleteMetadataType(ByVal ID As Long) As Boolean
        Try
            Dim dataObject As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
            pDeleteMetadataType = dataObject.DeleteMetadataType(ID)
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Uses the same administrator gate. The data layer's result is returned as is, with no check
    ''' here that the ID exists or is positive.
    ''' </summary>
    Public Function DeleteIntegratedFolder(ByVal ID As Long) As Boolean
        Try
            Dim del As Boolean
            del = (IsAllowed(0, 0, "users", "IsAdmin", 0) OrElse IsARoleMember(EkEnumeration.CmsRoleIds.Administrator, m_RequestInfo.CallerId, False))
            If (del = False) Then
                Throw (New Exception(GetMessage("com: user does not have permission")))
            End If
            DeleteIntegratedFolder = pDeleteIntegratedFolder(ID)
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
    End Function
    Private Function pDeleteIntegratedFolder(ByVal ID As Long) As Boolean
        Try
            Dim dataObject As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
            pDeleteIntegratedFolder = dataObject.DeleteIntegratedFolder(ID)
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        Finally
        End Try
    End Function

    Public Function GetMetadataToEdit(ByVal cId As Long) As Collection
        Dim cContentStatus As Collection = Nothing
        Dim cEditMetadata As Collection
        Dim dataObject As Jallavik.Cms.DataIO.EkContentRW
        Try
            If (IsAllowed(cId, 0, "content", "Edit", 0)) Then
                dataObject = New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
                cEditMetadata = dataObject.GetContentStatus(cId)
                ' pCheckContentOut runs before GetEditMetadata, so the metadata is read only after
                ' the checkout call has returned.
                If (CStr(cEditMetadata("ContentStatus")) = "A") Or (CStr(cEditMetadata("ContentStatus")) = "I") Then
                    pCheckContentOut(cId)
                    cContentStatus = dataObject.GetEditMetadata(cId)
                ElseIf ((CStr(cEditMetadata("ContentStatus")) = "O") And (CLng(cEditMetadata("CurrentUserID")) = m_iCallerId)) Then
                    cContentStatus = dataObject.GetEditMetadata(cId)
                Else
                    Throw New Exception(GetMessage("com: cannot edit content"))
                End If
                dataObject = Nothing
            Else
                Throw New Exception(GetMessage("com: user does not have permission"))
            End If
            Return (cContentStatus)
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        Finally
            cEditMetadata = Nothing
            dataObject = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Convenience overload that saves with bSkipPerformActionLog set to False.
    ''' </summary>
    Public Function UpdateMetaData(ByVal cMetaObj As Object) As Boolean
        Return Me.UpdateMetaData(cMetaObj, False)
    End Function

    ''' <summary>
    ''' Expects a 1-based collection of arrays shaped like the one the three-argument overload
    ''' builds. Permission and status are checked only for the content ID in element 2 of the first
    ''' entry.
    ''' </summary>
    Public Function UpdateMetaData(ByVal cMetaObj As Object, ByVal bSkipPerformActionLog As Boolean) As Boolean
        Dim cMetadata As New Collection
        Dim cContentStatus As Collection
        Dim dataObject As Jallavik.Cms.DataIO.EkContentRW
        Dim cMetaData2 As New Collection
        Dim cColWorkingList As New Collection
        Try
            Dim contentId As Long = CLng(cMetaObj(1)(2))
            If (IsAllowed(contentId, 0, "content", "Edit", 0)) Then
                dataObject = New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
                ' The input is prepared by pUpdateMetadataFix before the status is read, so the
                ' same prepared collection feeds whichever update runs below.
                cMetaData2 = pUpdateMetadataFix(cMetaObj, "", False)

                cContentStatus = dataObject.GetContentStatus(contentId)

                If (CStr(cContentStatus("ContentStatus")) = "O") And ((CLng(cContentStatus("CurrentUserID")) = m_iCallerId) Or (m_iCallerId = EkConstants.InternalAdmin)) Then
                    UpdateMetaData = dataObject.UpdateEditMetadata(cMetaData2)

                ElseIf (CStr(cContentStatus("ContentStatus")) = "S") And ((CLng(cContentStatus("CurrentUserID")) = m_iCallerId) Or (m_iCallerId = EkConstants.InternalAdmin)) Then
                    UpdateMetaData = dataObject.UpdateEditMetadata(cMetaData2)

                ElseIf (CStr(cContentStatus("ContentStatus")) = "I") And ((CLng(cContentStatus("CurrentUserID")) = m_iCallerId) Or (m_iCallerId = EkConstants.InternalAdmin)) Then
                    UpdateMetaData = dataObject.UpdateEditMetadata(cMetaData2)

                ElseIf (CStr(cContentStatus("ContentStatus")) = "A") Then
                    UpdateMetaData = dataObject.UpdateContentMetadata(cMetaData2)

                Else
                    Throw (New Exception(GetMessage("com: content not checked to user")))
                End If

                Dim objOpstat As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
                Dim cEventData As New Collection

                ' Each optional field is copied only when the status collection holds that key,
                ' because indexing a Collection by an absent key raises an error. ContentID is
                ' always added, from the local value.
                If EkFunctions.DoesKeyExist(cContentStatus, "ContentType") Then cEventData.Add(cContentStatus("ContentType"), "ContentType")
                cEventData.Add(contentId, "ContentID")
                If EkFunctions.DoesKeyExist(cContentStatus, "FolderID") Then cEventData.Add(cContentStatus("FolderID"), "FolderID")
                If EkFunctions.DoesKeyExist(cContentStatus, "ContentLanguage") Then cEventData.Add(cContentStatus("ContentLanguage"), "ContentLanguage")

                dataObject = Nothing

            Else
                Throw (New Exception(GetMessage("com: user does not have permission")))
            End If
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        Finally
            cContentStatus = Nothing
            dataObject = Nothing
            cMetaData2 = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Wraps a single value into the shape the object overload reads: a four-slot array, placed as
    ''' the only entry of a Collection. Slot 0 stays empty, and slots 1 to 3 hold the metadata type
    ''' ID, the content ID and the text. Slot 2 is where that overload reads the content ID from.
    ''' </summary>
    Public Function UpdateMetaData(ByVal contentID As Long, ByVal metadataId As Long, ByVal metaText As String) As Boolean
        Dim metaDataArray(3) As Object
        metaDataArray(1) = metadataId
        metaDataArray(2) = contentID
        metaDataArray(3) = metaText

        ' Declared as Object, so Add here and the later cMetaObj(1)(2) indexing are late-bound.
        Dim metadata As Object = New Collection
        metadata.Add(metaDataArray)
        Return Me.UpdateMetaData(metadata)
    End Function


    ''' <summary>
    ''' Forwards to GetPageMetadataEx with no change.
    ''' </summary>
    Public Function GetPageMetadata(ByVal MetadataRequest As PageMDRequest) As PageMetadataItems
        Return GetPageMetadataEx(MetadataRequest)
    End Function

    ''' <summary>
    ''' Returns one PageMetadataItem per metadata type of the first item that survives screening,
    ''' with each value merged across all surviving items. A missing or empty Items array returns an
    ''' empty result without touching the database.
    ''' </summary>
    Public Function GetPageMetadataEx(ByVal MetadataRequest As PageMDRequest) As PageMetadataItems
        'Builds the array of meta data items from the MetadataArray param
        Dim MetadataCtr, iCtr2 As Integer
        Dim cContent As New Collection
        Dim cEditContent As New Collection
        Dim returnCollection As New Collection
        Dim cIdList As New Collection
        Dim cIdItem As New Collection
        Dim dataObject As Jallavik.Cms.DataIO.EkContentRW
        Dim cGlobalColWorkingList As New Collection
        Dim metaStatus As New Collection
        Dim arMetadata() As String
        Dim TaggedText As String
        Dim arWords() As String
        Dim bFound As Boolean
        Dim iCtr3, iCtr4 As Integer
        Dim sFinalString As String

        Dim meta As PageMetadataItems

        Try
            Dim SaveContentLanguage As Long
            ' The request language is switched while private items are checked, so the caller's
            ' value is kept here and put back after the loop.
            SaveContentLanguage = m_RequestInfo.ContentLanguage
            Dim sMsg As String = ""
            Dim bReadOnly As Boolean = False

            If (MetadataRequest.Items Is Nothing) Then
                bReadOnly = True
            ElseIf (MetadataRequest.Items.Length = 0) Then
                bReadOnly = True
            End If

            If bReadOnly Then
                meta = New PageMetadataItems
                meta.Items = (New PageMetadataItem() {})
                Return meta
            End If

            Dim bPreviewMode As Boolean = MetadataRequest.PreviewMode
            Dim DoesContentMetataExist As Boolean


            ' Each request item becomes a small collection of ContentID and ExclusionList, stored
            ' in cIdList keyed by its ID. A repeated ID in the request makes Add fail on the
            ' duplicate key. A new collection is created each pass, so the entries do not share
            ' one object.
            For MetadataCtr = 0 To (MetadataRequest.Items.Length - 1)
                cContent.Add(MetadataRequest.Items(MetadataCtr).ID, "ContentID")
                cContent.Add(MetadataRequest.Items(MetadataCtr).ExclusionList, "ExclusionList")
                cIdList.Add(cContent, cContent("ContentID"))
                cContent = Nothing
                cContent = New Collection
            Next
            dataObject = New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
            'GetsMetadata Items for Specific Content ID's
            For Each cIdItem In cIdList
                ' IDs of zero or less are not loaded. An empty GetContentByID result likewise adds
                ' no metadata.
                If sMsg = "" AndAlso cIdItem("ContentID") > 0 Then

                    cContent = dataObject.GetContentByID(CLng(cIdItem("ContentID")), True, False, True)
                    If cContent.Count Then
                        ' Only metadata types allowed for the item's folder are kept. An item with
                        ' none left is removed from cIdList in the Else branch below.
                        Dim metaCollectionByFolder As Collection = FilterContentMetadataByFolder(cContent("ContentMetadata"), CLng(cContent("FolderID")))
                        If metaCollectionByFolder.Count Then
                            cContent.Remove("ContentMetadata")
                            cContent.Add(metaCollectionByFolder, "ContentMetadata")
                            DoesContentMetataExist = True

                            Dim bEndDateExist As Boolean = False
                            Dim bEditEndDateExist As Boolean = False
                            ' The True result is remembered and, in preview mode, removes the item
                            ' below.
                            If (pCheckEndDate_action(cContent, False)) Then
                                bEndDateExist = True
                            End If

                            ' For private content, the ReadOnly check runs in the item's own
                            ' language, which is why ContentLanguage is switched. An item the
                            ' caller cannot read is removed and skipped.
                            If CBool(cContent("PrivateContent")) Then
                                m_RequestInfo.ContentLanguage = CLng(cContent("ContentLanguage"))
                                bReadOnly = IsAllowed(CLng(cContent("ContentID")), 0, "content", "ReadOnly", 0)
                                If sMsg.Length > 0 Then
                                    Throw (New System.Exception(sMsg))
                                End If
                                If Not bReadOnly Then
                                    cIdList.Remove(CStr(cIdItem("ContentID")))
                                    DoesContentMetataExist = False
                                End If
                            End If
                            If DoesContentMetataExist = True Then
                                'If flipper is in preview mode then get the content from edit content table
                                'and check for start/end dates.
                                If (bPreviewMode And cContent("ContentStatus") <> "A") Then
                                    cEditContent = dataObject.GetEditContent(CLng(cIdItem("ContentID")))
                                    If (sMsg = "" And Not cEditContent.Count = 0) Then

                                        ' add metadata from temptable_metadata to collection
                                        cContent.Remove("ContentMetadata")
                                        cContent.Add(cEditContent("ContentMetadata"), "ContentMetadata")

                                        ' check the start/end date here
                                        If (pCheckEndDate_action(cEditContent, False)) Then
                                            bEditEndDateExist = True
                                        End If
                                    End If
                                End If
                                ' In preview mode, either date flag drops the item. Outside
                                ' preview, an item whose Published value is 0 drops. Example: with
                                ' preview on, an edit copy that is flagged causes removal even if
                                ' the live copy is not. With preview off and Published 1, the item
                                ' is kept whatever its dates.
                                If (bPreviewMode And bEditEndDateExist) Or
                                    (bPreviewMode And bEndDateExist) Or
                                    (Not bPreviewMode And Convert.ToInt32(cContent("Published")) = 0) Then
                                    cIdList.Remove(CStr(cIdItem("ContentID")))
                                Else
                                    'add to global hash table
                                    cGlobalColWorkingList.Add(cContent("ContentMetadata"), CStr(cIdItem("ContentID")))
                                End If
                            End If
                        Else
                            cIdList.Remove(CStr(cIdItem("ContentID")))
                        End If
                    End If
                End If
            Next

            m_RequestInfo.ContentLanguage = SaveContentLanguage

            Dim col As Collection
            ' Exclusion lists blank the MetaText of matching types rather than removing them.
            ' Names are compared trimmed and case-insensitively. Exit For leaves only the inner
            ' loop, so just the first matching entry per excluded name is blanked, and the entry
            ' keeps its key for the per-type lookups below.
            For Each col In cIdList
                If col("ExclusionList") IsNot Nothing AndAlso cGlobalColWorkingList.Count > 0 Then
                    For index As Integer = 0 To col("ExclusionList").Length - 1
                        Dim exclude As String = col("ExclusionList")(index)

                        For i As Integer = 1 To cGlobalColWorkingList(CStr(col("ContentID"))).Count
                            Dim eachcol As New Collection
                            eachcol = cGlobalColWorkingList(CStr(col("ContentID"))).Item(i)
                            If (LCase(Trim(exclude)) = LCase(Trim(eachcol("MetaTypeName")))) Then
                                eachcol.Remove("MetaText")
                                eachcol.Add("", "MetaText")
                                Exit For
                            End If

                        Next
                    Next
                End If

            Next

            meta = New PageMetadataItems()
            meta.Items = (New PageMetadataItem() {})

            'This sets up the final dimension based on the number of rows returned
            Dim finaldimOffset As Integer = 0
            ' The result array is sized from the first item's metadata count, so the set and order
            ' of output types follow that item.
            If cGlobalColWorkingList.Count Then
                meta.Items = New PageMetadataItem(cGlobalColWorkingList(1).Count - 1) {}


                For Each listCollection As Collection In cGlobalColWorkingList(1)
                    'starts the array for metadata items that can have duplicates and carries over the type settings
                    Dim arMetadataItems As String()
                    ' Slot 0 stays unused. Slots 1 to Count hold each item's MetaText for the
                    ' current type, looked up by MetaTypeID, so every item's metadata collection
                    ' must be keyed by each type ID the first item has.
                    ReDim arMetadataItems(cGlobalColWorkingList.Count)
                    'For each item that was found it adds one step to the dimension of the array
                    For iCtr2 = 1 To cGlobalColWorkingList.Count
                        arMetadataItems(iCtr2) = cGlobalColWorkingList(iCtr2)(CStr(listCollection("MetaTypeID")))("MetaText")
                    Next

                    TaggedText = ""
                    'This loops through based on separators in the arrays built above and strips duplicates if the options are set
                    For iCtr2 = 1 To cGlobalColWorkingList.Count

                        'Built starting array based on the splitting of the metadata based on the separators.
                        arMetadata = Split(System.Web.HttpUtility.HtmlDecode(arMetadataItems(iCtr2)), listCollection("MetaSeparator"))
                        'Trims the split up string so that no extra spaces exist
                        For iCtr3 = LBound(arMetadata) To UBound(arMetadata)
                            ' Pieces come from the HTML-decoded text split on the type's own
                            ' separator. Trimming them here lets the duplicate test compare bare
                            ' words.
                            arMetadata(iCtr3) = Trim(arMetadata(iCtr3))
                        Next

                        'This pieces apart when remove duplicates if option is checked.
                        If (Len(TaggedText) > 0) And listCollection("MetaRemoveDuplicates") Then
                            'This splits apart the metadata into unique strings
                            arWords = Split(TaggedText, listCollection("MetaSeparator"))
                            'This loops through the array of the new metadata that is being added
                            For iCtr3 = LBound(arMetadata) To UBound(arMetadata)
                                'This loops through the existing unique string array
                                For iCtr4 = LBound(arWords) To UBound(arWords)
                                    ' With duplicate removal on, each new piece is blanked if it
                                    ' matches any word already in TaggedText, exactly or ignoring
                                    ' case as MetaCaseSensitive says. Example with separator ';',
                                    ' case-insensitive: 'a; b' builds 'a; b'. Then 'B; c' gives
                                    ' 'B' and 'c'; 'B' matches ' b' once trimmed and is blanked,
                                    ' leaving 'a; b; c'.
                                    bFound = False
                                    'If a match is found then the metadata word is changed to an empty string
                                    If (listCollection("MetaCaseSensitive")) Then
                                        If (arMetadata(iCtr3) = Trim(arWords(iCtr4))) Then
                                            bFound = True
                                        End If
                                    Else
                                        If (LCase(arMetadata(iCtr3)) = Trim(LCase(arWords(iCtr4)))) Then
                                            bFound = True
                                        End If
                                    End If
                                    If (bFound) Then
                                        arMetadata(iCtr3) = ""
                                    End If
                                Next
                            Next
                        End If

                        'Rebuilds the new metadata text
                        For iCtr3 = LBound(arMetadata) To UBound(arMetadata)
                            ' Empty pieces, including blanked duplicates, are skipped. CR and LF
                            ' become spaces so a value never spans lines in the emitted tag.
                            ' Pieces are joined with the separator plus one space.
                            If (Len(arMetadata(iCtr3)) > 0) Then
                                arMetadata(iCtr3) = Replace(arMetadata(iCtr3), Chr(13), " ")
                                arMetadata(iCtr3) = Trim(Replace(arMetadata(iCtr3), Chr(10), " "))
                                If (Len(TaggedText) > 0) Then
                                    TaggedText = TaggedText & listCollection("MetaSeparator") & " " & arMetadata(iCtr3)
                                Else
                                    TaggedText = arMetadata(iCtr3)
                                End If
                            End If
                        Next
                    Next

                    'Built the string for adding the meta tags and titles
                    If (Len(TaggedText) > 0) And (listCollection("MetaTagType") <> 100) And Not IsEnhancedMetadataType(listCollection("MetaTagType")) Then
                        ' Tag text is built only when something survived, the type is not 100 and
                        ' it is not an enhanced type; otherwise FormattedValue is empty. The
                        ' merged text, decoded above, is HTML-encoded once here.
                        Dim encodedText As String = System.Web.HttpUtility.HtmlEncode(TaggedText)
                        ' A non-zero MetaTagType gives a meta element, with MetaNameTitle written
                        ' directly before the opening quote, so it must carry that attribute text
                        ' itself. Zero gives an element named after the type: type 'title' with
                        ' text 'a & b' yields '<title>a &amp; b</title>' followed by CRLF.
                        If listCollection("MetaTagType") Then
                            sFinalString = "<" & "meta " & listCollection("MetaNameTitle") & """" & listCollection("MetaTypeName") & """ content=""" & encodedText & """ />" & Chr(13) & Chr(10)
                        Else
                            sFinalString = "<" & listCollection("MetaTypeName") & ">" & encodedText & "</" & listCollection("MetaTypeName") & ">" & Chr(13) & Chr(10)
                        End If

                    Else
                        sFinalString = ""
                    End If

                    meta.Items(finaldimOffset) = New PageMetadataItem()
                    meta.Items(finaldimOffset).Name = (listCollection("MetaTypeName"))
                    meta.Items(finaldimOffset).FormattedValue = sFinalString
                    ' Value is the first item's own MetaText for this type, blank if excluded, not
                    ' the merged TaggedText.
                    meta.Items(finaldimOffset).Value = listCollection("MetaText")
                    finaldimOffset += 1
                Next
            End If

            Return (meta)
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        Finally
            cContent = Nothing
            cEditContent = Nothing
            cIdList = Nothing
            cIdItem = Nothing
            dataObject = Nothing
            cGlobalColWorkingList = Nothing
        End Try

        ' Reached only if EkException.ThrowException returns instead of throwing.
        Return Nothing
    End Function

End Class
