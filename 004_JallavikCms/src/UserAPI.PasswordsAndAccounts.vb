' Wraps the user service returned by EkUserRef for group membership, user lookup, password reset,
' account activation and locking, and newsletter subscriptions. Most methods forward their
' arguments to one EkUserRef call, catch any failure and throw a new Exception whose message is
' the original text plus a bracketed method tag, so the caller gets a plain Exception and loses
' the original type and stack. Collection results from the service are copied into GroupData and
' UserData objects. IsCommerceAdmin keeps its last answer in instance fields. The subscription
' methods read a user with GetUserById, edit the comma-separated "Subscriptions" custom property
' and save it with UpdateUser.
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.User

Partial Public Class UserAPI
    Inherits CommonApi

    ''' <summary>
    ''' Holds the userId whose commerce-admin answer is currently cached. It starts at 0, and
    ''' IsCommerceAdmin also checks a separate "checked" flag, so a first call with userId 0 still
    ''' queries the service instead of matching this default.
    ''' </summary>
    Private _commerceAdminUserId As Long = 0

#Region "Functions"

    ''' <summary>
    ''' The service returns a 1-based Collection of rows, each keyed by column name, and this copies
    ''' them into a 0-based array. For example, 3 rows give ReDim returnValue(2), and counter 1..3
    ''' fills slots 0..2. With no rows the method returns Nothing rather than an empty array, so
    ''' callers must check for Nothing before iterating.
    ''' </summary>
    Public Function GetGroupsUserIsIn(ByVal UserId As Long, ByVal OrderBy As Jallavik.Cms.Common.EkEnumeration.GroupOrderBy) As GroupData()

        Dim arr As Microsoft.VisualBasic.Collection
        Dim returnValue As GroupData() = Nothing
        Dim counter As Integer = 0
        Try
            arr = EkUserRef.GetGroupsUserIsInv2_0(UserId, OrderBy)

            If arr.Count > 0 Then
                ReDim returnValue(arr.Count - 1)
                For counter = 1 To arr.Count
                    returnValue(counter - 1) = New GroupData()
                    returnValue(counter - 1).GroupId = arr(counter).Item("UserGroupID")
                    returnValue(counter - 1).GroupDomain = arr(counter).Item("GroupDomain")
                    returnValue(counter - 1).GroupName = arr(counter).Item("GroupName")
                    returnValue(counter - 1).GroupPath = arr(counter).Item("GroupPath")
                    returnValue(counter - 1).IsMemberShipGroup = arr(counter).Item("MemberShipGroup")
                    returnValue(counter - 1).DisplayGroupName = arr(counter).Item("DisplayGroupName")
                    returnValue(counter - 1).GroupType = arr(counter).Item("MemberShipGroup")
                Next
            End If
        Catch ex As Exception
            Throw (New Exception(ex.Message + "[UserApi->GetGroupsUserIsIn]"))
        End Try
        Return returnValue

    End Function
    ''' <summary>
    ''' Packs the id, sort string and group type into a GroupRequest and calls the same service
    ''' method as the GroupRequest overload below. GroupType defaults to 0 when omitted.
    ''' </summary>
    Public Function GetUsersNotInGroup(ByVal Id As Long, ByVal OrderBy As String, Optional ByVal GroupType As Integer = 0) As UserData()
        Dim value As UserData() = Nothing
        Try
            Dim user As EkUser = EkUserRef
            Dim connectionInfo As GroupRequest = New GroupRequest()
            connectionInfo.GroupId = Id
            connectionInfo.SortOrder = OrderBy
            connectionInfo.GroupType = GroupType
            value = user.GetUsersNotInGroup(connectionInfo)
        Catch ex As Exception
            Throw (New Exception(ex.Message + "[UserApi->GetUsersNotInGroup(int,string,int)]"))
        End Try
        Return value

    End Function
    Public Function GetUsersNotInGroup(ByVal req As GroupRequest) As UserData()
        Dim value As UserData() = Nothing
        Try
            value = EkUserRef.GetUsersNotInGroup(req)
        Catch ex As Exception
            Throw (New Exception(ex.Message + "[UserApi->GetUsersNotInGroup(GroupRequest)]"))
        End Try
        Return value
    End Function

    ''' <summary>
    ''' Unlike its neighbours, this logs the failure and rethrows it with Throw, so the original
    ''' exception type and stack trace reach the caller unchanged.
    ''' </summary>
    Public Function IsAGroupMember(ByVal userId As Long, ByVal groupId As Long) As Boolean
        Try
            Return EkUserRef.IsAGroupMember(userId, groupId)
        Catch ex As Exception
            EkException.LogException(ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The service result here is one flat record keyed by column name, not a list of rows, so each
    ''' field is read directly from arr. The method returns Nothing when the collection is empty.
    ''' Otherwise the listed columns are copied field by field into a new UserData.
    ''' </summary>
    Public Function GetUserEmailInfoByID(ByVal Id As Long) As UserData
        Dim arr As Collection
        Dim UserEmailInfo As UserData = Nothing
        Try
            arr = EkUserRef.GetUserEmailInfoByID(Id)
            If (arr.Count > 0) Then
                UserEmailInfo = New UserData
                UserEmailInfo.Id = arr.Item("UserID")
                UserEmailInfo.Username = arr.Item("UserName")
                UserEmailInfo.FirstName = arr.Item("FirstName")
                UserEmailInfo.LastName = arr.Item("LastName")
                UserEmailInfo.Password = arr.Item("Password")
                UserEmailInfo.EditorOption = arr.Item("EditorOptions")
                UserEmailInfo.Email = arr.Item("EmailAddr1")
                UserEmailInfo.IsDisableMessage = arr.Item("DisableMsg")
                UserEmailInfo.LanguageName = arr.Item("LanguageName")
                UserEmailInfo.LanguageId = arr.Item("Language")
                UserEmailInfo.LoginIdentification = arr.Item("LoginNumber")
                UserEmailInfo.Domain = arr.Item("Domain")
                UserEmailInfo.IsMemberShip = arr.Item("MemberShipUser")
                UserEmailInfo.DisplayUserName = arr.Item("DisplayUserName")
            End If
        Catch ex As Exception
            Throw (New Exception(ex.Message + "[UserApi->GetUserEmailInfoByID]"))
        End Try
        Return UserEmailInfo
    End Function

    ''' <summary>
    ''' Mapping from the keyed record to UserData is left to EkUser.ConvertUserData. The method
    ''' returns Nothing when no membership user matches the name.
    ''' </summary>
    Public Function GetMembershipUserByUserName(ByVal Username As String) As UserData
        Dim arr As Collection
        Dim userData As UserData = Nothing
        Try
            Dim user As EkUser = EkUserRef
            arr = user.GetMembershipUserByUserName(Username)
            If arr.Count > 0 Then
                userData = user.ConvertUserData(arr)
            End If
        Catch ex As Exception
            Throw (New Exception(ex.Message + "[UserApi->GetUserEmailInfoByID]"))
        End Try
        Return userData
    End Function

    ''' <summary>
    ''' The last answer is cached for the life of this UserAPI instance. A later call with a
    ''' different userId queries again and replaces the cached result.
    ''' </summary>
    Public Function IsCommerceAdmin(ByVal userId As Long) As Boolean
        ' The service is queried only when nothing is cached yet or the id differs from the cached
        ' one. For example, calls with ids 5, 5, 7, 5 reach the service three times, because only
        ' the second call reuses the cached answer.
        If _checkedCommerceAdmin = False OrElse _commerceAdminUserId <> userId Then
            _commerceAdmin = EkUserRef.IsUserIdCommerceAdmin(userId)
            _commerceAdminUserId = userId
            _checkedCommerceAdmin = True
        End If
        Return _commerceAdmin
    End Function

    ''' <summary>
    ''' Nothing is caught here, so any service exception reaches the caller with its original type.
    ''' </summary>
    Public Function GetUserCustomProperties(ByVal UserId As Long) As CustomAttribute()
        Return EkUserRef.GetUserCustomProperties(UserId)
    End Function

    Public Function ResetMembershipUserPassword(ByVal Username As String, ByVal messageId As Long) As String
        Try
            Return EkUserRef.ResetMembershipUserPassword(Username, messageId)
        Catch ex As Exception
            Throw (New Exception(ex.Message & " [UserAPI->ResetMembershipUserPassword]"))
        End Try
    End Function
    ''' <summary>
    ''' Passes a messageId of 0 when none is given. The CType to Long makes the call bind to the
    ''' (String, Long) service overload.
    ''' </summary>
    Public Function ResetMembershipUserPassword(ByVal Username As String) As String
        Try
            Return EkUserRef.ResetMembershipUserPassword(Username, CType(0, Long))
        Catch ex As Exception
            Throw (New Exception(ex.Message & " [UserAPI->ResetMembershipUserPassword]"))
        End Try
    End Function
    Public Function EmailUserPasswordResetLink(ByVal emailAddress As String) As String
        Try
            Return EkUserRef.EmailUserPasswordResetLink(emailAddress)
        Catch ex As Exception
            Throw (New Exception(ex.Message & " [UserAPI->EmailUserPasswordResetLink]"))
        End Try
    End Function
    Public Function ResetMembershipUserPassword(ByVal Username As String, ByVal AccountId As String, ByVal messageId As Long) As String
        Try
            Return EkUserRef.ResetMembershipUserPassword(Username, AccountId, messageId)
        Catch ex As Exception
            Throw (New Exception(ex.Message & " [UserAPI->ResetMembershipUserPassword]"))
        End Try
    End Function
    ''' <summary>
    ''' Same as the three-argument overload, with messageId fixed at 0.
    ''' </summary>
    Public Function ResetMembershipUserPassword(ByVal Username As String, ByVal AccountId As String) As String
        Try
            Return EkUserRef.ResetMembershipUserPassword(Username, AccountId, CType(0, Long))
        Catch ex As Exception
            Throw (New Exception(ex.Message & " [UserAPI->ResetMembershipUserPassword]"))
        End Try
    End Function

    ''' <summary>
    ''' Resets a local users password to a new password.
    ''' </summary>
    ''' <param name="userName">Specifies the username to reset the password for. Throws an exception if the user is not found. Throws an exception if changing the password failed.</param>
    ''' <param name="oldPassword">Specifies the current password, to verify the user before making updates.</param>
    ''' <param name="newPassword">Specifies the new password for the user.</param>
    ''' <returns>true if the password was successfully reset, false if oldPassword was incorrect.</returns>
    Public Function ResetMembershipUserPassword(ByVal userName As String, ByVal oldPassword As String, ByVal newPassword As String) As Boolean
        ' Delegates to ResetUserPassword, so both names share the same verification and update
        ' path.
        Return ResetUserPassword(userName, oldPassword, newPassword)
    End Function


    ''' <summary>
    ''' Resets a local users password to a new password.
    ''' </summary>
    ''' <param name="userName">Specifies the username to reset the password for. Throws an exception if the user is not found. Throws an exception if changing the password failed.</param>
    ''' <param name="oldPassword">Specifies the current password, to verify the user before making updates.</param>
    ''' <param name="newPassword">Specifies the new password for the user.</param>
    ''' <returns>true if the password was successfully reset, false if oldPassword was incorrect.</returns>
    ''' <remarks>
    ''' Throws exception on fail. Uses VerifyHash to check that the stored password hash matches the supplied old password.
    ''' When complete calls UpDateUserv2_0.
    ''' </remarks>
    Public Function ResetUserPassword(ByVal userName As String, ByVal oldPassword As String, ByVal newPassword As String) As Boolean
        ' Loads the stored user record by name and fails if nothing is found. It then checks the
        ' old password against the stored hash and writes the new password back through
        ' UpDateUserv2_0. It returns False without updating anything when oldPassword is null or
        ' empty, does not match the stored hash, or when newPassword matches the stored hash.
        Dim user As Collection = Nothing
        Dim result As Boolean = False
        Try
            user = EkUserRef.GetUserByUsername(userName)
            If user.Count = 0 Then
                Throw (New Exception(EkMsgRef.GetMessage("lbl err user not found")))
            End If

            ' Verify old password and new password are different
            If (Not String.IsNullOrEmpty(oldPassword)) AndAlso EkFunctions.VerifyHash(user("Password"), oldPassword) AndAlso (Not EkFunctions.VerifyHash(user("Password"), newPassword)) Then
                ' A keyed VB Collection item cannot be assigned in place, so the password entry is
                ' removed and re-added under the same key. The re-added entry sits at the end of
                ' the collection, but lookups by key are unaffected.
                user.Remove("Password")
                user.Add(newPassword, "Password", Nothing, Nothing)

                ' If no user is logged in, run the update as the user being changed.
                Dim eUser As New EkUser(RequestInformationRef)
                If (eUser.RequestInformation.UserId = 0) Then
                    eUser.RequestInformation.UserId = user("UserID")
                End If

                ' The whole record is written back with only the password entry replaced. result
                ' becomes True only after this call returns without throwing.
                eUser.UpDateUserv2_0(user)
                result = True
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            user = Nothing
        End Try
        Return result
    End Function

    Public Function ActivateUserAccount(ByVal Username As String, ByVal AccountID As String) As Boolean

        Dim value As Boolean = False
        Try
            value = EkUserRef.ActivateUserAccount(Username, AccountID)
        Catch ex As Exception
            Throw (New Exception(ex.Message & " [UserAPI->ActivateUserAccount]"))
        End Try
        Return value
    End Function

    ''' <summary>
    ''' Activates by numeric id, unlike the overload above, which identifies the account by username
    ''' and account id string.
    ''' </summary>
    Public Function ActivateUserAccount(ByVal UserId As Long) As Boolean

        Dim value As Boolean = False
        Try
            value = EkUserRef.ActivateUserAccount(UserId)
        Catch ex As Exception
            Throw (New Exception(ex.Message & " [UserAPI->ActivateUserAccount]"))
        End Try
        Return value
    End Function

    ''' <summary>
    ''' Failures are rethrown with the method tag, the same as in UnLockUserAccount below.
    ''' </summary>
    Public Sub LockUserAccount(ByVal UserId As Long)

        Try
            EkUserRef.LockUserAccount(UserId)
        Catch ex As Exception
            Throw (New Exception(ex.Message & " [UserAPI->LockUserAccount]"))
        End Try
    End Sub

    Public Sub UnLockUserAccount(ByVal UserId As Long)

        Try
            EkUserRef.UnLockUserAccount(UserId)
        Catch ex As Exception
            Throw (New Exception(ex.Message & " [UserAPI->UnLockUserAccount]"))
        End Try
    End Sub

    ''' <summary>
    ''' When Password is omitted, an empty string is passed to the service unchanged.
    ''' </summary>
    Public Function UnsubscribeUser(ByVal Username As String, Optional ByVal Password As String = "") As Boolean
        Dim value As Boolean = False
        Try

            value = EkUserRef.UnsubscribeUser(Username, Password)

        Catch ex As Exception
            Throw (New Exception(ex.Message & " [UserAPI->UnsubscribeUser]"))
        End Try
        Return value
    End Function

    ''' <summary>
    ''' Both ids must be positive and the user must exist, or an exception is thrown. The property
    ''' value is split on commas, and the id is appended only if not already present. For example,
    ''' "3,5" plus 5 causes no write, while "3" plus 12 becomes "3,12".
    ''' </summary>
    Public Sub AddSubscription(ByVal userId As Long, ByVal subscriptionId As Long)
        If (userId <= 0) Then
            Throw New ArgumentException("Invalid User ID")
        End If
        If (subscriptionId <= 0) Then
            Throw New ArgumentException("Invalid Subscription ID")
        End If
        Dim ud As UserData = GetUserById(userId, False, False)
        If (IsNothing(ud)) Then
            Throw New Exception("Invalid User")
        End If
        Dim subscriptionProp As CustomAttribute = ud.CustomProperties("Subscriptions")
        Dim subList As New List(Of String)(TryCast(subscriptionProp.Value, String).Split(","c))
        If (Not subList.Contains(subscriptionId.ToString)) Then
            subList.Add(subscriptionId.ToString)
            ' These two checks clear placeholder entries left by an empty or "0" value. For
            ' example, "" splits to one empty item, and adding 12 gives ["", "12"], which is saved
            ' as "12". List.Remove drops only the first occurrence of each.
            If (subList.Contains("0")) Then
                subList.Remove("0")
            End If
            If (subList.Contains(String.Empty)) Then
                subList.Remove(String.Empty)
            End If
            ud.CustomProperties("Subscriptions").Value = String.Join(",", subList.ToArray)
            ' The save happens only when the list actually changed, so repeated adds of the same
            ' id cost no write.
            UpdateUser(ud)
        End If
    End Sub

    ''' <summary>
    ''' Uses the same validation as AddSubscription and splits the property on commas. If the id is
    ''' absent, nothing is saved. For example, "3,5,8" minus 5 is saved as "3,8".
    ''' </summary>
    Public Sub RemoveSubscription(ByVal userId As Long, ByVal subscriptionId As Long)
        If (userId <= 0) Then
            Throw New ArgumentException("Invalid User ID")
        End If
        If (subscriptionId <= 0) Then
            Throw New ArgumentException("Invalid Subscription ID")
        End If
        Dim ud As UserData = GetUserById(userId, False, False)
        If (IsNothing(ud)) Then
            Throw New Exception("Invalid User")
        End If
        Dim subscriptionProp As CustomAttribute = ud.CustomProperties("Subscriptions")
        Dim subList As New List(Of String)(TryCast(subscriptionProp.Value, String).Split(","c))
        If (subList.Contains(subscriptionId.ToString)) Then
            subList.Remove(subscriptionId.ToString)
            ' Splitting "5" and removing 5 leaves an empty list, which is stored as String.Empty.
            ' That empty value later splits to a single empty item, which AddSubscription
            ' discards.
            If (subList.Count > 0) Then
                ud.CustomProperties("Subscriptions").Value = String.Join(",", subList.ToArray)
            Else
                ud.CustomProperties("Subscriptions").Value = String.Empty
            End If
            UpdateUser(ud)
        End If
    End Sub

    ''' <summary>
    ''' PropValues is passed to the service as given. Any parsing or matching of the values happens
    ''' in EkUserRef, not here.
    ''' </summary>
    Public Function GetAllUserByCustomProperty(ByVal PropType As Jallavik.Cms.Common.EkEnumeration.ObjectPropertyValueTypes, ByVal PropValues As String) As UserData()
        Try

            Return EkUserRef.GetAllUserByCustomProperty(PropType, PropValues)
        Catch ex As Exception
            Throw (New Exception(ex.Message & " [UserAPI->GetAllUserByCustomProperty]"))
        End Try
    End Function

#End Region

End Class
