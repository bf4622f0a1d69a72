' Builds a user's pending-approval query and lets the caller take over editing of content.
' GetApprovalListForUserIDv1_1 turns the user's group memberships into one comma-separated string
' and passes it, with the user, ordering and optional filters, to the data layer in a keyed
' collection. TakeOwnership and TakeOwnershipForAdvancedWorkflowCheckin each require a logged-in
' caller and check the content state. They then write an edit-state record naming the caller as
' editor with status "S", then call pCheckContentOut. The admin variant hands the work to
' takeOwnershipBehavior.
#Region "Imports"

Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.Behaviors.Content

#End Region

Partial Public Class EkContent
    Implements DataIO.IPermission

#Region "Approvals"
    Public Function GetApprovalListForUserIDv1_1(ByVal cApproval As Collection) As Collection
        Dim cFinalDisplay As New Collection
        Dim cCurrentRecord As Collection
        Dim rowCnt As Long
        Dim topRowsCnt As Long
        Dim bLib As DataIO.EkUserRW = New DataIO.EkUserRW(m_RequestInfo)
        Dim cUserList As Collection
        Dim cUserGroupList As New Collection
        Dim sUserGroupList As String = Nothing
        Dim cUserInGroup As Collection = Nothing
        Dim userId As Long
        Dim folderIDs As String
        Dim orderBy As String
        Dim foldersArr() As String
        Dim iFolderId As Long
        Dim requestType As String
        Dim owner As String
        Dim status As String
        Dim cDB As DataIO.EkContentRW

        Try
            userId = CType(cApproval("UserID"), Long)
            ' Spaces are removed and a comma appended, so a missing or blank FolderIDs value
            ' becomes exactly ",", which the check further down treats as "no folder filter".
            folderIDs = Replace(CStr(cApproval("FolderIDs")), " ", "") & ","
            orderBy = Replace(CStr(cApproval("OrderBy")), " ", "")

            If IsAllowed(0, 0, "folder", "IsLoggedIn", 0) = False Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            End If

            cDB = New DataIO.EkContentRW(m_RequestInfo)
            cUserList = bLib.GetGroupsUserIsInv2_0(userId, "UserGroupID")

            If (cUserList.Count <> 0) Then
                ' topRowsCnt only marks the first row so no leading comma is written; groups 3 and
                ' 7 give "3,7".
                topRowsCnt = 1
	
                For Each cCurrentRecord In cUserList
                    If (topRowsCnt = 1) Then
                        sUserGroupList = CStr(cCurrentRecord("UserGroupID"))
                    Else
                        sUserGroupList = sUserGroupList & "," & CStr(cCurrentRecord("UserGroupID"))
                    End If
                    topRowsCnt = topRowsCnt + 1
                Next
                cUserGroupList.Add(sUserGroupList, "UserGroupList")
            Else
                ' With no groups, an empty string is still stored so the data layer always finds
                ' the UserGroupList key.
                cUserGroupList.Add("", "UserGroupList")
            End If

            cUserGroupList.Add(userId, "UserID")
            cUserGroupList.Add(orderBy, "OrderBy")

            ' ContentType and Direction are forwarded only when the caller supplied them, so the
            ' data layer sees either the key or nothing.
            If (EkFunctions.DoesKeyExist(cApproval, "ContentType")) Then
                cUserGroupList.Add(cApproval("ContentType"), "ContentType")
            End If
            If (EkFunctions.DoesKeyExist(cApproval, "Direction")) Then
                cUserGroupList.Add(cApproval("Direction"), "Direction")
            End If
            cUserList = Nothing
            cCurrentRecord = Nothing

            If (folderIDs <> ",") Then
                ' FolderID is added only when the string passes EkFunctions.IsNumeric; otherwise
                ' the query runs with no FolderID key.
                If (EkFunctions.IsNumeric(folderIDs)) Then
                    iFolderId = (EkFunctions.ReadDbLong(folderIDs))
                    cUserGroupList.Add(iFolderId, "FolderID")
                End If
            End If
            Return (cDB.GetApprovalListForUserv1_1(cUserGroupList))
        Catch ex As Exception
            ' Any failure, including the permission check, is passed to EkException.ThrowException
            ' rather than returned.
            EkException.ThrowException(ex)
        Finally
            cUserGroupList = Nothing
            cDB = Nothing
            cCurrentRecord = Nothing
            cUserList = Nothing
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Lets the caller claim content that is in the approval flow, but only when the caller is the
    ''' approver for the current step of the approval chain.
    ''' </summary>
    Public Function TakeOwnership(ByVal cId As Long) As Boolean
        Dim cProperties As Collection
        Dim bResult As Boolean = False
        Dim cDBdoc As Cms.DataIO.EkContentRW
        Dim cApprovals, fldRow, cContentInfo As Collection
        Dim cUserRec As New Collection
        Dim sKey As String
        Try

            If (Me.IsAllowed(cId, 0, "users", "IsLoggedIn", 0) = False) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            End If
            cApprovals = Me.GetApprovalInfov2_0(cId, "content")
            cDBdoc = New Cms.DataIO.EkContentRW(m_RequestInfo)
            cContentInfo = Me.GetContentStatev2_0(cId)
            ' Accepted states are "S", or "O" whose previous status was "S"; any other state ends
            ' in the "incorrect state for call" error.
            If (CStr(cContentInfo("ContentStatus")) = "S") Or (CStr(cContentInfo("ContentStatus")) = "O" And CStr(cContentInfo("PreviousContentStatus")) = "S") Then

                fldRow = cDBdoc.GetApprovalState(cId)
                If fldRow.Count <> 0 Then
                    ' The key comes from the current chain step, so ChainIndex 2 looks up
                    ' "UserIndex_2" in the approval info for this content.
                    sKey = CStr("UserIndex_" & fldRow("ChainIndex"))
                    If (cApprovals(sKey)) Then
                        ' user is supposed to process this
                        cUserRec = (New DataIO.EkUserRW(m_RequestInfo).GetUserByID(m_iCallerId, False, False))
                        cProperties = New Collection
                        cProperties.Add(m_iCallerId, "UserID")
                        cProperties.Add(CStr(cUserRec("FirstName")), "EditorFname")
                        cProperties.Add(CStr(cUserRec("LastName")), "EditorLname")
                        cProperties.Add(cId, "ContentID")
                        ' The content is written back as "S" with the caller's name and a UTC edit
                        ' date; bResult is whatever SetEditContentState reports.
                        cProperties.Add("S", "ContentStatus")
                        cProperties.Add(Date.UtcNow, "LastEditDate")
                        bResult = cDBdoc.SetEditContentState(cProperties, Nothing)
                        cProperties = Nothing
			
                        ' Check-out runs only after the state write, and its outcome does not
                        ' affect the returned value.
                        Call pCheckContentOut(cId)
                    Else
                        Throw New Exception(GetMessage("com: user not allowed to edit"))
                    End If
                Else
                    ' No approval-state row is treated the same as the caller not being the
                    ' current approver.
                    Throw New Exception(GetMessage("com: user not allowed to edit"))
                End If
            Else
                Throw New Exception(GetMessage("com: incorrect state for call"))
            End If

            Return bResult
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            cDBdoc = Nothing
            fldRow = Nothing
            cProperties = Nothing
            cContentInfo = Nothing
            cUserRec = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the caller ID and Nothing to the behavior and returns True whatever that call does
    ''' internally.
    ''' </summary>
    Public Function TakeOwnershipForAdminCheckIn(ByVal cId As Long) As Boolean
