Option Explicit On
Imports System.Web.Security
Imports System.Configuration.Provider
''' <summary>
''' Adapts the CMS user store to the ASP.NET membership provider contract, sending each operation
''' through one shared UserAPI instance. Searches by name or email, exact lookups by name or email,
''' and listing all users go through the private FindUsers. FindUsers runs as the internal admin,
''' restores the caller afterwards, and turns each returned CMS record into a MembershipUser.
''' CreateUser calls GetUser before inserting, to detect duplicates, and again afterwards, to
''' confirm the insert. ValidateUser picks directory or ordinary login from the username's shape and
''' the site settings, and reports failure reasons through ErrorType and ErrorMessage. Most policy
''' properties return fixed values.
''' </summary>
Public Class JallavikMembershipProvider
    Inherits MembershipProvider

#Region "Public Properties"
    ''' <summary>
    ''' Parameterless constructor; all state comes from the field initializers below.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Shared by every member; its RequestInformationRef carries the caller id, application name
    ''' and login-attempt limit. ValidateUser replaces it with a fresh instance, and later calls on
    ''' this provider use that instance.
    ''' </summary>
    Private m_refUserApi As UserAPI = New UserAPI
    ''' <summary>
    ''' Page count from the most recent email search, written by FindUsers through its ByRef
    ''' argument.
    ''' </summary>
    Private m_intUsersByEmailTotalPages As Integer = 0
    ''' <summary>
    ''' Page count shared by name searches and GetAllUsers, so each call overwrites the other's
    ''' value.
    ''' </summary>
    Private m_intFindUsersByNameTotalPages As Integer = 0
    ''' <summary>
    ''' Stamped as the provider name on every MembershipUser built in this class.
    ''' </summary>
    Private m_ProviderName As String = "JallavikMembershipProvider"
    ''' <summary>
    ''' Together with m_errorType, this explains why ValidateUser returned False, since that method
    ''' only returns a Boolean.
    ''' </summary>
    Private m_errorMessage As String = String.Empty
    Private m_errorType As EnumErrorType = EnumErrorType.None
#End Region

