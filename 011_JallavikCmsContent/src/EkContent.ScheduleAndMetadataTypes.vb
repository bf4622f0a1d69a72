' Runs scheduled publishing, deletion and expiry checks for content items, and reads and writes
' metadata type and integrated folder definitions for EkContent. DoScheduledContent loads each
' item in its own language through EkContentRW and passes its status and go-live value to
' pCheckGoLive, which publishes or deletes the item once its scheduled time has passed; the loop
' then checks the end date to decide whether to call RefreshSchedule. Most public metadata members
' check the caller with IsAllowed or IsARoleMember before reading or writing, usually through a
' private p-prefixed counterpart that builds an EkContentRW on the current m_RequestInfo.
' Language, caller and preview state all live on the shared m_RequestInfo, so the scheduling loops
' change it per item and restore the saved values afterwards.
#Region "Imports"

Imports Jallavik.Cms.Common
Imports System.Collections.Generic
Imports Jallavik.Cms.BusinessObject
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Framework.Content
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Instrumentation
Imports Jallavik.Cms.Framework.Organization
Imports Jallavik.Cms.Extensibility.Events
Imports Jallavik.Cms.ObjectFactory
Imports Jallavik.Cms.Search
Imports Jallavik.Cms.Search.Expression
Imports System.Linq

#End Region

Partial Public Class EkContent
    Implements Jallavik.Cms.DataIO.IPermission