takeOwnershipBehavior.TakeOwnershipForAdmin(cId, m_iCallerId, Nothing)
Return True
End Function

Public Function TakeOwnershipForAdvancedWorkflowCheckin(ByVal cId As Long) As Boolean
        Dim cProperties As Collection
        Dim bResult As Boolean = False
        Dim cDBdoc As Cms.DataIO.EkContentRW
        Dim cContentInfo As Collection
        Dim cUserRec As New Collection
        Try

            If (Me.IsAllowed(cId, 0, "users", "IsLoggedIn", 0) = False) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            End If
            cDBdoc = New Cms.DataIO.EkContentRW(m_RequestInfo)
            cContentInfo = Me.GetContentStatev2_0(cId)

            ' Unlike TakeOwnership, this accepts "S" or "I" and does not consult the approval
            ' chain, so any logged-in caller passing IsAllowed can take over.
            If (CStr(cContentInfo("ContentStatus")) = "S") Or (CStr(cContentInfo("ContentStatus")) = "I") Then
                cUserRec = (New DataIO.EkUserRW(m_RequestInfo).GetUserByID(m_iCallerId, False, False))
                cProperties = New Collection
                cProperties.Add(m_iCallerId, "UserID")
                cProperties.Add(CStr(cUserRec("FirstName")), "EditorFname")
                cProperties.Add(CStr(cUserRec("LastName")), "EditorLname")
                cProperties.Add(cId, "ContentID")
                cProperties.Add("S", "ContentStatus")
                cProperties.Add(Date.UtcNow, "LastEditDate")
                bResult = cDBdoc.SetEditContentState(cProperties, Nothing)
                cProperties = Nothing
	
                ' As in TakeOwnership, check-out follows the state update and does not change
                ' bResult.
                Call pCheckContentOut(cId)
            Else
                Throw New Exception(GetMessage("com: incorrect state for call"))
            End If

            Return bResult
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            cDBdoc = Nothing
            cProperties = Nothing
            cContentInfo = Nothing
            cUserRec = Nothing
        End Try
    End Function
End Class
