' Creates and updates user records by turning a caller-supplied keyed Collection into a new keyed
' Collection of column values, which the EkUserRW data layer then writes. pUpdateUser loads the
' stored user and rejects a username held by another account or by the built-in user. It then
' decides how to store the password, checking it against role-specific rules and recent password
' history, and copies the profile fields across. After a single write it may send an activation
' email and record password history and an audit log entry. AddUserByUserTypeV4 checks permission,
' copies the fields, normalizes DisableMsg and creates the user through pAddUserByType. Both
' methods create m_refMsg lazily for error text and read m_RequestInfo and
' m_VerifyUsersBeforeAdding.
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Instrumentation
Imports Jallavik.Cms.Commerce

Partial Public NotInheritable Class EkUser
    Implements Jallavik.Cms.DataIO.IPermission

#Region " Members "

#End Region

#Region " Methods "

    ''' <summary>
    ''' Updates the user identified by UserObj("UserID"). Every failure becomes an exception that is
    ''' handed to EkException.ThrowException before anything is written. A run that reaches the end
    ''' returns found, which has been reset to False. When CanUpdateAllInfo is False and the stored
    ''' user is not a membership user, the stored UserName is kept.
    ''' </summary>
    Private Function pUpdateUser(ByVal CallerId As Int64, ByVal UserObj As Collection, ByVal CanUpdateAllInfo As Boolean) As Boolean
        ' Keyed column values sent to UpDateUserv2_0. A VB Collection throws on a duplicate key,
        ' so each key is added in exactly one branch below.
        Dim refColl As New Collection
        Dim found As Boolean
        Dim CurrentFromEmaill As String
        Dim CurrentPass As String
        Dim CurrentUsername As String
        Dim UserId As Int64
        Dim UserName As String
        Dim Domain As String
        Dim HashedPassword As String
        Dim GUID As String = ""
        Dim sendverificaitondomaininfo As Boolean = False
        Dim passwordChanged As Boolean = False
        ' This instance only reads history. The entry written at the end goes through a separate
        ' instance built with m_RequestInfo.
        Dim pwHistory As IPasswordHistory = ObjectFactory.GetPasswordHistory()
        Dim passwordRequirementsViolated As Boolean = False
        Dim recentPasswordData As List(Of PasswordHistoryData)
        Dim recentPasswordDataByDay As List(Of PasswordHistoryData)
        Dim auditMessage As String
        Dim chkMemberShipUser As Boolean
        ' Stays 0 unless the reuse checks run. It is also stored with the new history entry.
        Dim passwordReuseCount As Integer = 0
        Try
            Dim reader As DataIO.EkUserRW = New DataIO.EkUserRW(m_RequestInfo)
            ' An empty collection means no stored user has this id.
            Dim requestTable As Collection = reader.GetUserByID(UserObj("UserID"), True, False)
            If requestTable.Count = 0 Then
                found = True
                ' m_refMsg is created only when an error message is first needed. Every error
                ' branch in this file repeats this check.
                If Me.m_refMsg Is Nothing Then
                    Me.m_refMsg = New Jallavik.Cms.Common.EkMessageHelper(Me.m_RequestInfo)
                End If
                Throw New Exception(Me.m_refMsg.GetMessage("com: user does not exist"))
            Else
                ' Get Current Membership User Status
                chkMemberShipUser = IIf(requestTable("MemberShipUser") = 1, True, False)
                ' Get Current User Email Address
                CurrentFromEmaill = requestTable("EmailAddr1")
                CurrentUsername = requestTable("Username")
                If m_VerifyUsersBeforeAdding Then
                    ' Set only when verification is on and the incoming email differs from the
                    ' stored one, e.g. stored a@x and incoming b@x gives True.
                    sendverificaitondomaininfo = IIf(CurrentFromEmaill <> UserObj("EmailAddr1"), True, False)
                End If
                'Get User ID
                UserId = requestTable("UserID")
                ' Get Current User Pass 
                CurrentPass = requestTable("Password")
            End If

            requestTable = Nothing

            ' Test to see if user name already exists
            UserName = UserObj("UserName")
            Domain = UserObj("Domain")
            ' A match by name and domain that carries the same UserID is the user keeping its own
            ' name. A match with any other id is a duplicate.
            requestTable = reader.GetUserByUserNamev2_0(UserName, Domain, True, False)
            If requestTable.Count <> 0 Then
                ' Check user id of that username with updating user id
                If CLng(requestTable("UserID")) <> CLng(UserObj("UserID")) Then
                    If Me.m_refMsg Is Nothing Then
                        Me.m_refMsg = New Jallavik.Cms.Common.EkMessageHelper(Me.m_RequestInfo)
                    End If
                    Throw New Exception(Me.m_refMsg.GetMessage("com: duplicate username") & ": " & UserName)
                End If
            End If

            ' Test to see if 999999999 (guest user) will get user name changed
            If UserId <> EkConstants.BuiltIn Then
                ' Any user other than the built-in one may not take the built-in user's UserName.
                ' This check compares the name only, not the domain.
                requestTable = reader.GetUserByID(EkConstants.BuiltIn, True, False)
                If requestTable("UserName") = UserName Then
                    If Me.m_refMsg Is Nothing Then
                        Me.m_refMsg = New Jallavik.Cms.Common.EkMessageHelper(Me.m_RequestInfo)
                    End If
                    Throw New Exception(Me.m_refMsg.GetMessage("com: duplicate username") & ": " & UserName)
                End If
            End If
            ' Hashed up front because both the changed-password branch and the ADUser branches
            ' store it, and the history entry reuses it.
            HashedPassword = Jallavik.Cms.Common.EkFunctions.HashPassword(UserObj("Password"), m_RequestInfo.UseLegacyPasswordHash)
            ' Test password is it changed
            If CurrentPass.Equals(UserObj("Password").ToString) = False AndAlso Not Jallavik.Cms.Common.EkFunctions.VerifyHash(CurrentPass, UserObj("Password")) Then
                ' An empty incoming password, or an ADUser key, skips all validation and goes to
                ' the Active Directory handling below.
                If Len(UserObj("Password")) > 0 AndAlso Not Jallavik.Cms.Common.EkFunctions.DoesKeyExist(UserObj, "ADUser") Then
                    passwordChanged = True
                    ' A ResetPassword key skips only this general check. The role-specific rules
                    ' below still apply.
                    If Not Jallavik.Cms.Common.EkFunctions.DoesKeyExist(UserObj, "ResetPassword") Then
                        ' Validate password  
                        Dim validationResults As Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResults = Me.IUserService.ValidatePassword(UserObj("Password"))
                        If Not validationResults.IsValid Then
                            Throw New Exception(EkFunctions.GetFirstValidationMessage(validationResults))
                        End If
                    End If
                    ' Validate the new password according to the rules for the different types of users.
                    Dim vr As Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResults
                    ' Rules are chosen in this order: built-in or group 1 member gets admin rules,
                    ' then commerce admin, then membership user, then author. A commerce admin who
                    ' is also in group 1 therefore gets admin rules.
                    If UserId = EkConstants.BuiltIn OrElse IsAGroupMember(UserId, 1) Then
                        vr = Me.PasswordValidator.ValidateForAdmin(UserObj("Password"))
                        ' passwordRequirementsViolated decides whether the reuse checks below run
                        ' and whether the new hash goes into history at the end. For admins it is
                        ' True in compliance mode or when ValidatePasswordHistory returns True.
                        passwordRequirementsViolated = (m_RequestInfo.CommerceSettings.ComplianceMode OrElse Me.PasswordValidator.ValidatePasswordHistory(UserId))
                    ElseIf Me.IsUserIdCommerceAdmin(UserId) Then
                        vr = Me.PasswordValidator.ValidateForCommerceAdmin(UserObj("Password"))
                        passwordRequirementsViolated = (m_RequestInfo.CommerceSettings.ComplianceMode OrElse Me.PasswordValidator.ValidatePasswordHistory(UserId))
                    ElseIf chkMemberShipUser Then
                        vr = Me.PasswordValidator.ValidateForMember(UserObj("Password"))
                        ' We don't worry about password history for members.
                        passwordRequirementsViolated = False
                    Else
                        ' For authors, compliance mode does not matter; only
                        ' ValidatePasswordHistory sets the flag.
                        vr = Me.PasswordValidator.ValidateForAuthor(UserObj("Password"))
                        passwordRequirementsViolated = Me.PasswordValidator.ValidatePasswordHistory(UserId)
                    End If
                    If (passwordRequirementsViolated) Then
                        ' History entries are matched both by VerifyHash and by this SHA-384
                        ' value, so entries stored in either form are detected.
                        Dim newPasswordHash As String = Jallavik.Cms.Common.EkFunctions.EncryptSHA384(UserObj("Password"))
                        ' For commerce admins the count is raised to at least
                        ' CommerceSettings.PasswordHistory. For example, 3 with a setting of 5
                        ' becomes 5, while 6 with 5 stays 6.
                        passwordReuseCount = m_RequestInfo.PasswordReuseCount
                        If (IsUserIdCommerceAdmin(UserId)) Then
                            If (passwordReuseCount < m_RequestInfo.CommerceSettings.PasswordHistory) Then
                                passwordReuseCount = m_RequestInfo.CommerceSettings.PasswordHistory
                            End If
                        End If
                        Dim passwordUsedRecentlyByCount As Boolean = False
                        ' A count of zero or less skips the count-based check.
                        If (passwordReuseCount > 0) Then
                            recentPasswordData = pwHistory.GetRecentPasswords(UserId, passwordReuseCount)
                            For Each pwData As PasswordHistoryData In recentPasswordData
                                If (Jallavik.Cms.Common.EkFunctions.VerifyHash(pwData.PasswordHash, UserObj("Password")) OrElse pwData.PasswordHash = newPasswordHash) Then
                                    passwordUsedRecentlyByCount = True
                                    Exit For
                                End If
                            Next
                        End If

                        Dim passwordUsedRecentlyByDay = False
                        ' The day window is checked separately from the count. For example, 90
                        ' checks the passwords that GetRecentPasswordsByDay returns for the last
                        ' 90 days.
                        If (m_RequestInfo.PasswordReuseTimeSpanDays > 0) Then
                            recentPasswordDataByDay = pwHistory.GetRecentPasswordsByDay(UserId, m_RequestInfo.PasswordReuseTimeSpanDays)
                            For Each pwData As PasswordHistoryData In recentPasswordDataByDay
                                If (Jallavik.Cms.Common.EkFunctions.VerifyHash(pwData.PasswordHash, UserObj("Password")) OrElse pwData.PasswordHash = newPasswordHash) Then
                                    passwordUsedRecentlyByDay = True
                                    Exit For
                                End If
                            Next
                        End If


                        ' Reuse errors are added only when the role rules already passed, so a
                        ' rule failure is reported first. When both reuse checks match, the count
                        ' message wins.
                        If vr.IsValid Then
                            If (passwordUsedRecentlyByCount OrElse passwordUsedRecentlyByDay) Then
                                If (passwordUsedRecentlyByCount) Then
                                    vr.AddResult(New Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResult(String.Format(GetMessage("lbl password matches recent"), passwordReuseCount), Nothing, "", "", Nothing))
                                Else
                                    vr.AddResult(New Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResult(String.Format(GetMessage("lbl password matches recent span days"), m_RequestInfo.PasswordReuseTimeSpanDays), Nothing, "", "", Nothing))
                                End If
                            End If
                        End If
                    End If
                    ' Raised before anything is written, so a rejected password leaves the stored
                    ' user unchanged.
                    If Not vr.IsValid Then
                        Throw New Exception(EkFunctions.GetFirstValidationMessage(vr))
                    End If
                    refColl.Add(HashedPassword, "Password", Nothing, Nothing)
                Else
                    ' This password handling is for Active Directory user case.
                    If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(UserObj, "ADUser") Then
                        ' Password unchanged or empty: an ADUser gets the hash of the incoming
                        ' value, and anyone else sends an empty Password value.
                        refColl.Add(HashedPassword, "Password", Nothing, Nothing)
                    Else
                        refColl.Add("", "Password", Nothing, Nothing)
                    End If
                End If
            Else
                ' This password handling is for Active Directory user case.
                If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(UserObj, "ADUser") Then
                    refColl.Add(HashedPassword, "Password", Nothing, Nothing)
                Else
                    refColl.Add("", "Password", Nothing, Nothing)
                End If
            End If
            ' The restricted path reads UserName from the stored record, even though the checks
            ' above used the incoming name. EditorOptions is passed through CStr only on this
            ' path.
            If CanUpdateAllInfo = False And chkMemberShipUser = False Then
                ' Update Using specified Fields
                requestTable = reader.GetUserByID(UserObj("UserID"), True, False)
                refColl.Add(requestTable("UserName"), "UserName", Nothing, Nothing)
                refColl.Add(UserObj("FirstName"), "FirstName", Nothing, Nothing)
                refColl.Add(UserObj("LastName"), "LastName", Nothing, Nothing)
                refColl.Add(CStr(UserObj("EditorOptions")), "EditorOptions", Nothing, Nothing)
            Else
                ' Update All Fields 
                refColl.Add(UserObj("UserName"), "UserName", Nothing, Nothing)
                refColl.Add(UserObj("FirstName"), "FirstName", Nothing, Nothing)
                refColl.Add(UserObj("LastName"), "LastName", Nothing, Nothing)
                refColl.Add(UserObj("EditorOptions"), "EditorOptions", Nothing, Nothing)
            End If
            ' Optional keys are forwarded only when present, so absent ones are left out of
            ' refColl entirely.
            If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(UserObj, "LoginAttempts") Then
                refColl.Add(UserObj("LoginAttempts"), "LoginAttempts", Nothing, Nothing)
            End If
            If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(UserObj, "DisplayName") Then
                refColl.Add(UserObj("DisplayName"), "DisplayName", Nothing, Nothing)
            End If
            If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(UserObj, "DisplayNameOld") Then
                refColl.Add(UserObj("DisplayNameOld"), "DisplayNameOld", Nothing, Nothing)
            End If
            If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(UserObj, "Signature") Then
                refColl.Add(UserObj("Signature"), "Signature", Nothing, Nothing)
            End If
            If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(UserObj, "AcceptedTerms") Then
                refColl.Add(UserObj("AcceptedTerms"), "AcceptedTerms", Nothing, Nothing)
            End If
            If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(UserObj, "Avatar") Then
                refColl.Add(UserObj("Avatar"), "Avatar", Nothing, Nothing)
            End If
            If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(UserObj, "AuthGuid") Then
                refColl.Add(UserObj("AuthGuid"), "AuthGuid", Nothing, Nothing)
            End If
            If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(UserObj, "AuthenticationTypeId") Then
                refColl.Add(UserObj("AuthenticationTypeId"), "AuthenticationTypeId", Nothing, Nothing)
            End If
            If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(UserObj, "AuthenticationUserId") Then
                refColl.Add(UserObj("AuthenticationUserId"), "AuthenticationUserId", Nothing, Nothing)
            End If
            If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(UserObj, "Preferences") Then
                refColl.Add(UserObj("Preferences"), "Preferences", Nothing, Nothing)
            End If

            ' These four keys are required. Reading a missing key from a VB Collection throws.
            refColl.Add(UserObj("UserID"), "UserID", Nothing, Nothing)
            refColl.Add(UserObj("Language"), "Language", Nothing, Nothing)
            refColl.Add(UserObj("EmailAddr1"), "EmailAddr1", Nothing, Nothing)
            refColl.Add(UserObj("DisableMsg"), "DisableMsg", Nothing, Nothing)

            ' Absent Address, Domain and UserPath are sent as empty strings, and an absent
            ' UserCustomProperty is sent as Nothing.
            If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(UserObj, "Address") Then
                refColl.Add(UserObj("Address"), "Address", Nothing, Nothing)
            Else
                refColl.Add("", "Address", Nothing, Nothing)
            End If

            ' Taken from the stored record rather than UserObj, so an update cannot change
            ' membership status.
            refColl.Add(chkMemberShipUser, "MemberShipUser", Nothing, Nothing)

            If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(UserObj, "Domain") Then
                refColl.Add(UserObj("Domain"), "Domain", Nothing, Nothing)
            Else
                refColl.Add("", "Domain", Nothing, Nothing)
            End If

            If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(UserObj, "UserPath") Then
                refColl.Add(UserObj("UserPath"), "UserPath", Nothing, Nothing)
            Else
                refColl.Add("", "UserPath", Nothing, Nothing)
            End If

            If Not Jallavik.Cms.Common.EkFunctions.DoesKeyExist(UserObj, "UserCustomProperty") Then
                refColl.Add(Nothing, "UserCustomProperty", Nothing, Nothing)
            Else
                refColl.Add(UserObj("UserCustomProperty"), "UserCustomProperty", Nothing, Nothing)
            End If


            If sendverificaitondomaininfo And chkMemberShipUser Then
                ' Updating member user email need new activated URL too.
                GUID = System.Guid.NewGuid.ToString.Replace("-", "").ToString
                refColl.Add(GUID, "UserGUID", Nothing, Nothing)
            End If

            ' The single write for the whole update. Nothing before it changes stored data.
            reader.UpDateUserv2_0(UserObj("UserID"), refColl)

            If sendverificaitondomaininfo And chkMemberShipUser Then
                ' Sent after the write, so the new UserGUID is already stored when the activation
                ' link goes out.
                SendReqActivateAccEmail(UserObj, GUID)
            End If

            ' Add the user password to the password history table (Commerce)
            found = False
            ' History and audit run only for a real password change with the history flag set.
            ' Membership users never reach this, because their flag is False.
            If (passwordChanged And passwordRequirementsViolated) Then
                ' When the request has no caller (id 0), the audit entry names the user being
                ' updated as the actor.
                Dim auditUserId As Int64 = m_RequestInfo.CallerId
                If (auditUserId = 0) Then
                    auditUserId = UserObj("UserID")
                End If
                ' The history entry holds the same hash that was written to the user record, plus
                ' the reuse count in effect.
                ObjectFactory.GetPasswordHistory(m_RequestInfo).Add(New PasswordHistoryData(UserObj("UserID"), HashedPassword, passwordReuseCount))
                auditMessage = "Password changed for user id " & UserObj("UserID").ToString & " by user id " & auditUserId.ToString
                Log.WriteMessage(auditMessage, {"CommerceRightsAccess"}, GetLogProperties(auditUserId))
            End If
        Catch ex As Exception
            ' Every failure in the update, including validation messages, goes through this
            ' handler.
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
        Return found
    End Function

    ''' <summary>
    ''' Builds a new user's columns from UserObj and creates the user with pAddUserByType. userType
    ''' 2000 skips the permission check and is created as type 2000; any other value is created as
    ''' 1000. The result is pAddUserByType's return value. UserObj is ByRef and is replaced with the
    ''' built collection.
    ''' </summary>
    Private Function AddUserByUserTypeV4(ByVal CallerId As Int64, ByVal userType As Integer, ByRef UserObj As Collection) As Boolean
        Dim reqcollection As New Collection
        Dim isallowed As Boolean = False
        Dim sendverificationurlmail As Boolean = False
        Dim GUID As String = ""
        Try
            If userType = 2000 Then
                isallowed = True
            Else
                ' The caller needs the users IsAdmin permission, or the user-admin role, or the
                ' member-admin role.
                isallowed = Me.IsAllowed(CallerId, 0, "users", "IsAdmin", 0) OrElse Me.IsARoleMember_UserAdmin OrElse Me.IsARoleMember_MemberAdmin
            End If

            'Permission check
            If isallowed = True Then
                'For UserName
                If UserObj("UserName") <> "" Then
                    reqcollection.Add(UserObj("UserName"), "UserName", Nothing, Nothing)
                Else
                    If Me.m_refMsg Is Nothing Then
                        Me.m_refMsg = New Jallavik.Cms.Common.EkMessageHelper(Me.m_RequestInfo)
                    End If
                    ' An empty UserName is rejected before any other field is read.
                    Throw New Exception(Me.m_refMsg.GetMessage("js: alert username required"))
                End If
                ' Other Key/Value Pair for modifing DB at Collection level
                reqcollection.Add(UserObj("FirstName"), "FirstName", Nothing, Nothing)
                reqcollection.Add(UserObj("LastName"), "LastName", Nothing, Nothing)

                ' Passed through unhashed here, unlike the update path, which hashes it itself.
                reqcollection.Add(UserObj("Password"), "Password", Nothing, Nothing)

                reqcollection.Add(UserObj("EditorOptions"), "EditorOptions", Nothing, Nothing)
                ' CLng throws for a non-numeric Language value, and that error goes to the
                ' handler.
                reqcollection.Add(CLng(UserObj("Language")), "Language", Nothing, Nothing)
                reqcollection.Add(UserObj("EmailAddr1"), "EmailAddr1", Nothing, Nothing)

                Dim disableMsgLong As Long
                Dim disableMsgBool As Boolean
                ' DisableMsg is stored as 0 or 1. For example, "1" or "5" gives 1 through the
                ' number test, "True" gives 1 through the Boolean test, and "0", "-1", "False" or
                ' "abc" give 0.
                If Long.TryParse(UserObj("DisableMsg").ToString(), disableMsgLong) AndAlso disableMsgLong >= 1 Then
                    reqcollection.Add(1, "DisableMsg", Nothing, Nothing)
                ElseIf Boolean.TryParse(UserObj("DisableMsg").ToString(), disableMsgBool) AndAlso disableMsgBool Then
                    reqcollection.Add(1, "DisableMsg", Nothing, Nothing)
                Else
                    reqcollection.Add(0, "DisableMsg", Nothing, Nothing)
                End If

                ' Domain and UserPath default to empty strings and UserCustomProperty defaults to
                ' Nothing. Other optional keys are omitted when absent.
                If Not Jallavik.Cms.Common.EkFunctions.DoesKeyExist(UserObj, "Domain") Then
                    reqcollection.Add("", "Domain", Nothing, Nothing)
                Else
                    reqcollection.Add(UserObj("Domain"), "Domain", Nothing, Nothing)
                End If
                ' VB Collection keys are case-insensitive, so a caller key spelled DisplayName
                ' also matches here.
                If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(UserObj, "Displayname") Then
                    reqcollection.Add(UserObj("Displayname"), "Displayname", Nothing, Nothing)
                End If

                If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(UserObj, "Signature") Then
                    reqcollection.Add(UserObj("Signature"), "Signature", Nothing, Nothing)
                End If
                If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(UserObj, "AcceptedTerms") Then
                    reqcollection.Add(UserObj("AcceptedTerms"), "AcceptedTerms", Nothing, Nothing)
                End If
                If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(UserObj, "Avatar") Then
                    reqcollection.Add(UserObj("Avatar"), "Avatar", Nothing, Nothing)
                End If

                If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(UserObj, "AuthGuid") Then
                    reqcollection.Add(UserObj("AuthGuid"), "AuthGuid", Nothing, Nothing)
                End If

                If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(UserObj, "Address") Then
                    reqcollection.Add(UserObj("Address"), "Address", Nothing, Nothing)
                End If
                If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(UserObj, "Latitude") Then
                    reqcollection.Add(UserObj("Latitude"), "Latitude", Nothing, Nothing)
                End If
                If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(UserObj, "Longitude") Then
                    reqcollection.Add(UserObj("Longitude"), "Longitude", Nothing, Nothing)
                End If
                If Not Jallavik.Cms.Common.EkFunctions.DoesKeyExist(UserObj, "UserPath") Then
                    reqcollection.Add("", "UserPath", Nothing, Nothing)
                Else
                    reqcollection.Add(UserObj("UserPath"), "UserPath", Nothing, Nothing)
                End If
                If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(UserObj, "AuthenticationUserId") Then
                    reqcollection.Add(UserObj("AuthenticationUserId"), "AuthenticationUserId", Nothing, Nothing)
                End If

                If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(UserObj, "AuthenticationTypeId") Then
                    reqcollection.Add(UserObj("AuthenticationTypeId"), "AuthenticationTypeId", Nothing, Nothing)
                End If

                If Not Jallavik.Cms.Common.EkFunctions.DoesKeyExist(UserObj, "UserCustomProperty") Then
                    reqcollection.Add(Nothing, "UserCustomProperty", Nothing, Nothing)
                Else
                    reqcollection.Add(UserObj("UserCustomProperty"), "UserCustomProperty", Nothing, Nothing)
                End If

                If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(UserObj, "Preferences") Then
                    reqcollection.Add(UserObj("Preferences"), "Preferences", Nothing, Nothing)
                End If

                If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(UserObj, "NotValidatePwd") Then
                    ' Passed on for pAddUserByType to read.
                    reqcollection.Add(UserObj("NotValidatePwd"), "NotValidatePwd", Nothing, Nothing)
                End If

                If m_VerifyUsersBeforeAdding Then
                    ' The verification email is planned only when verification is on and UserObj
                    ' has no Customer key. It is sent only for type 2000.
                    If Not Jallavik.Cms.Common.EkFunctions.DoesKeyExist(UserObj, "Customer") Then
                        sendverificationurlmail = True
                    End If
                End If

                If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(UserObj, "LoginAttempts") Then
                    reqcollection.Add(UserObj("LoginAttempts"), "LoginAttempts", Nothing, Nothing)
                End If

                If userType = 2000 Then
                    If sendverificationurlmail Then
                        ' A 32-hex-character token with no dashes, stored with the new user as
                        ' UserGUID.
                        GUID = System.Guid.NewGuid.ToString.Replace("-", "").ToString
                        reqcollection.Add(GUID, "UserGUID", Nothing, Nothing)
                    End If
                    AddUserByUserTypeV4 = pAddUserByType(CallerId, reqcollection, 2000)
                    ' The caller's reference now points at the collection that was sent, including
                    ' UserGUID when one was made.
                    UserObj = reqcollection

                    If sendverificationurlmail Then
                        ' Sent after the add, so the token already belongs to a stored user.
                        SendReqActivateAccEmail(UserObj, GUID)
                    End If

                Else
                    ' Every non-2000 type is created as 1000, and no verification email is sent.
                    AddUserByUserTypeV4 = pAddUserByType(CallerId, reqcollection, 1000)
                    UserObj = reqcollection
                End If
            Else 'Permission Denied
                If Me.m_refMsg Is Nothing Then
                    Me.m_refMsg = New Jallavik.Cms.Common.EkMessageHelper(Me.m_RequestInfo)
                End If
                ' Reached when none of the three permission checks passed.
                Throw New Exception(Me.m_refMsg.GetMessage("com: user does not have permission"))
            End If
        Catch ex As Exception
            ' Permission, missing-username and conversion failures all go through this handler.
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
    End Function

#End Region

End Class