#Region "Variables, Objects, Constructors"

    ''' <summary>
    ''' Acts on one item whose state is "P" or "D". Once the go-live value is reached, it publishes
    ''' the item (then reindexes it and marks subscribers notified) or deletes it. Returns 1 when an
    ''' action ran, and 0 when the item is not due or is in any other state.
    ''' </summary>
    Private Function pCheckGoLive(ByVal ContentState As String, ByVal ContentID As Long, ByVal ContentGoLive As Object) As Long
        Try
            Dim lCheckGoLive As Long
            Dim sTempDate As Date
            Dim ekIndx As New EkXmlIndexing(m_RequestInfo)

            lCheckGoLive = 0

            If ContentState = "P" Then '"pending"
                ' An empty go-live value is treated as now, so a pending item with no schedule is
                ' published on the first check.
                If Len(ContentGoLive) Then
                    sTempDate = Jallavik.Cms.Common.EkFunctions.ReadDbDate(ContentGoLive)
                Else
                    sTempDate = Date.UtcNow
                End If
                ' Example: with go-live at 08:00 UTC and a run at 08:05 UTC the test holds and
                ' publishing goes ahead; a run at 07:55 does nothing and the item waits for a
                ' later run.
                If Date.UtcNow >= sTempDate Then
                    lCheckGoLive = -pPublish(ContentID, -1, Nothing)
                    ekIndx.IndexDoc(ContentID, False)
                    UpdateAsSubscriptionNotified(ContentID)
                    lCheckGoLive = 1
                End If
            ElseIf ContentState = "D" Then '"scheduled for deletion"
                ' Deletion reads its due time from the same go-live value as publishing, and an
                ' empty value again means delete now.
                If Len(ContentGoLive) Then
                    sTempDate = Jallavik.Cms.Common.EkFunctions.ReadDbDate(ContentGoLive)
                Else
                    sTempDate = Date.UtcNow
                End If
                If Date.UtcNow >= sTempDate Then
                    lCheckGoLive = -pDeletev2_0(ContentID)
                    lCheckGoLive = 1
                End If
            End If
            Return lCheckGoLive
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return 1
        End Try
    End Function
    ''' <summary>
    ''' Any error from the write is swallowed, so a failure to set the flag does not stop the
    ''' publish path in pCheckGoLive.
    ''' </summary>
    Public Sub UpdateAsSubscriptionNotified(contentId As Long)
        Try
            Dim cntRw As New EkContentRW(m_RequestInfo)
            cntRw.UpdateAsSubscriptionNotified(contentId)
        Catch ex As Exception
            'nothing
        End Try
    End Sub
    ''' <summary>
    ''' Uses the same due-time test as pCheckGoLive but has no side effects. Gives True only for
    ''' states "D" or "P" whose go-live value is empty or not later than the current UTC time; every
    ''' other state gives False.
    ''' </summary>
    Private Function CanGoLive(ByVal sContentState As String, ByVal sGoLiveDate As Object) As Boolean
        Dim sTempDate As Date
        CanGoLive = False
        If sContentState = "D" Or sContentState = "P" Then '"scheduled for deletion" and pending
            If Len(sGoLiveDate) Then
                sTempDate = Jallavik.Cms.Common.EkFunctions.ReadDbDate(sGoLiveDate)
            Else
                sTempDate = Date.UtcNow
            End If
            CanGoLive = (Date.UtcNow >= sTempDate)
        End If
    End Function

    ''' <summary>
    ''' IDs and Langs are parallel arrays: Langs(i) is the language used to load IDs(i), so Langs
    ''' needs at least as many entries as IDs.
    ''' </summary>
    Public Sub DoScheduledContent(ByVal IDs() As Long, ByVal Langs() As Integer)
        Dim contRW As New EkContentRW(m_RequestInfo)
        Dim i As Integer
        Dim lngStoreCallerId As Long
        Dim lngStoreUserId As Long
        Dim bStorePreview As Boolean
        Dim intStoreLang As Integer
        Dim GetTime As Date
        Dim contInfo As Collection
        intStoreLang = m_RequestInfo.ContentLanguage
        lngStoreCallerId = m_RequestInfo.CallerId
        lngStoreUserId = m_RequestInfo.UserId
        bStorePreview = m_RequestInfo.PreviewMode
        ' For the whole loop the request runs under this fixed caller and user id with preview
        ' mode on. The original language, caller, user and preview values are saved just above
        ' and restored when the loop ends, also when it fails.
        m_RequestInfo.CallerId = EkConstants.InternalAdmin
        m_RequestInfo.UserId = EkConstants.InternalAdmin
        m_RequestInfo.PreviewMode = True
        Try
        For i = 0 To IDs.Length - 1
            ' The request language is switched per entry before the load, because GetContentToShow
            ' is handed m_RequestInfo rather than a language argument.
            m_RequestInfo.ContentLanguage = Langs(i)
            contInfo = contRW.GetContentToShow(IDs(i), CType(-1, EkEnumeration.CMSContentSubtype), False)

            ' The result of pCheckGoLive is not used, and the end-date test below runs on the
            ' values loaded before any publish or delete happened.
            pCheckGoLive(contInfo("ContentStatus"), IDs(i), contInfo("GoLive"))
            If False = Information.IsDBNull(contInfo("enddate")) Then
                GetTime = Date.UtcNow
                If False = Information.IsDBNull(contInfo("enddateaction")) Then
                    ' Items with no end date, with no end-date action, or with an action of 3 or 0
                    ' are skipped; any other action value goes on to the expiry test.
                    If Not (contInfo("enddateaction") = CType(3, EkEnumeration.CMSEndDateAction) Or contInfo("enddateaction") = CType(0, EkEnumeration.CMSEndDateAction)) Then
                        ' Only the date parts of now and EndDate are compared, so an end time of
                        ' 23:00 already counts as reached from the start of that same day. The
                        ' item must also have no go-live value or be past it, so an item that is
                        ' not yet live is not expired.
                        If GetTime.Date >= Convert.ToDateTime(contInfo("EndDate")).Date And (Information.IsDBNull(contInfo("GoLive")) OrElse GetTime > Convert.ToDateTime(contInfo("GoLive"))) Then
                            RefreshSchedule("Expired")
                        End If
                    End If
                End If
            End If
        Next
        Finally
        ' Because this runs in Finally, a failure on one item cannot leave later work in this
        ' request running as the internal admin in preview mode.
        m_RequestInfo.ContentLanguage = intStoreLang
        m_RequestInfo.CallerId = lngStoreCallerId
        m_RequestInfo.UserId = lngStoreUserId
        m_RequestInfo.PreviewMode = bStorePreview
        End Try
    End Sub


    ''' <summary>
    ''' Sends each id to the indexer one at a time with True as the second argument, unlike the
    ''' False passed after publishing in pCheckGoLive. An empty array does nothing.
    ''' </summary>
    Public Sub IndexContent(ByVal IDs() As Long)
        Dim ekIndx As New EkXmlIndexing(m_RequestInfo)
        For Each id In IDs
            ekIndx.IndexDoc(id, True)
        Next
    End Sub

    ''' <summary>
    ''' Returns -1 when the end-date value is set and already reached, because assigning True to a
    ''' Long gives -1 in VB. Returns 0 when the value is empty or still in the future. ContentState
    ''' and ContentID are not read.
    ''' </summary>
    Private Function pCheckEndDate(ByVal ContentState As String, ByVal ContentID As Long, ByVal ContentEndDate As Object) As Long
        Dim lCheckEndDate As Long = 0
        Try
            Dim sTempDate As Date
            lCheckEndDate = 0
            If Len(ContentEndDate) Then
                sTempDate = Jallavik.Cms.Common.EkFunctions.ReadDbDate(ContentEndDate)
                If Date.UtcNow >= sTempDate Then
                    lCheckEndDate = True
                End If
            Else
                lCheckEndDate = 0
            End If
            Return lCheckEndDate

        Catch ex As Exception
            EkException.ThrowException(ex)

        End Try
    End Function
    ''' <summary>
    ''' Loads each item in its Langs entry and passes the whole record, with doEndDate, to
    ''' pCheckEndDate_action. Unlike DoScheduledContent, it keeps the caller, user and preview
    ''' settings of the request and only switches the language, setting it back after each item.
    ''' </summary>
    Public Sub DoEndDateAction(ByVal IDs() As Long, ByVal Langs() As Integer, Optional ByVal doEndDate As Boolean = False)
        Dim contRW As New EkContentRW(m_RequestInfo)
        Dim i As Integer
        Dim intStoreLang As Integer
        Dim contInfo As Collection

        intStoreLang = m_RequestInfo.ContentLanguage
        For i = 0 To IDs.Length - 1
            m_RequestInfo.ContentLanguage = Langs(i)
            contInfo = contRW.GetContentToShow(IDs(i), CType(-1, EkEnumeration.CMSContentSubtype), False)
            pCheckEndDate_action(contInfo, doEndDate)
            m_RequestInfo.ContentLanguage = intStoreLang
        Next
    End Sub