#Region "Implement Pure Virtual Behaviors"


    ''' <summary>
    ''' The name is kept on the UserAPI's request information rather than here, so it belongs to
    ''' whichever UserAPI instance is current.
    ''' </summary>
    Public Overrides Property ApplicationName() As String
        Get
            Return m_refUserApi.RequestInformationRef.AppName
        End Get
        Set(ByVal Value As String)
            m_refUserApi.RequestInformationRef.AppName = Value
        End Set
    End Property
    ''' <summary>
    ''' Delegates to the CMS reset overload that takes the old password and passes its result
    ''' through unchanged.
    ''' </summary>
    Public Overrides Function ChangePassword(ByVal username As String, ByVal oldPassword As String, ByVal newPassword As String) As Boolean
        Dim bRet As Boolean = False
        bRet = m_refUserApi.ResetMembershipUserPassword(username, oldPassword, newPassword)
        Return bRet
    End Function

    ''' <summary>
    ''' Question-and-answer is not supported (RequiresQuestionAndAnswer is False), so this always
    ''' reports failure.
    ''' </summary>
    Public Overrides Function ChangePasswordQuestionAndAnswer(ByVal username As String, ByVal password As String, ByVal newPasswordQuestion As String, ByVal newPasswordAnswer As String) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' The question, answer and isApproved arguments are not used. providerUserKey is read as a
    ''' profile carrier: when it is a ProfileCommon object, the name fields come from the profile.
    ''' Otherwise the username fills FirstName, LastName and Displayname; for username "ann" with no
    ''' key, all three become "ann".
    ''' </summary>
    Public Overrides Function CreateUser(ByVal username As String, ByVal password As String, ByVal email As String, ByVal passwordQuestion As String, _
            ByVal passwordAnswer As String, ByVal isApproved As Boolean, ByVal providerUserKey As Object, ByRef status As MembershipCreateStatus) As MembershipUser
        ' Keys are the field names passed to AddMemberShipUserV4. Collection.Add throws on a
        ' repeated key, so each branch adds every key once.
        Dim parameters As New Collection
        parameters.Add(username, "UserName")
        parameters.Add(password, "Password")
        parameters.Add(email, "EmailAddr1")
        parameters.Add("", "EditorOptions")
        parameters.Add(0, "DisableMsg")
        parameters.Add(m_refUserApi.ContentLanguage, "Language")
        If Not (providerUserKey Is Nothing) Then
            ' Compares the lowercased full runtime type name, so only a class whose full name is
            ' exactly ProfileCommon takes the profile branch.
            If providerUserKey.GetType().ToString().ToLower = "profilecommon" Then
                Dim pBase As System.Web.Profile.ProfileBase
                pBase = CType(providerUserKey, System.Web.Profile.ProfileBase)
                ' The check runs against the shared profile schema rather than this instance's
                ' values. When a property is not defined in the schema, the username is used
                ' instead.
                If Not (System.Web.Profile.ProfileBase.Properties("FirstName") Is Nothing) Then
                    parameters.Add(pBase.GetPropertyValue("FirstName").ToString, "FirstName")
                Else
                    parameters.Add(username, "FirstName")
                End If
                If Not (System.Web.Profile.ProfileBase.Properties("LastName") Is Nothing) Then
                    parameters.Add(pBase.GetPropertyValue("LastName").ToString, "LastName")
                Else
                    parameters.Add(username, "LastName")
                End If
                If Not (System.Web.Profile.ProfileBase.Properties("Displayname") Is Nothing) Then
                    parameters.Add(pBase.GetPropertyValue("Displayname").ToString, "Displayname")
                Else
                    parameters.Add(username, "Displayname")
                End If
            Else
                parameters.Add(username, "FirstName")
                parameters.Add(username, "LastName")
                parameters.Add(username, "Displayname")
            End If
        Else
            parameters.Add(username, "FirstName")
            parameters.Add(username, "LastName")
            parameters.Add(username, "Displayname")
        End If

        ' Duplicate check before inserting. status is ByRef, so callers read it alongside the
        ' Nothing return.
        If Not (GetUser(username, False) Is Nothing) Then
            status = MembershipCreateStatus.DuplicateUserName
            Return Nothing
        End If
        ' The insert's outcome is not inspected; success is judged only by whether the user can be
        ' read back by name.
        m_refUserApi.EkUserRef.AddMemberShipUserV4(parameters)
        Dim newUser As MembershipUser = GetUser(username, False)
        If newUser Is Nothing Then
            status = MembershipCreateStatus.ProviderError
        Else
            status = MembershipCreateStatus.Success
        End If
        Return newUser

    End Function

    ''' <summary>
    ''' Looks the user up as the internal admin and deletes only when the first match's name equals
    ''' the request case-insensitively. deleteAllRelatedData is not used, and the result is False
    ''' when nothing matched.
    ''' </summary>
    Public Overrides Function DeleteUser(ByVal username As String, ByVal deleteAllRelatedData As Boolean) As Boolean
        Dim CurrentUserID As Long, bRet As New Boolean
        Dim UserInfo As UserGroupData() = Nothing
        CurrentUserID = m_refUserApi.RequestInformationRef.CallerId
        Try
            m_refUserApi.RequestInformationRef.CallerId = Jallavik.Cms.Common.EkConstants.InternalAdmin
            ' Several users may match; only element 0 is compared, so a different first match
            ' means nothing is deleted.
            UserInfo = m_refUserApi.GetUsersByUserName(username, "")
            If Not (UserInfo Is Nothing) Then
                If (UserInfo(0).UserName.ToString.ToLower = username.ToLower) Then
                    m_refUserApi.DeleteUserByID(UserInfo(0).UserId)
                    bRet = True
                End If
            End If
        Finally
            ' Restoring the caller in Finally keeps the admin identity from carrying over into
            ' later calls on the shared UserAPI, even when a call above throws.
            m_refUserApi.RequestInformationRef.CallerId = CurrentUserID
        End Try

        Return bRet
    End Function

    Public Overrides ReadOnly Property EnablePasswordReset() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property EnablePasswordRetrieval() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides Function FindUsersByEmail(ByVal emailToMatch As String, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRecords As Integer) As MembershipUserCollection
        ' Builds a LIKE clause with single quotes doubled, so o'neil becomes o''neil. With % only
        ' at the front, the stored value must end with the given text: "smith" matches "jsmith"
        ' but not "smithers".
        Return FindUsers("email_address1 like '%" & Replace(emailToMatch, "'", "''") & "'", pageIndex, pageSize, totalRecords, m_intUsersByEmailTotalPages)
    End Function
    ''' <summary>
    ''' Same suffix-only match applied to user names.
    ''' </summary>
    Public Overrides Function FindUsersByName(ByVal usernameToMatch As String, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRecords As Integer) As MembershipUserCollection
        Return FindUsers("user_name like '%" & Replace(usernameToMatch, "'", "''") & "'", pageIndex, pageSize, totalRecords, m_intFindUsersByNameTotalPages)
    End Function
    Public Overrides Function GetAllUsers(ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRecords As Integer) As MembershipUserCollection
        ' like '%' matches every name, giving a paged list of all membership users.
        Return FindUsers("user_name like '%'", pageIndex, pageSize, totalRecords, m_intFindUsersByNameTotalPages)
    End Function

    ''' <summary>
    ''' -1 signals that online users are not counted.
    ''' </summary>
    Public Overrides Function GetNumberOfUsersOnline() As Integer
        Return -1
    End Function

    ''' <summary>
    ''' Password retrieval is disabled, so a fixed text comes back instead of a password.
    ''' </summary>
    Public Overrides Function GetPassword(ByVal username As String, ByVal answer As String) As String
        Return "Not Supported"
    End Function

    ''' <summary>
    ''' Treats providerUserKey as a numeric CMS user id; CLng throws when the key cannot be
    ''' converted. The lookup runs as the internal admin, and the caller is restored in Finally.
    ''' userIsOnline is not used.
    ''' </summary>
    Public Overrides Function GetUser(ByVal providerUserKey As Object, ByVal userIsOnline As Boolean) As MembershipUser
        Dim CurrentUserID As Long
        GetUser = Nothing
        Dim intFailedPasswordAttemptCount, intFailedPasswordAnswerAttemptCount As Integer
        intFailedPasswordAnswerAttemptCount = 0
        intFailedPasswordAttemptCount = 0
        Dim dtLastLoginDate As Date = Nothing
        CurrentUserID = m_refUserApi.RequestInformationRef.CallerId
        m_refUserApi.RequestInformationRef.CallerId = Jallavik.Cms.Common.EkConstants.InternalAdmin
        Dim ekUserData As Jallavik.Cms.UserData = Nothing
        Try
            ekUserData = m_refUserApi.GetUserById(CLng(providerUserKey), False, False)
        Finally
            m_refUserApi.RequestInformationRef.CallerId = CurrentUserID
        End Try
        If Not ekUserData Is Nothing Then
            ' The date is converted only when its text is non-empty; otherwise it stays at the
            ' Date default.
            If ekUserData.LastLoginDate.ToString <> "" Then
                dtLastLoginDate = CDate(ekUserData.LastLoginDate)
            End If
            ' Lockout is derived by comparing counts: with a limit of 5, a user with 5 failed
            ' attempts is reported locked out. IsApproved is always True, the activity date copies
            ' the login date, and the two trailing dates are Nothing.
            Return New System.Web.Security.MembershipUser(m_ProviderName, ekUserData.Username, _
                "", ekUserData.Email, "", "", True, IIf(ekUserData.LoginAttempts >= m_refUserApi.RequestInformationRef.LoginAttempts, True, False), CDate(ekUserData.DateCreated), _
                dtLastLoginDate, dtLastLoginDate, Nothing, Nothing)
        End If


        Return GetUser
    End Function

    ''' <summary>
    ''' Exact-name query through FindUsers with page 1 of size 1; the match is then taken from the
    ''' collection by the requested name.
    ''' </summary>
    Public Overrides Function GetUser(ByVal username As String, ByVal userIsOnline As Boolean) As MembershipUser
        Dim foundUsers As MembershipUserCollection
        GetUser = Nothing
        Dim intTotalRecords, intTotalPages As Integer
        intTotalPages = 0
        intTotalRecords = 0
        foundUsers = FindUsers("user_name = '" & Replace(username, "'", "''") & "'", 1, 1, intTotalRecords, intTotalPages)
        If Not foundUsers Is Nothing Then
            If foundUsers.Count > 0 Then
                Return foundUsers(username)
            End If
        End If


        Return GetUser
    End Function

    ''' <summary>
    ''' Exact email query limited to one record. The loop keeps the last name seen, which is the
    ''' only one, and an empty string is returned when none is found.
    ''' </summary>
    Public Overrides Function GetUserNameByEmail(ByVal email As String) As String
        Dim foundUsers As MembershipUserCollection
        Dim member As MembershipUser
        GetUserNameByEmail = String.Empty
        Dim intTotalRecords, intTotalPages As Integer
        intTotalPages = 0
        intTotalRecords = 0
        foundUsers = FindUsers("email_address1 = '" & Replace(email, "'", "''") & "'", 1, 1, intTotalRecords, intTotalPages)
        If Not foundUsers Is Nothing Then
            If foundUsers.Count > 0 Then
                For Each member In foundUsers
                    GetUserNameByEmail = member.UserName
                Next
            End If
        End If

        Return GetUserNameByEmail
    End Function

    ''' <summary>
    ''' The same CMS limit that GetUser and FindUsers compare against to set the locked-out flag.
    ''' </summary>
    Public Overrides ReadOnly Property MaxInvalidPasswordAttempts() As Integer
        Get
            Return m_refUserApi.RequestInformationRef.LoginAttempts
        End Get
    End Property

    ''' <summary>
    ''' This and the next two properties return fixed -1 values rather than reading provider
    ''' configuration.
    ''' </summary>
    Public Overrides ReadOnly Property MinRequiredNonAlphanumericCharacters() As Integer
        Get
            Return -1
        End Get
    End Property

    Public Overrides ReadOnly Property MinRequiredPasswordLength() As Integer
        Get
            Return -1
        End Get
    End Property

    Public Overrides ReadOnly Property PasswordAttemptWindow() As Integer
        Get
            Return -1
        End Get
    End Property

    ''' <summary>
    ''' A fixed answer; how passwords are stored is left to the CMS.
    ''' </summary>
    Public Overrides ReadOnly Property PasswordFormat() As MembershipPasswordFormat
        Get
            Return MembershipPasswordFormat.Encrypted
        End Get
    End Property

    Public Overrides ReadOnly Property PasswordStrengthRegularExpression() As String
        Get
            Return ""
        End Get
    End Property

    Public Overrides ReadOnly Property RequiresQuestionAndAnswer() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property RequiresUniqueEmail() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' answer is not used; the string from the one-argument CMS reset is returned as is.
    ''' </summary>
    Public Overrides Function ResetPassword(ByVal username As String, ByVal answer As String) As String
        Return m_refUserApi.ResetMembershipUserPassword(username)
    End Function

    ''' <summary>
    ''' Unlocking zeroes LoginAttempts, which puts the count below the limit, so the locked-out flag
    ''' reads False on the next lookup. This runs under the current caller, not the internal admin.
    ''' Returns False when the user is not found.
    ''' </summary>
    Public Overrides Function UnlockUser(ByVal userName As String) As Boolean
        Dim bRet As New Boolean
        Dim ekUserData As Jallavik.Cms.UserData = Nothing
        ekUserData = m_refUserApi.GetUserByUsername(userName)
        If Not (ekUserData Is Nothing) Then
            ekUserData.LoginAttempts = 0
            m_refUserApi.UpdateUser(ekUserData)
            bRet = True
        End If
        Return bRet
    End Function

    ''' <summary>
    ''' Copies only the name, email and last login date onto the stored record. Because the record
    ''' is found by that same name, the name stays unchanged; an unknown user is ignored.
    ''' </summary>
    Public Overrides Sub UpdateUser(ByVal user As System.Web.Security.MembershipUser)
        Dim ekUserData As Jallavik.Cms.UserData = Nothing
        ekUserData = m_refUserApi.GetUserByUsername(user.UserName)
        If Not (ekUserData Is Nothing) Then
            ekUserData.Username = user.UserName
            ekUserData.Email = user.Email
            ekUserData.LastLoginDate = user.LastLoginDate
            m_refUserApi.UpdateUser(ekUserData)
        End If

    End Sub
    Public Overrides Function ValidateUser(ByVal username As String, ByVal password As String) As Boolean
        Dim isValid As Boolean = False, userId As UserData = Nothing
        ' A fresh UserAPI for each login attempt, which also replaces the instance used by every
        ' later call on this provider.
        m_refUserApi = New UserAPI
        Dim selgroup As String = ""
        Dim SiteVars As SettingsData
        Dim siteApi As SiteAPI
        Dim fEmail, fUser As Boolean, bUseADAuth As Boolean = False
        Dim bADMember As Boolean = m_refUserApi.RequestInformationRef.LDAPMembershipUser
        Dim delimiter() As String
        Dim domain As DomainData()
        Dim pathIndex As Integer
        fEmail = False : fUser = False
        delimiter = CType(Array.CreateInstance(GetType(String), 0), String())
        Dim inputdomain, user, path As String
        inputdomain = "" : user = "" : path = ""
        Try
            ' Clears any reason left by a previous call, so the error properties describe only
            ' this attempt.
            ClearError()

            'Split the username
            delimiter = Split(username, "\")
            If delimiter.Length > 1 Then
                inputdomain = delimiter(0)
                user = delimiter(1)
                fUser = True
            Else
                ' Tried only when there is no backslash: name@domain puts the name first and the
                ' domain second.
                delimiter = Split(username, "@")
                If delimiter.Length > 1 Then
                    user = delimiter(0)
                    inputdomain = delimiter(1)
                    fEmail = True
                End If
            End If
            If fEmail Or fUser Then
                'is the website configured for AD Authentication
                SiteVars = New SettingsData
                siteApi = New SiteAPI
                SiteVars = siteApi.GetSiteVariables(-1)
                ' Directory login is considered only when the site's ADAuthentication setting is
                ' 1.
                If SiteVars.ADAuthentication = 1 Then
                    bUseADAuth = True
                End If
                'verify if the user is a member of a domain configured on the site
                If bUseADAuth Then
                    domain = m_refUserApi.GetDomains(1, 1)
                    If Not IsNothing(domain) Then
                        If domain.Length > 0 Then
                            For pathIndex = 0 To domain.Length - 1
                                ' For the backslash form the domain is compared with the NETBIOS
                                ' name, and for the @ form with the domain Name, both
                                ' case-insensitively. The first matching domain supplies the path.
                                If CBool(IIf(fUser = True AndAlso inputdomain.ToLower = domain(pathIndex).NETBIOSName.ToLower, 1, 0)) _
                                    OrElse CBool(IIf(fEmail = True AndAlso inputdomain.ToLower = domain(pathIndex).Name.ToLower, 1, 0)) Then
                                    path = domain(pathIndex).Path.ToString
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                    'Credentials are not provided at login time for membership users.
                    If bADMember = False And path = "" Then
                        ' When the provider is not configured as an LDAP membership user and no
                        ' domain matched, the code falls back to ordinary login with the full
                        ' username as typed.
                        bUseADAuth = False
                    End If
                End If
            End If

            If bUseADAuth Then
                ' Directory login passes only the bare user part, with the matched domain path and
                ' the configured auto-add type.
                username = user
                userId = m_refUserApi.logInUser(username, password, m_refUserApi.RequestInformationRef.HostUrl, path, "", m_refUserApi.RequestInformationRef.ActiveDirectorySettings.AutoUserAddType)
            Else
                userId = m_refUserApi.logInUser(username, password, m_refUserApi.RequestInformationRef.HostUrl)
            End If
        Catch ex As Jallavik.Cms.Exceptions.PasswordExpiredException
            ' Each catch leaves userId as Nothing, so the method returns False with the reason
            ' recorded.
            ErrorType = EnumErrorType.PasswordExpiredException
            ErrorMessage = m_refUserApi.EkMsgRef.GetMessage("lbl password expired")
        Catch ex As Jallavik.Cms.Exceptions.PasswordGracePeriodException
            ErrorType = EnumErrorType.PasswordGracePeriodException
            ErrorMessage = m_refUserApi.EkMsgRef.GetMessage("lbl password grace period")
        Catch ex As Exception
            ErrorType = EnumErrorType.Generic
            ErrorMessage = ex.Message
        End Try
        If Not userId Is Nothing Then
            ' A returned user counts only when it has a non-empty LoginIdentification; only then
            ' is the authentication cookie issued.
            If userId.LoginIdentification = "" Then
                isValid = False
            Else
                Login(username, userId)
                isValid = True
            End If
        End If


        Return isValid

    End Function
#End Region

#Region "Additional Jallavik Implementation - not required by membership"

    ''' <summary>
    ''' Runs a paged CMS user query as the internal admin, ordered by name ascending, with
    ''' searchText as the filter clause. The caller is restored in Finally.
    ''' </summary>
    Private Function FindUsers(ByVal searchText As String, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRecords As Integer, ByRef totalPages As Integer) As MembershipUserCollection
        Dim retUsers As New System.Web.Security.MembershipUserCollection
        Dim thisUser As System.Web.Security.MembershipUser
        Dim userRequest As New Jallavik.Cms.UserRequestData
        Dim CurrentUserID As Long
        Dim dtLastLoginDate As Date = Nothing
        CurrentUserID = m_refUserApi.RequestInformationRef.CallerId
        m_refUserApi.RequestInformationRef.CallerId = Jallavik.Cms.Common.EkConstants.InternalAdmin
        userRequest.Type = 1
        userRequest.Group = Jallavik.Cms.Common.EkConstants.g_AllMemberShipGroup
        userRequest.RequiredFlag = 0
        userRequest.OrderBy = "user_name"
        userRequest.OrderDirection = "asc"
        userRequest.SearchText = searchText
        userRequest.PageSize = pageSize
        userRequest.CurrentPage = pageIndex
        Dim userList As Jallavik.Cms.UserData() = Nothing
        Try
            userList = m_refUserApi.GetAllUsers(userRequest)
        Finally
            m_refUserApi.RequestInformationRef.CallerId = CurrentUserID
        End Try
        If (userRequest.RecordsAffected > 0) AndAlso (userRequest.PageSize > 0) Then
            ' Integer division rounded up: 23 records at 10 per page gives 2, and since 2*10 is
            ' not 23, the result is 3. With no records or a page size of 0, totalPages is left as
            ' the caller passed it.
            totalPages = userRequest.RecordsAffected \ userRequest.PageSize
            If (userRequest.RecordsAffected <> (totalPages * userRequest.PageSize)) Then
                totalPages = totalPages + 1
            End If
        End If
        If Not userList Is Nothing Then
            ' totalRecords changes only when a list came back; otherwise the caller's value stays.
            totalRecords = userRequest.RecordsAffected
        End If
        If Not userList Is Nothing Then
            For Each ekUserData As Jallavik.Cms.UserData In userList
                ' Reset for each record so one user's login date cannot carry over to the next.
                dtLastLoginDate = Nothing
                If ekUserData.LastLoginDate.ToString <> "" Then
                    dtLastLoginDate = CDate(ekUserData.LastLoginDate)
                End If
                thisUser = New System.Web.Security.MembershipUser(m_ProviderName, ekUserData.Username, _
                                              "", ekUserData.Email, "", "", True, IIf(ekUserData.LoginAttempts >= m_refUserApi.RequestInformationRef.LoginAttempts, True, False), CDate(ekUserData.DateCreated), _
                                              dtLastLoginDate, dtLastLoginDate, Nothing, Nothing)
                retUsers.Add(thisUser)
            Next
        End If
        Return retUsers
    End Function
    ''' <summary>
    ''' Issues the CMS authentication cookie from the UserData; the username argument is not passed
    ''' on.
    ''' </summary>
    Private Sub Login(ByVal username As String, ByVal UserInfo As UserData)

        m_refUserApi.SetAuthenticationCookie(UserInfo)
    End Sub

    ''' <summary>
    ''' Reasons ValidateUser can report; None means no failure has been recorded since the last
    ''' ClearError.
    ''' </summary>
    Public Enum EnumErrorType
        None
        Generic
        PasswordExpiredException
        PasswordGracePeriodException
    End Enum
    Public Property ErrorMessage() As String
        Get
            Return m_errorMessage
        End Get
        Set(ByVal Value As String)
            m_errorMessage = Value
        End Set
    End Property
    Public Property ErrorType() As EnumErrorType
        Get
            Return m_errorType
        End Get
        Set(ByVal Value As EnumErrorType)
            m_errorType = Value
        End Set
    End Property
    ''' <summary>
    ''' Called at the start of ValidateUser; callers may also use it to reset the reported state.
    ''' </summary>
    Public Sub ClearError()
        m_errorMessage = String.Empty
        m_errorType = EnumErrorType.None
    End Sub
#End Region


End Class
