' These members of the partial EkUser class check the caller's rights, call the data layer
' (EkContentRW and EkUserRW) and shape its raw results into UserData and UserGroupData objects.
' The largest method gathers every user and group holding edit permission on a folder, first
' swapping in the folder its permissions are inherited from. It then converts each raw row into a
' typed object in a SortedList keyed by kind and id. GetAllUsers returns a narrower list depending
' on the caller's role. Most other methods forward to an EkUserRW and pass failures to
' EkException.ThrowException, and m_refMsg is a lazily built message helper shared with the
' permission errors.
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO
Partial Public NotInheritable Class EkUser : Implements Jallavik.Cms.DataIO.IPermission

#Region "User and User Group Association"

    ''' <summary>
    ''' Returns users under keys "user_&lt;id&gt;" and groups under "usergroup_&lt;id&gt;", so one
    ''' list can hold both kinds without their ids clashing; a user 5 and a group 5 become "user_5"
    ''' and "usergroup_5".
    ''' </summary>
    Public Function GetAllUsersAndUserGroupsByFolderId(ByVal CallerID As Long, ByVal FolderId As Long) As SortedList
        Dim objRW As Jallavik.Cms.DataIO.EkContentRW
        Dim colUsers As Collection
        Dim col As New Collection
        Dim tmpCol As Collection
        Dim objSortedList As New SortedList
        Dim currentUserGroup As UserGroupData = Nothing
        Dim currentUser As UserData = Nothing
        Dim index As Integer
        Dim arrUserGroupData() As UserGroupData
        Dim useAD As Long
        Dim folderData As FolderData
        Dim effectiveCatID As Long

        Try

            Dim objContent As New Jallavik.Cms.Content.EkContent(m_RequestInfo)
            ' Only a logged-in caller may list folder permissions; the message helper is created
            ' on first use and kept in m_refMsg for later calls.
            If Not objContent.IsAllowed(CallerID, 0, "users", "IsLoggedIn", 0) Then
                If (m_refMsg Is Nothing) Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                ' This exception is caught below and handed to EkException.ThrowException like any
                ' other failure.
                Throw New Exception(m_refMsg.GetMessage("com: user does not have permission"))
            End If

            objRW = New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)

            ' get the use AD flag
            useAD = CLng(New Jallavik.Cms.Site.EkSite(m_RequestInfo).GetSiteVariables(CallerID, False)("ADIntegration"))

            ' Permissions are read from the folder that owns them: if folder 42 inherits from
            ' folder 7, the query runs against 7. If GetFolderById returns Nothing, the given id
            ' is used as is.
            effectiveCatID = FolderId
            folderData = objContent.GetFolderById(effectiveCatID)
            If Not folderData Is Nothing AndAlso folderData.IsPermissionsInherited Then
                effectiveCatID = folderData.InheritedFrom
            End If


            ' Each element of the result is itself a Collection describing one row, either a user
            ' or a group, that has edit rights on the effective folder.
            colUsers = objRW.GetUsersWithPermission(effectiveCatID, "folder", "edit")
            tmpCol = New Collection

            ' Each row gains a DisplayUserName: the bare name when AD integration is off (useAD =
            ' 0) or the row has no domain, otherwise name@domain, e.g. "editor" in domain "CORP"
            ' gives "editor@CORP".
            For Each col In colUsers
                'See if the system has AD by checking the 'ADIntegration' site setting
                If useAD = 0 Or col("Domain") = "" Then
                    'We do not have AD, only add the name
                    col.Add(CStr(col("UserName")), "DisplayUserName")
                Else
                    'We have AD so add the full domain along with the name
                    col.Add(CStr(col("UserName")) & "@" & CStr(col("Domain")), "DisplayUserName")
                End If
                ' The group display name follows the same rule, and both display keys are added to
                ' every row whether it describes a user or a group.
                If useAD = 0 Or col("UserGroupDomain") = "" Then
                    'We do not have AD, only add the name
                    col.Add(CStr(col("UserGroupName")), "DisplayUserGroupName")
                Else
                    'We have AD so add the full domain along with the name
                    col.Add(CStr(col("UserGroupName")) & "@" & CStr(col("UserGroupDomain")), "DisplayUserGroupName")
                End If
                ' tmpCol collects the rows with their added display keys for the conversion pass
                ' below.
                tmpCol.Add(col)
                col = Nothing
                col = New Collection
            Next
            If (tmpCol.Count > 0) Then
                Dim tmpValue As Long

                ReDim arrUserGroupData(tmpCol.Count - 1)
                ' VB Collections are 1-based, hence 1 To Count. A row is treated as a user if
                ' UserID parses to a Long above zero, otherwise as a group if UserGroupId does; a
                ' row with neither is dropped, and a row with both becomes a user only.
                For index = 1 To tmpCol.Count
                    ' DoesKeyExist is checked before indexing because a Collection throws when
                    ' asked for a key it lacks.
                    If (EkFunctions.DoesKeyExist(tmpCol.Item(index), "UserID") AndAlso Not (tmpCol.Item(index)("UserID") = Nothing)) AndAlso (Long.TryParse(tmpCol.Item(index)("UserID").ToString(), tmpValue) AndAlso tmpValue > 0) Then
                        currentUser = New UserData
                        currentUser.Id = tmpValue
                        ' Optional fields are copied only when present and not Nothing, so missing
                        ' ones keep the UserData defaults.
                        If (EkFunctions.DoesKeyExist(tmpCol.Item(index), "Domain") AndAlso Not (tmpCol.Item(index)("Domain") = Nothing)) Then
                            currentUser.Domain = tmpCol.Item(index)("Domain")
                        End If
                        If (EkFunctions.DoesKeyExist(tmpCol.Item(index), "UserName") AndAlso Not (tmpCol.Item(index)("UserName") = Nothing)) Then
                            currentUser.Username = tmpCol.Item(index)("UserName")
                        End If
                        If (EkFunctions.DoesKeyExist(tmpCol.Item(index), "DisplayUserName") AndAlso Not (tmpCol.Item(index)("DisplayUserName") = Nothing)) Then
                            currentUser.DisplayUserName = tmpCol.Item(index)("DisplayUserName")
                        End If
                        If (EkFunctions.DoesKeyExist(tmpCol.Item(index), "EmailAddr1") AndAlso Not (tmpCol.Item(index)("EmailAddr1") = Nothing)) Then
                            currentUser.Email = tmpCol.Item(index)("EmailAddr1")
                        End If
                        If (EkFunctions.DoesKeyExist(tmpCol.Item(index), "UserLastName") AndAlso Not (tmpCol.Item(index)("UserLastName") = Nothing)) Then
                            currentUser.LastName = tmpCol.Item(index)("UserLastName")
                        End If
                        If (EkFunctions.DoesKeyExist(tmpCol.Item(index), "UserFirstName") AndAlso Not (tmpCol.Item(index)("UserFirstName") = Nothing)) Then
                            currentUser.FirstName = tmpCol.Item(index)("UserFirstName")
                        End If
                        If (EkFunctions.DoesKeyExist(tmpCol.Item(index), "MemberShipUser") AndAlso Not (tmpCol.Item(index)("MemberShipUser") = Nothing)) Then
                            currentUser.IsMemberShip = tmpCol.Item(index)("MemberShipUser")
                        End If
                        ' SortedList.Add throws on a duplicate key, so the same user id appearing
                        ' in two rows ends in an exception rather than being merged.
                        objSortedList.Add("user_" & currentUser.Id.ToString, currentUser)
                    ElseIf (EkFunctions.DoesKeyExist(tmpCol.Item(index), "UserGroupId") AndAlso Not (tmpCol.Item(index)("UserGroupId") = Nothing)) AndAlso (Long.TryParse(tmpCol.Item(index)("UserGroupId").ToString(), tmpValue) AndAlso tmpValue > 0) Then
                        currentUserGroup = New UserGroupData
                        currentUserGroup.Id = tmpValue
                        If (EkFunctions.DoesKeyExist(tmpCol.Item(index), "DisplayUserGroupName") AndAlso Not (tmpCol.Item(index)("DisplayUserGroupName") = Nothing)) Then
                            currentUserGroup.GroupDisplayName = tmpCol.Item(index)("DisplayUserGroupName")
                        End If
                        If (EkFunctions.DoesKeyExist(tmpCol.Item(index), "UserGroupName") AndAlso Not (tmpCol.Item(index)("UserGroupName") = Nothing)) Then
                            currentUserGroup.GroupName = tmpCol.Item(index)("UserGroupName")
                        End If
                        If (EkFunctions.DoesKeyExist(tmpCol.Item(index), "UserGroupDomain") AndAlso Not (tmpCol.Item(index)("UserGroupDomain") = Nothing)) Then
                            currentUserGroup.Domain = tmpCol.Item(index)("UserGroupDomain")
                        End If
                        If (EkFunctions.DoesKeyExist(tmpCol.Item(index), "GroupPath") AndAlso Not (tmpCol.Item(index)("GroupPath") = Nothing)) Then
                            currentUserGroup.GroupPath = tmpCol.Item(index)("GroupPath")
                        End If
                        If (EkFunctions.DoesKeyExist(tmpCol.Item(index), "MemberShipGroup") AndAlso Not (tmpCol.Item(index)("MemberShipGroup") = Nothing)) Then
                            currentUserGroup.IsMemberShipGroup = tmpCol.Item(index)("MemberShipGroup")
                        End If
                        objSortedList.Add("usergroup_" & currentUserGroup.Id.ToString, currentUserGroup)
                    End If
                Next
            End If
            ' When no rows come back, the result is an empty SortedList, not Nothing.
            Return objSortedList

        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        Finally
            objRW = Nothing
            tmpCol = Nothing
            colUsers = Nothing
            col = Nothing
        End Try
        ' Reached only if ThrowException returns instead of throwing.
        Return Nothing
    End Function
#End Region

    ''' <summary>
    ''' Administrators get the full list from the data layer. User or member administrators get it
    ''' minus some users, as do community administrators asking for members. Everyone else gets a
    ''' permission exception.
    ''' </summary>
    Public Function GetAllUsers(ByRef userRequest As UserRequestData) As Jallavik.Cms.UserData()
        Dim _users() As UserData = Nothing
        Dim user As UserData = Nothing
        Dim _counter As Integer = 0
        Dim _usersByGroup As Hashtable
        Try
            If IsAllowed(m_iCallerId, 0, "users", "IsAdmin", 0) Then
                _users = (New EkUserRW(m_RequestInfo)).GetAllUsers(userRequest)
            ElseIf (IsARoleMember_UserAdmin() Or IsARoleMember_MemberAdmin()) OrElse (userRequest.Type = UserRequestData.UserType.Member AndAlso IsARoleMember(EkEnumeration.CmsRoleIds.CommunityAdmin, m_iCallerId, False)) Then
                Dim _allUsers() As UserData = (New EkUserRW(m_RequestInfo)).GetAllUsers(userRequest)
                ' Users whose id is a key in the hashtable returned for group 1 are withheld from
                ' non-administrators.
                _usersByGroup = GetUsersByGroupHT(1)
                For Each user In _allUsers
                    ' _users stays Nothing until the first kept user; each kept user extends the
                    ' array by one slot at index _counter.
                    If Not (_usersByGroup.Contains(user.Id)) Then ReDim Preserve _users(_counter) : _users(_counter) = user : _counter += 1
                Next
            Else
                Throw New Exception(GetMessage("com: user does not have permission"))
            End If
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        Finally
            ' Ensures a normal return is never Nothing: an empty array stands in when no user was
            ' kept.
            If IsNothing(_users) Then _users = New UserData() {}
            GetAllUsers = _users
        End Try
    End Function

    ''' <summary>
    ''' Runs the given SQL through the data layer, then fills each returned user's AttributeList
    ''' with a separate custom-property lookup per user; a Nothing array or Nothing entries are
    ''' passed over.
    ''' </summary>
    Public Function ExecSqlReturnUserData(ByVal sql As String) As Jallavik.Cms.UserData()
        Dim _users() As UserData = Nothing
        Dim user As UserData

        Try
            _users = New EkUserRW(m_RequestInfo).ExecSqlReturnUserData(sql)
            If _users IsNot Nothing Then
                For Each user In _users
                    If user IsNot Nothing Then
                        user.AttributeList = GetUserCustomProperties(user.Id)
                    End If
                Next
            End If
            Return _users
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Resolves a message key through the shared helper, creating it on first use; returns "" if
    ''' the lookup fails and ThrowException returns.
    ''' </summary>
    Private Function GetMessage(ByRef strMessage As String) As String
        Dim strRet As String = ""
        Try
            If (m_refMsg Is Nothing) Then
                m_refMsg = New EkMessageHelper(m_RequestInfo)
            End If
            strRet = m_refMsg.GetMessage(strMessage)
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        Finally
            GetMessage = strRet
        End Try
    End Function

    ''' <summary>
    ''' Nothing means no change at all; an empty array removes every stored domain; otherwise a
    ''' blank NetBIOS name is filled from DomainShortName before saving, e.g. NetBIOS "  " with
    ''' short name "CORP" is saved as "CORP".
    ''' </summary>
    Public Sub UpdateDomainsAdvanced(ByVal DomainList As ADDomain())
        Dim i As Int32

        If DomainList IsNot Nothing Then
            If DomainList.Length > 0 Then
                For i = 0 To DomainList.Length - 1
                    If DomainList(i).NetBIOS.Trim.Length = 0 Then
                        DomainList(i).NetBIOS = DomainList(i).DomainShortName
                    End If
                Next
                Try
                    Dim _ekUserRW As New EkUserRW(Me.m_RequestInfo)
                    _ekUserRW.UpdateDomainsAdvanced(DomainList)
                Catch ex As Exception
                    Jallavik.Cms.EkException.ThrowException(ex)
                End Try
            Else
                Try
                    Dim _ekUserRW As New EkUserRW(Me.m_RequestInfo)
                    _ekUserRW.RemoveDomains()
                Catch ex As Exception
                    Jallavik.Cms.EkException.ThrowException(ex)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unlike its neighbours, this method rethrows directly instead of going through
    ''' EkException.ThrowException.
    ''' </summary>
    Public Function GetUserByUsername(ByVal username As String, Optional ByVal domain As String = "", Optional ByVal bPreferences As Boolean = False) As Collection
        Try
            Return (New Jallavik.Cms.DataIO.EkUserRW(Me.m_RequestInfo)).GetUserByUserName(username, domain, bPreferences)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Sub UpdateMapCoordinate(ByVal userId As Long, ByVal latitude As Double, ByVal longitude As Double)
        Try
            Dim _ekUserRW As New EkUserRW(Me.m_RequestInfo)
            _ekUserRW.UpdateMapCoordinate(userId, latitude, longitude)
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns 0 if the lookup fails and ThrowException returns instead of throwing.
    ''' </summary>
    Public Function GetCmsGroupForCommunityGroup(ByVal communityGroupId As Long) As Long
        Try
            Return (New Jallavik.Cms.DataIO.EkUserRW(Me.m_RequestInfo)).GetCmsGroupForCommunityGroup(communityGroupId)
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
            Return 0
        End Try
    End Function


    ''' <summary>
    ''' Returns 0 on failure in the same way as the community group lookup above.
    ''' </summary>
    Public Function GetFolderIdForCommunityUser(ByVal userId As Long) As Long
        Try
            Return (New Jallavik.Cms.DataIO.EkUserRW(Me.m_RequestInfo)).GetFolderIdForCommunityUser(userId)
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' The conversion methods here all forward to the UserRw member rather than creating a new
    ''' EkUserRW.
    ''' </summary>
    Public Function ConvertUserdataToCol(ByVal data As Jallavik.Cms.UserData) As Collection
        Return Me.UserRw.ConvertUserdataToCol(data)
    End Function

    Public Function ConvertUserData(ByVal rawdata As Collection) As UserData
        Return Me.UserRw.ConvertUserData(rawdata)
    End Function

    Public Function ConvertUserGroupData(ByVal GroupCollection As Collection) As UserGroupData
        Return Me.UserRw.ConvertUserGroupData(GroupCollection)
    End Function

    ''' <summary>
    ''' A name counts as available when the id lookup gives 0.
    ''' </summary>
    Public Function IsUserNameAvailable(ByVal userName As String) As Boolean
        Return GetIdFromUserName(userName) = 0
    End Function

    Public Function GetIdFromUserName(ByVal userName As String) As Long
        Return (New EkUserRW(Me.m_RequestInfo)).GetIdFromUserName(userName)
    End Function

    Public Function GetUserGroupList(ByVal criteria As Criteria(Of UserGroupProperty)) As List(Of UserGroupData)
        Try
            Return (New Jallavik.Cms.DataIO.EkUserRW(Me.m_RequestInfo)).GetUserGroupList(criteria)
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
            Return New List(Of UserGroupData)
        End Try
    End Function

    ''' <summary>
    ''' Returns the instance of the Usergroup with the passed in Id.
    ''' </summary>
    ''' <param name="id">[in] Long</param>
    ''' <returns>UserGroupData</returns>
    Public Function GetUserGroupItem(ByVal id As Long) As UserGroupData
        ' Builds a one-filter criteria, Id equal to the given id, and reuses GetUserGroupList.
        Dim criteria As Criteria(Of UserGroupProperty) = New Criteria(Of UserGroupProperty)()
        Dim results As List(Of UserGroupData) = New List(Of UserGroupData)()
        Try
            criteria.AddFilter(UserGroupProperty.Id, Common.CriteriaFilterOperator.EqualTo, id)
            results = GetUserGroupList(criteria)
            ' Exactly one match is required; zero results, or more than one, raise the "user group
            ' does not exist" message.
            If results.Count = 1 Then
                Return results.Item(0)
            Else
                If (m_refMsg Is Nothing) Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw New Exception(m_refMsg.GetMessage("com: user group does not exist"))
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
            ' Reached only if ThrowException returns; the caller then gets an empty UserGroupData.
            Return New UserGroupData()
        End Try
    End Function

    Public Function GetLastAccessed(ByVal userId As Int64) As DateTime
        Return Me.UserRw.GetLastAccessed(userId)
    End Function

    ''' <summary>
    ''' Log properties carry the current request's user id and remote IP.
    ''' </summary>
    Private Function GetLogProperties() As Dictionary(Of String, Object)
        Return New Dictionary(Of String, Object)() From {
            {"UserId", RequestInformation.UserId},
            {"IPAddress", RequestInformation.RemoteIP}
            }
    End Function

    ''' <summary>
    ''' Same as above, but records the given userId in place of the requesting user.
    ''' </summary>
    Private Function GetLogProperties(ByVal userId As Long) As Dictionary(Of String, Object)
        Return New Dictionary(Of String, Object)() From {
            {"UserId", userId},
            {"IPAddress", RequestInformation.RemoteIP}
            }
    End Function

End Class