#End Region
#Region "Metadata"

    ''' <summary>
    ''' Requires a logged-in user and passes language 0 straight to EkContentRW, without the
    ''' request-language substitution that pGetMetadataTypes applies.
    ''' </summary>
    Public Function GetContentMetadataTypes(ByVal OrderBy As String) As ContentMetaData()
        Dim Data() As ContentMetaData = Nothing

        Try
            If (IsAllowed(0, 0, "users", "IsLoggedIn", 0) = False) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            End If
            Data = (New EkContentRW(m_RequestInfo)).GetContentMetadataTypes(OrderBy, 0)

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try
        Return Data
    End Function

''' <summary>
''' Makes the same login check as GetContentMetadataTypes but returns a Collection and goes through
''' pGetMetadataTypes, where language 0 becomes the request language.
''' </summary>
Public Function GetMetadataTypes(OrderBy As String) As Collection
Dim Data As Collection = Nothing
Try
If (IsAllowed(0, 0, "users", "IsLoggedIn", 0) = False) Then
	Throw New Exception(GetMessage("com: user does not have permission"))
End If
Data = pGetMetadataTypes(OrderBy, 0)
Catch ex As Exception
EkException.ThrowException(ex)
End Try
Return Data
End Function

''' <summary>
''' A Language of 0 means the current request content language. Example: with ContentLanguage 7 and
''' Language 0 the types for 7 are read, while Language 9 reads 9 whatever the request holds.
''' </summary>
Private Function pGetMetadataTypes(OrderBy As String, Optional ByVal Language As Integer = 0) As Collection
Dim Data As Collection = Nothing
Dim lang As Integer
If Language = 0 Then
lang = Me.RequestInformation.ContentLanguage
Else
lang = Language
End If
Try
Data = (New EkContentRW(m_RequestInfo)).GetMetadataTypes(OrderBy, lang)
Catch ex As Exception
EkException.ThrowException(ex)
Finally
End Try
Return Data
End Function

    Public Function GetIntegratedFolders() As IntegratedFolderData()
        Dim data As IntegratedFolderData() = Nothing
        Try
            If (IsAllowed(0, 0, "users", "IsLoggedIn", 0) = False) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            End If
            data = pGetIntegratedFolders()
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return data
    End Function
    Private Function pGetIntegratedFolders() As IntegratedFolderData()

        Dim data As IntegratedFolderData() = Nothing
        Try
            data = (New EkContentRW(m_RequestInfo)).GetIntegratedFolders()
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try
        Return data
    End Function
    ''' <summary>
    ''' True only when the type exists, its MetaTagType is 100 or above, and MetaAllowSearch is set;
    ''' for example, tag type 101 with search allowed gives True and tag type 5 gives False. When no
    ''' row is found, the function ends without a Return and so yields False.
    ''' </summary>
    Public Function IsMetadataSearchableByID(ByVal TypeID As Long) As Boolean
        Dim Data As Collection
        Dim metaType As Integer
        Try
            Data = (New EkContentRW(m_RequestInfo)).GetMetadataTypeByID(TypeID)
            If (Data.Count > 0) Then
                metaType = System.Convert.ToInt32(Data("MetaTagType"))
                ' And is VB's non-short-circuit operator, so MetaAllowSearch is read and converted
                ' even when the tag type is below 100.
                Return ((metaType >= 100) And Data("MetaAllowSearch"))
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' The result is set to 0 before the login check, so 0 is what remains if the lookup never
    ''' assigns a value.
    ''' </summary>
    Public Function GetMetadataTypeId(ByVal MetaName As String, ByVal metaLanguage As Integer, Optional ByVal MetaObjectTypeId As Long = 0) As Long
        GetMetadataTypeId = 0
        Try
            If (IsAllowed(0, 0, "users", "IsLoggedIn", 0) = False) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            End If
            Try
                GetMetadataTypeId = (New EkContentRW(m_RequestInfo)).GetMetaTypeIdFromName(MetaName, metaLanguage, MetaObjectTypeId)
            Catch ex As Exception
                EkException.ThrowException(ex)
            Finally
            End Try
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function
    ''' <summary>
    ''' Reading a single type is open to more callers than changing one: a logged-in folder user is
    ''' enough here, while UpdateMetadataTypeByID needs user admin or AdminMetadata membership.
    ''' </summary>
    Public Function GetMetadataTypeByID(ByVal TypeID As Long) As Collection
        Dim Data As Collection = Nothing
        Try
            ' Access is granted if any one of these holds: folder admin, logged-in for
            ' folders, or membership in AdminXliff or AdminMetadata.
            If (Not (IsAllowed(0, 0, "folder", "IsAdmin", 0) OrElse IsAllowed(0, 0, "folder", "IsLoggedIn", 0) OrElse Me.IsARoleMember(EkEnumeration.CmsRoleIds.AdminXliff, m_RequestInfo.CallerId, False) OrElse Me.IsARoleMember(EkEnumeration.CmsRoleIds.AdminMetadata, m_RequestInfo.CallerId, False))) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            End If
            Data = pGetMetadataTypeByID(TypeID)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return Data
    End Function
    Private Function pGetMetadataTypeByID(ByVal TypeID As Long) As Collection
        Dim Data As Collection = Nothing
        Try
            Data = (New EkContentRW(m_RequestInfo)).GetMetadataTypeByID(TypeID)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try
        Return Data
    End Function
    Public Function GetIntegratedFolderByID(ByVal TypeID As Long) As IntegratedFolderData
        Dim data As IntegratedFolderData = Nothing
        Try
            ' Access requires folder admin or membership in AdminMetadata.
            If (Not IsAllowed(0, 0, "folder", "IsAdmin", 0) AndAlso Not (Me.IsARoleMember(EkEnumeration.CmsRoleIds.AdminMetadata, m_RequestInfo.CallerId, False))) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            End If
            data = pGetIntegratedFolderByID(TypeID)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return data
    End Function
    Private Function pGetIntegratedFolderByID(ByVal TypeID As Long) As IntegratedFolderData
        Dim data As IntegratedFolderData = Nothing
        Try
            data = (New EkContentRW(m_RequestInfo)).GetIntegratedFolderByID(TypeID)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try
        Return data
    End Function
    ''' <summary>
    ''' Wraps one value for the collection-based UpdateMetaData overload. Slot 0 of the four-slot
    ''' array stays empty, slots 1 to 3 hold MetaID, ContentID and MetaText, and the array is stored
    ''' under the key "0".
    ''' </summary>
    Public Function UpdateMetaData(ByVal ContentID As Integer, ByVal MetaID As Integer, ByVal MetaText As String) As Boolean
        Dim arrMeta(3) As Object
        arrMeta(1) = MetaID
        arrMeta(2) = ContentID
        arrMeta(3) = MetaText
        ' colMeta is typed Object, so the call below is bound at run time to the overload that
        ' accepts the collection.
        Dim colMeta As Object = New Collection
        colMeta.Add(arrMeta, 0)
        Return UpdateMetaData(colMeta)
    End Function

    ' Updates Metadata Type based on TypeID
    Public Function UpdateMetadataTypeByID(ByVal cType1 As Collection) As Boolean
        Try
            ' Access requires user admin or membership in AdminMetadata. The same check guards every
            ' metadata and folder write in this region.
            If (Not IsAllowed(0, 0, "users", "IsAdmin", 0) AndAlso Not (Me.IsARoleMember(EkEnumeration.CmsRoleIds.AdminMetadata, m_RequestInfo.CallerId, False))) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            End If
            Return pUpdateMetadataTypeByID(cType1)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

    End Function
    ''' <summary>
    ''' The incoming collection is not stored as it is: pFixMetaData produces the collection that
    ''' EkContentRW writes, and Nothing is passed as the second argument.
    ''' </summary>
    Private Function pUpdateMetadataTypeByID(ByVal cType1 As Collection) As Boolean
        Dim data As New Collection
        Try
            Dim rw As New EkContentRW(m_RequestInfo)
            data = pFixMetaData(cType1)
            Return rw.UpdateMetadataTypeByID(data, Nothing)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            data = Nothing
        End Try
    End Function
    Public Function UpdateIntegratedFolderByID(ByVal integratedFolder As IntegratedFolderData) As Boolean
        Try
            If (Not IsAllowed(0, 0, "users", "IsAdmin", 0) AndAlso Not (Me.IsARoleMember(EkEnumeration.CmsRoleIds.AdminMetadata, m_RequestInfo.CallerId, False))) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            End If
            Return pUpdateIntegratedFolderByID(integratedFolder)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

    End Function
    Private Function pUpdateIntegratedFolderByID(ByVal integratedFolder As IntegratedFolderData) As Boolean
        Try
            Return (New EkContentRW(m_RequestInfo)).UpdateIntegratedFolderByID(integratedFolder)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try

    End Function
    ' Adds Metadata Type
    Public Function AddMetadataType(ByRef cType1 As Collection) As Boolean
        Try
            If (Not IsAllowed(0, 0, "users", "IsAdmin", 0) AndAlso Not (Me.IsARoleMember(EkEnumeration.CmsRoleIds.AdminMetadata, m_RequestInfo.CallerId, False))) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            End If
            ' pAddMetadataType returns False on success and True when no new id came back. On
            ' success, cType1 is replaced through ByRef with the collection that was stored.
            Return pAddMetadataType(cType1)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

    End Function
    Private Function pAddMetadataType(ByRef cType1 As Collection) As Boolean
        Dim data As New Collection
        Dim subData As New Collection
        Dim metaType As New Collection
        Try
            Dim lang As Integer
            Dim nameCase As String
            ' A missing MetaLanguage or a value of 0 falls back to the request language. The same
            ' rule is applied again when the value is stored below, so the duplicate check and the
            ' stored row use one language.
            If (Jallavik.Cms.Common.EkFunctions.DoesKeyExist(cType1, "MetaLanguage") AndAlso CInt(cType1("MetaLanguage")) <> 0) Then
                lang = CInt(cType1("MetaLanguage"))
            Else
                lang = m_RequestInfo.ContentLanguage
            End If
            subData = pGetMetadataTypes("name", lang)
            ' Names are compared trimmed and lower-cased against the types returned for that
            ' language, so " Keywords" and "keywords" clash, while the same name in another
            ' language passes.
            For Each metaType In subData
                If LCase(Trim(metaType("MetaTypeName"))) = LCase(Trim(cType1("MetaTypeName"))) Then
                    Throw New Exception(GetMessage("com: metadata type already exists"))
                End If
            Next
            Dim sync As New EkContentRW(m_RequestInfo)

            ' The caller's MetaTypeID is copied here but is replaced by the id returned from
            ' AddMetadataType on success.
            data.Add(CLng(cType1("MetaTypeID")), "MetaTypeID", Nothing, Nothing)
            If (Len(Trim(CStr(cType1("MetaTypeName")))) = 0) Then
                Throw New Exception(GetMessage("com: meta name required"))
            Else
                data.Add(Trim(CStr(cType1("MetaTypeName"))), "MetaTypeName", Nothing, Nothing)
            End If
nameCase = Convert.ToString(cType1("MetaNameTitle")).Trim()
            ' An empty MetaNameTitle gets a default based on tag type: 100 or above becomes
            ' "text", anything lower becomes "name=". For example, tag type 2 with a blank title
            ' stores "name=".
            If Convert.ToInt32(cType1("MetaTagType")) >= 100 Then
                If (nameCase.Length = 0) Then
                    nameCase = "text"
                End If
            Else
	If (nameCase.Length = 0) Then
		nameCase = "name="
	End If
            End If
            data.Add(nameCase, "MetaNameTitle", Nothing, Nothing)
            data.Add(Trim(CStr(cType1("MetaDefault"))), "MetaDefault", Nothing, Nothing)
            data.Add(Trim(CStr(cType1("MetaSelectableText"))), "MetaSelectableText", Nothing, Nothing)

            If (Jallavik.Cms.Common.EkFunctions.ConvertToInt(CBool(cType1("MetaRequired")))) Then
                data.Add(True, "MetaRequired", Nothing, Nothing)
            Else
                data.Add(False, "MetaRequired", Nothing, Nothing)
            End If
            ' MetaTagType keeps its number when it is nonzero, but 0 is stored as the Boolean
            ' False rather than as 0.
            If (CLng(cType1("MetaTagType"))) Then
                data.Add(CLng(cType1("MetaTagType")), "MetaTagType", Nothing, Nothing)
            Else
                data.Add(False, "MetaTagType", Nothing, Nothing)
            End If
            ' The following flags use one rule: any nonzero number after CLng, such as 1 or -1, is
            ' stored as True, and 0 is stored as False.
            If (CLng(cType1("MetaEditable"))) Then
                data.Add(True, "MetaEditable", Nothing, Nothing)
            Else
                data.Add(False, "MetaEditable", Nothing, Nothing)
            End If
            data.Add(cType1("MetaSeparator"), "MetaSeparator", Nothing, Nothing)
            If (CLng(cType1("MetaCaseSensitive"))) Then
                data.Add(True, "MetaCaseSensitive", Nothing, Nothing)
            Else
                data.Add(False, "MetaCaseSensitive", Nothing, Nothing)
            End If
            If (CLng(cType1("MetaRemoveDuplicates"))) Then
                data.Add(True, "MetaRemoveDuplicates", Nothing, Nothing)
            Else
                data.Add(False, "MetaRemoveDuplicates", Nothing, Nothing)
            End If
            If (CLng(cType1("SelectableOnly"))) Then
                data.Add(True, "SelectableOnly", Nothing, Nothing)
            Else
                data.Add(False, "SelectableOnly", Nothing, Nothing)
            End If
            If (CLng(cType1("AllowMulti"))) Then
                data.Add(True, "AllowMulti", Nothing, Nothing)
            Else
                data.Add(False, "AllowMulti", Nothing, Nothing)
            End If
            ' MetaAllowSearch is tested without CLng, so its value is converted to Boolean
            ' directly by the If.
            If (cType1("MetaAllowSearch")) Then
                data.Add(True, "MetaAllowSearch", Nothing, Nothing)
            Else
                data.Add(False, "MetaAllowSearch", Nothing, Nothing)

            End If

            ' Optional keys get defaults when absent: MetaDisplayEE gets 0, MetaLanguage gets the
            ' request language, and ObjectType gets the MetaDataType member with value 0.
            If (Jallavik.Cms.Common.EkFunctions.DoesKeyExist(cType1, "MetaDisplayEE")) Then
                data.Add(cType1("MetaDisplayEE"), "MetaDisplayEE", Nothing, Nothing)
            Else
                data.Add(0, "MetaDisplayEE", Nothing, Nothing)
            End If

            If (Jallavik.Cms.Common.EkFunctions.DoesKeyExist(cType1, "MetaLanguage") AndAlso CInt(cType1("MetaLanguage")) <> 0) Then
                data.Add(cType1("MetaLanguage"), "MetaLanguage", Nothing, Nothing)
            Else
                data.Add(m_RequestInfo.ContentLanguage, "MetaLanguage", Nothing, Nothing)
            End If

            If (Jallavik.Cms.Common.EkFunctions.DoesKeyExist(cType1, "ObjectType")) Then
                data.Add(cType1("ObjectType"), "ObjectType", Nothing, Nothing)
            Else
                data.Add(CType(0, Jallavik.Cms.Common.EkEnumeration.MetaDataType), "ObjectType", Nothing, Nothing)
            End If

            ' MetaDisplay is always stored as True and is never read from cType1.
            data.Add(True, "MetaDisplay", Nothing, Nothing)

            Dim newTypeId As Long = 0

            newTypeId = sync.AddMetadataType(data, Nothing)

            ' An id of 0 or below from AddMetadataType counts as failure and leaves cType1
            ' unchanged.
            If newTypeId > 0 Then
                pAddMetadataType = False 'No Error

                ' MetaTypeID was added earlier, so it has to be removed before re-adding, because
                ' Collection.Add throws on a key that already exists.
                Dim dataKeyExists As Boolean = Jallavik.Cms.Common.EkFunctions.DoesKeyExist(data, "MetaTypeID")
                If dataKeyExists = True Then
                    data.Remove("MetaTypeID")
                End If

                data.Add(newTypeId, "MetaTypeID", Nothing, Nothing)

                ' The caller's reference now points to the normalized collection, with its
                ' defaults and the new id.
                cType1 = data
            Else
                pAddMetadataType = True 'Error

            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' Clearing these locals does not affect cType1, which still refers to the collection
            ' assigned above.
            data = Nothing
            subData = Nothing
            metaType = Nothing
        End Try
    End Function

#End Region
End Class
