' Logs a user into the CMS by combining the stored user record, the site variables, license checks
' and the site's directory mode, then records the login in the ASP.NET session and fires the login
' events. logIn reads the site variables into a hashtable and uses it as an options bag: it adds
' ForceLogin, memberuser, builtin and UserType entries before handing it to pLogInUser,
' pADLogInUser or pLDAPLogInUser. It then extends the returned hashtable for the caller. The rest
' of the class covers clearing a login with logout events, the authentication cookie, preference
' validation, adding a user to a group and listing directory users not yet stored in the CMS.
' Localized messages come from m_refMsg, which each method creates from m_RequestInfo only when it
' is still Nothing.
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Instrumentation
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.TellaraLDAP
Imports Jallavik.Cms.BusinessObjects
Imports Jallavik.Cms.Exceptions

Partial Public NotInheritable Class EkUser
    Implements Jallavik.Cms.DataIO.IPermission

#Region "Helpers"
    ''' <summary>
    ''' Returns the hashtable built by one of the login helpers, extended with Preferences,
    ''' MemberShipUser, Language and LastLoginDate; a result with more than one entry is what later
    ''' steps treat as success. Refusals are raised as exceptions rather than returned. The only
    ''' exit that returns without calling a login helper is the LDAP auto-add branch further down.
    ''' </summary>
    Public Function logIn(ByVal username As String, ByVal Password As String, ByVal ServerName As String, Optional ByVal Domain As String = "", Optional ByVal Protocol As String = "", Optional ByVal autologin As Boolean = False, Optional ByVal AutoAddType As Jallavik.Cms.Common.EkEnumeration.AutoAddUserTypes = Jallavik.Cms.Common.EkEnumeration.AutoAddUserTypes.TypeUnknown, Optional ByVal ForceLogin As Boolean = False) As System.Collections.Hashtable
        Dim cuser As New Collection
        Dim ADUser As New System.Collections.Hashtable
        Dim result As System.Collections.Hashtable = Nothing
        Dim EkL As New Jallavik.Cms.License.EkLicenses
        Dim EkS As Jallavik.Cms.Site.EkSite
        Dim ekUserStore As Boolean = False
        Dim userRW As DataIO.EkUserRW
        Dim oUserData As Jallavik.Cms.UserData = Nothing

        Try
            userRW = New DataIO.EkUserRW(m_RequestInfo)
            EkS = New Jallavik.Cms.Site.EkSite(m_RequestInfo)
            ' The site variables supply LicKey and ADAuthentication. Mode 1 leads to pADLogInUser,
            ' mode 2 to pLDAPLogInUser, and the remaining cases to internal pLogInUser. An empty
            ' table means the settings could not be read, so login stops at once.
            ADUser = EkS.GetSiteVariables()
            If ADUser.Count = 0 Then
                If (m_refMsg Is Nothing) Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw New Exception(m_refMsg.GetMessage("com: Could not retrieve CMS settings"))
            End If

            If ForceLogin Then
                ' The flag reaches the login helpers through this table and also turns off the
                ' external-account check below.
                ADUser.Add("ForceLogin", True)
            End If

            ' always look in internal User database to get user information
            If username IsNot Nothing Then
                ' With a Nothing username, cuser stays the empty Collection and the code takes the
                ' unknown-user path.
                cuser = userRW.GetUserByUserName(username, "", True)
            End If

            'If the user exists, convert to a userData object
            'then call OnBeforeLogin so that pre-login handlers can run.
            If cuser.Count > 0 Then
                oUserData = ConvertUserData(cuser)

                'If it's a commerce/member user, verify that we are in a MEMBER product.
                If oUserData.Id <> 999999999L Then       'Don't verify builtin admin
                    ' The site and the key must agree. A key of that kind without the site, or the
                    ' site without the key, is a license violation. When both hold or neither
                    ' holds, login continues.
                    If (DataIO.LicenseManager.LicenseManager.IsEIntranetSite(RequestInformation)) Or (DataIO.LicenseManager.LicenseManager.IsEIntranetKey(RequestInformation)) Then
                        If (DataIO.LicenseManager.LicenseManager.IsEIntranetKey(RequestInformation)) And (Not DataIO.LicenseManager.LicenseManager.IsEIntranetSite(RequestInformation)) Then
                            EkException.ThrowException(New System.Security.SecurityException("License Violation - License is for eIntranet product only."))
                        ElseIf (DataIO.LicenseManager.LicenseManager.IsEIntranetSite(RequestInformation)) And (Not DataIO.LicenseManager.LicenseManager.IsEIntranetKey(RequestInformation)) Then
                            EkException.ThrowException(New System.Security.SecurityException("License Violation - eIntranet license key is required for eIntranet use."))
                        End If
                    End If
                End If
                'If the user is a member, throw exception
                If oUserData.IsMemberShip Then
                    ' Membership users are refused when either the site or the key is of that
                    ' kind; unlike the check above, this one is not skipped for the builtin id.
                    If (DataIO.LicenseManager.LicenseManager.IsEIntranetSite(RequestInformation)) OrElse (DataIO.LicenseManager.LicenseManager.IsEIntranetKey(RequestInformation)) Then
                        EkException.ThrowException(New System.Security.SecurityException("License Violation - Member users cannot be logged into eIntranet."))
                    End If
                End If

                'Throw events for integration with external authentication
                OnBeforeLogin(oUserData)

                ' Accounts tied to an external provider (AuthenticationTypeId above zero) cannot
                ' use a password login unless ForceLogin is set. Type 1 gets a message pointing to
                ' its own login button, and every other type gets the generic message.
                If ((cuser("AuthenticationTypeId") IsNot Nothing) AndAlso (CLng(cuser("AuthenticationTypeId")) > 0)) AndAlso Not (ForceLogin) Then
                    Dim authenticationType As Long = CLng(cuser("AuthenticationTypeId"))
                    If (authenticationType = 1) Then
                        EkException.ThrowException(New Exception("Facebook accounts cannot be logged into directly.  Please use the Facebook Login button."))
                    Else
                        EkException.ThrowException(New Exception("Third party accounts cannot be logged into directly."))
                    End If
                End If

                ' The entry is removed before being added again because Hashtable.Add throws on a
                ' duplicate key; the same pattern protects "builtin".
                If ADUser.ContainsKey("memberuser") Then
                    ADUser.Remove("memberuser")
                End If

                If cuser("MemberShipUser") = 1 Then
                    ADUser.Add("memberuser", True)
                Else
                    ADUser.Add("memberuser", False)
                End If

                ' The id 999999999 gets a "builtin" flag and is always checked through internal
                ' pLogInUser, whatever the directory mode or license state.
                If cuser("UserID") = 999999999L Then
                    If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(ADUser, "builtin") Then
                        ADUser.Remove("builtin")
                    End If

                    ADUser.Add("builtin", "true")

                    result = Me.pLogInUser(ADUser, username, Password, "")
                    If result.Count > 0 Then
                        If ((Not result Is Nothing) AndAlso (result.Count > 0)) AndAlso
                           ((System.Web.HttpContext.Current IsNot Nothing) AndAlso
                            (System.Web.HttpContext.Current.Session IsNot Nothing)) Then

                            System.Web.HttpContext.Current.Session("ekuserid") = result("UserID")
                            System.Web.HttpContext.Current.Session("ekuniqueid") = result("LoginNumber")
                            System.Web.HttpContext.Current.Session("ekismembershipuser") = cuser("MemberShipUser")

                        End If
                        result.Add("Preferences", Me.pUserPreferences(cuser("Preferences")))
                        result.Add("MemberShipUser", cuser("MemberShipUser"))
                        result.Add("Language", cuser("Language"))
                    End If
                    ' Exit Try jumps past the license check, basket persistence, password
                    ' expiration and OnAfterLogin; only the Finally block runs before result is
                    ' returned.
                    Exit Try
                End If

                ' Existing users qualify for the directory branches below when they are CMS users,
                ' or membership users while LDAPMembershipUser is on. Otherwise ekUserStore stays
                ' False and they fall through to the internal branch.
                If (cuser("MemberShipUser") = 0) Or
                   (cuser("MemberShipUser") = 1 And m_RequestInfo.LDAPMembershipUser) Then
                    ' use internal authentication for cms or external user
                    ekUserStore = True
                End If
            Else
                'User doesn't exist in dB yet
                ekUserStore = True
                ' An unknown user in AD mode 1 without a domain gets the same message as a wrong
                ' password.
                If ADUser.ContainsKey("ADAuthentication") AndAlso CLng(ADUser("ADAuthentication")) = 1 AndAlso Domain = "" Then
                    If (m_refMsg Is Nothing) Then
                        m_refMsg = New EkMessageHelper(m_RequestInfo)
                    End If
                    Throw New Exception(m_refMsg.GetMessage("username and password combination is not correct"))
                End If
            End If

            ' An outdated key only writes a warning to the event log and does not stop the login.
            ' ValidLic, ValidADLic and ValidLicDomain then decide the branches below.
            EkL.Licenses = ADUser("LicKey")
            EkL.ServerName = ServerName
            EkL.VarStatus = EkS.CMSGetStatus()
            If Not EkL.IsKeyCurrent() Then
                EkException.WriteToEventLog("Your current license key is not valid for version 8. Please obtain a valid CMS400.Net version 8 key from Jallavik. Contact your Account Manager or send a request to license@vendor.example.", EventLogEntryType.Warning)
            End If
            If ADUser.ContainsKey("ADAuthentication") Then
                If m_RequestInfo.LDAPMembershipUser Then
                    ' With LDAPMembershipUser on, the caller's AutoAddType travels down as
                    ' UserType. Otherwise UserType is TypeUnknown, except in the early-return
                    ' branch.
                    ADUser.Add("UserType", AutoAddType)
                ElseIf (CLng(ADUser("ADAuthentication")) = 2) And ekUserStore And AutoAddType = Jallavik.Cms.Common.EkEnumeration.AutoAddUserTypes.TypeAutoaddLDAPMember Then
                    ' This branch covers LDAP mode 2 with an auto-add LDAP member that is not a
                    ' known CMS user. It returns a fixed hashtable with hard-coded UserID and
                    ' LoginNumber, the request's content language, IsMembership True and default
                    ' preferences. No authentication helper is called, and session values, the
                    ' basket and OnAfterLogin are skipped.
                    result = New System.Collections.Hashtable
                    result.Add("UserID", 24601)
                    result.Add("LoginNumber", "12345")
                    result.Add("UserName", "")
                    result.Add("Language", m_RequestInfo.ContentLanguage)
                    result.Add("IsMembership", True)

                    Dim up As New System.Collections.Hashtable
                    up.Add("template", "")
                    up.Add("folderid", 0)
                    up.Add("width", 0)
                    up.Add("height", 0)
                    up.Add("folderpath", "")
                    up.Add("dispborders", "")
                    up.Add("disptitletext", "")
                    up.Add("pagesize", m_RequestInfo.PagingSize)
                    result.Add("Preferences", up)
                    Return result
                Else
                    ADUser.Add("UserType", Jallavik.Cms.Common.EkEnumeration.AutoAddUserTypes.TypeUnknown)
                End If

                If CLng(ADUser("ADAuthentication")) = 1 AndAlso ekUserStore AndAlso Not String.IsNullOrEmpty(Domain) Then
                    If (EkL.ValidADLic AndAlso EkL.ValidLicDomain) Or ServerName = "localhost" Or ServerName = "127.0.0.1" Then
                        result = pADLogInUser(0, ADUser, username, Password, Domain, Protocol, autologin)
                    Else
                        If m_refMsg Is Nothing Then
                            m_refMsg = New EkMessageHelper(m_RequestInfo)
                        End If
                        Throw New Exception(m_refMsg.GetMessage("com:license violation"))
                    End If
                ElseIf CLng(ADUser("ADAuthentication")) = 2 AndAlso ekUserStore Then
                    If (EkL.ValidADLic AndAlso EkL.ValidLicDomain) Or ServerName = "localhost" Or ServerName = "127.0.0.1" Then
                        ' LDAP uses the site's ADDomainName, not the Domain argument. Domain is
                        ' then replaced with that setting's LDAP base, so the lookup after login
                        ' searches under it.
                        result = pLDAPLogInUser(0, ADUser, username, Password, ADUser("ADDomainName").ToString(), Protocol)
                        Dim ldapBase As String = EkFunctions.GetLDAPSettings(ADUser("ADDomainName").ToString()).Base
                        Domain = ldapBase
                    Else
                        If m_refMsg Is Nothing Then
                            m_refMsg = New EkMessageHelper(m_RequestInfo)
                        End If
                        Throw New Exception(m_refMsg.GetMessage("com:license violation"))
                    End If
                ElseIf (EkL.ValidLic AndAlso EkL.ValidLicDomain) Or ServerName = "localhost" Or ServerName = "127.0.0.1" Then

                    If cuser.Count > 0 Then
                        ' A stored user tied to a domain cannot log in internally. With mode 0 and
                        ' a valid AD license this is reported as an authentication error; in every
                        ' other case it is reported as a license violation.
                        If cuser("Domain") <> "" AndAlso
                           CLng(ADUser("ADAuthentication")) = 0 AndAlso
                           EkL.ValidADLic() Then
                            If m_refMsg Is Nothing Then
                                m_refMsg = New EkMessageHelper(m_RequestInfo)
                            End If
                            Throw New Exception(m_refMsg.GetMessage("com: authentication error"))
                        End If

                        If Not cuser("Domain") = "" Then
                            If m_refMsg Is Nothing Then
                                m_refMsg = New EkMessageHelper(m_RequestInfo)
                            End If
                            Throw New Exception(m_refMsg.GetMessage("com:license violation"))
                        End If
                    Else
                        ' If cuser.Count = 0, AKA we didn't find a user by the username we were
                        ' given - we don't first tell the user that the password is good.
                        ' Instead we give them a proper response:  invalid username
                        ' and password combination.
                        If m_refMsg Is Nothing Then
                            m_refMsg = New EkMessageHelper(m_RequestInfo)
                        End If
                        Throw New Exception(m_refMsg.GetMessage("username and password combination is not correct"))
                    End If
                    result = pLogInUser(ADUser, username, Password, "")
                Else
                    If m_refMsg Is Nothing Then
                        m_refMsg = New EkMessageHelper(m_RequestInfo)
                    End If
                    Throw New Exception(m_refMsg.GetMessage("com:license violation"))
                End If

                ' A user who was not in the database before a directory login is read again by
                ' name and DNS-form domain. This gives oUserData for OnAfterLogin and lets cuser
                ' supply MemberShipUser and Language below.
                If cuser.Count = 0 Then
                    cuser = userRW.GetUserByUserNamev2_0(username, ConvertDomaintoDNSFormat(Domain), True, False)
                    If cuser IsNot Nothing Then
                        oUserData = ConvertUserData(cuser)
                    End If
                End If

            Else
                ' Reached when the site variables hold no ADAuthentication entry at all.
                If (m_refMsg Is Nothing) Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw New Exception(m_refMsg.GetMessage("com: Could not retrieve ADIntegration setting"))
            End If

            ' More than one entry counts as a successful login. Otherwise only the failed-attempt
            ' logging in the ElseIf below can run.
            If result.Count > 1 Then
                If ((System.Web.HttpContext.Current IsNot Nothing) AndAlso
                    (System.Web.HttpContext.Current.Session IsNot Nothing)) Then

                    System.Web.HttpContext.Current.Session("ekismembershipuser") = cuser("MemberShipUser")
                End If
                ' Keyed by ClientTellaraGUID, the client's basket is kept for the signed-in user
                ' id.
                userRW.PersistBasket(result("UserID"), m_RequestInfo.ClientTellaraGUID)
                Dim isCommerceAdmin = userRW.IsUserIdCommerceAdmin(result("UserID"))

                'Figure out if the user id and password are a commerce admin.
                If (m_RequestInfo.CommerceSettings.ComplianceMode AndAlso isCommerceAdmin) OrElse
                    (PasswordValidator.PasswordExpirationEnabled AndAlso PasswordValidator.RequiresPasswordExpiration(result("UserID"))) Then
                    If ((Not ADUser.ContainsKey("ADAuthentication")) OrElse
                        CLng(ADUser("ADAuthentication")) = 0) Then

                        Dim days As Int16

                        'If the compliance mode is on and password expiration is disabled, default to 90 days.
                        If m_RequestInfo.CommerceSettings.ComplianceMode AndAlso Not PasswordValidator.PasswordExpirationEnabled Then
                            days = 90
                        ElseIf PasswordValidator.PasswordExpirationEnabled Then
                            If (isCommerceAdmin AndAlso m_RequestInfo.PasswordExpireDays > 90) Then
                                days = 90
                            Else
                                days = m_RequestInfo.PasswordExpireDays
                            End If
                        End If

                        ' A missing or MinValue change date counts as expired. With days = 90, a
                        ' change 95 days ago raises PasswordExpiredException, 87 days ago falls in
                        ' the five-day grace window and raises PasswordGracePeriodException, and
                        ' 40 days ago only logs success. Both exceptions come after
                        ' authentication, so the session values and OnAfterLogin below are not
                        ' reached.
                        If (Not result.ContainsKey("LastPasswordChangeDate") OrElse
                            (result("LastPasswordChangeDate") <= Date.MinValue) OrElse
                            System.Convert.ToDateTime(result("LastPasswordChangeDate")).AddDays(days) <= Date.UtcNow) Then
                            Log.WriteMessage(String.Concat("Successful login attempt with expired password for user id ", result("UserID").ToString(), " ", username, " from  ", m_RequestInfo.RemoteIP), {"CommerceAuthentication"}, GetLogProperties(result("UserID")))
                            'Throw an exception back to the callers
                            If (m_refMsg Is Nothing) Then
                                m_refMsg = New EkMessageHelper(m_RequestInfo)
                            End If
                            Throw New PasswordExpiredException(m_refMsg.GetMessage("lbl password expired"))
                        ElseIf System.Convert.ToDateTime(result("LastPasswordChangeDate")).AddDays(days - 5) <= Date.UtcNow Then
                            Log.WriteMessage(String.Concat("Successful login attempt with grace period for user id ", result("UserID").ToString(), " ", username, " from  ", m_RequestInfo.RemoteIP), {"CommerceAuthentication"}, GetLogProperties(result("UserID")))
                            'Throw an exception back to the callers
                            If (m_refMsg Is Nothing) Then
                                m_refMsg = New EkMessageHelper(m_RequestInfo)
                            End If
                            Throw New PasswordGracePeriodException(m_refMsg.GetMessage("lbl password grace period"))
                        Else
                            Log.WriteMessage(String.Concat("Successful login attempt for user id ", result("UserID").ToString(), " ", username, " from  ", m_RequestInfo.RemoteIP), {"CommerceAuthentication"}, GetLogProperties(result("UserID")))
                        End If
                    End If
                End If

                ' Preferences are added only when the stored record has them. LastLoginDate falls
                ' back to the current UTC time when the record lacks it.
                If EkFunctions.DoesKeyExist(cuser, "Preferences") Then
                    result.Add("Preferences", Me.pUserPreferences(cuser("Preferences")))
                End If

                result.Add("MemberShipUser", cuser("MemberShipUser"))
                result.Add("Language", cuser("Language"))

                If (EkFunctions.DoesKeyExist(cuser, "LastLoginDate")) Then
                    result.Add("LastLoginDate", cuser("LastLoginDate"))
                Else
                    result.Add("LastLoginDate", Date.UtcNow)
                End If
            ElseIf (m_RequestInfo.CommerceSettings.ComplianceMode AndAlso userRW.IsUserNameCommerceAdmin(username)) Then
                Log.WriteMessage(String.Concat("Failed login attempt for ", username, " from  ", m_RequestInfo.RemoteIP), {"CommerceAuthentication"}, GetLogProperties())
            End If

            ' The session keeps the user id and login number for later requests. Nothing is
            ' written when there is no HTTP context or session state.
            If ((result IsNot Nothing) AndAlso (result.Count > 0)) AndAlso
                ((System.Web.HttpContext.Current IsNot Nothing) AndAlso
                (System.Web.HttpContext.Current.Session IsNot Nothing)) Then

                System.Web.HttpContext.Current.Session("ekuserid") = result("UserID")
                System.Web.HttpContext.Current.Session("ekuniqueid") = result("LoginNumber")
            End If

            ' oUserData is set when the user existed up front or was read back after a directory
            ' login.
            If oUserData IsNot Nothing Then
                'We validated the user or made a new account, call onafterlogin
                OnAfterLogin(oUserData)
            End If
        Catch ex As Exception
            ' An exception whose inner message is "account locked", in any letter case, is logged
            ' as a failed attempt and rethrown directly. All others, including license and
            ' password-expiry exceptions, go through EkException.ThrowException.
            If ex.InnerException IsNot Nothing AndAlso
               ex.InnerException.Message.ToLower() = "account locked" Then
                Log.WriteMessage(String.Concat("Failed login attempt for ", username, " from  ", m_RequestInfo.RemoteIP), {"CommerceAuthentication"}, GetLogProperties())
                Throw ex
            End If
            EkException.ThrowException(ex)
        Finally
            ' Finally also runs on the Exit Try path and the early Return.
            EkL = Nothing
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Clears the user's stored unique login identification through EkContentRW, wrapped in
    ''' OnBeforeLogout and OnAfterLogout. When no record is found for the id, the clear still runs
    ''' but neither event fires. An exception from the clear skips OnAfterLogout.
    ''' </summary>
    Public Sub clearUserUniqueIdentification(ByVal userID As Int64)
        Dim ui As Jallavik.Cms.UserData = Nothing
        Dim aUserInfo As Collection = Nothing

        Try
            Dim eCR As New EkContentRW(m_RequestInfo)
            aUserInfo = New DataIO.EkUserRW(m_RequestInfo).GetUserByID(userID, False, False)
            If (aUserInfo IsNot Nothing) Then
                ui = ConvertUserData(aUserInfo)
            End If
            If (ui IsNot Nothing) Then
                OnBeforeLogout(ui)
            End If

            eCR.clearUserUniqueIdentification(userID)

            If (ui IsNot Nothing) Then
                OnAfterLogout(ui)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

#Region "Authentication Cookie"
    ''' <summary>
    ''' These overloads fill in the default currency and then the default content language. The last
    ''' overload passes everything to RequestInformationManager, which writes the cookie.
    ''' </summary>
    Public Sub SetAuthenticationCookie(ByVal userInfo As Jallavik.Cms.UserData)
        SetAuthenticationCookie(userInfo, RequestInformation.CommerceSettings.DefaultCurrencyId)
    End Sub
    Public Sub SetAuthenticationCookie(ByVal userInfo As Jallavik.Cms.UserData, ByVal currencyId As Long)
        SetAuthenticationCookie(userInfo, currencyId, RequestInformation.DefaultContentLanguage)
    End Sub
    Public Sub SetAuthenticationCookie(ByVal userInfo As Jallavik.Cms.UserData, ByVal currencyId As Long, ByVal languageId As Integer)
        Dim manager As New RequestInformationManager()
        manager.SetAuthenticationCookie(userInfo, RequestInformation, currencyId, languageId)
    End Sub
    ''' <summary>
    ''' Expires the "ecm" cookie a year in the past with path "/", so the browser drops it. Runs
    ''' only when the HTTP context is valid and the request carries the cookie.
    ''' </summary>
    Public Sub DeleteCookie()
        If (Common.EkFunctions.IsContextValid()) AndAlso System.Web.HttpContext.Current.Request.Cookies("ecm") IsNot Nothing Then
            System.Web.HttpContext.Current.Request.Cookies("ecm").Path = "/"
            System.Web.HttpContext.Current.Request.Cookies("ecm").Expires = DateTime.UtcNow.AddYears(-1)
            ' Response.SetCookie sends the changed cookie back with the past expiry. Changing only
            ' the request copy would never reach the browser.
            System.Web.HttpContext.Current.Response.SetCookie(System.Web.HttpContext.Current.Request.Cookies("ecm"))
        End If
    End Sub
#End Region

    Private Function ValidateUserPrefCollection(ByVal inCol As Collection) As Boolean
        ' This function will validate an user preference by checking
        ' existance of all required fields, and validating their
        ' values.

        Try

            ' First, we check to see that all required fields are present

            If Not Jallavik.Cms.Common.EkFunctions.DoesKeyExist(inCol, "width") Then Throw New Exception("The 'width' key is missing. ")
            If Not Jallavik.Cms.Common.EkFunctions.DoesKeyExist(inCol, "height") Then Throw New Exception("The 'height' key is missing. ")

            ' Now, we check to see that all of the required fields contain proper values

            If Not Jallavik.Cms.Common.EkFunctions.IsNumeric(inCol("width")) Then Throw New Exception("'width' must be a number. ")
            If Not Jallavik.Cms.Common.EkFunctions.IsNumeric(inCol("height")) Then Throw New Exception("'height' must be a number. ")

        Catch ex As Exception
            ' Any failure, including a missing key, is re-raised as a plain Exception with the
            ' method tag appended, so callers see only the message. The function returns True on
            ' success and never returns False.
            Throw New Exception(ex.Message & " [EKUser->ValidateUserPrefCollection] ")
        End Try

        Return True
    End Function


    ''' <summary>
    ''' Adds a user to a group after several checks: the user must exist, and membership users may
    ''' not join group 1 and CMS users may not join group 888888 (the messages call these the admin
    ''' and membership groups). The group must exist, and the user may not already be in it. Each
    ''' failed check raises an exception, and ok becomes True only after AddUserToGroupv2_0 returns.
    ''' </summary>
    Private Function pAddUserToGroup(ByVal CallerId As Long, ByVal UserID As Long, ByVal groupId As Long) As Boolean
        Dim ok As Boolean
        Dim uRW As Jallavik.Cms.DataIO.EkUserRW
        Dim cUserData As Collection

        Try
            uRW = New Jallavik.Cms.DataIO.EkUserRW(m_RequestInfo)

            cUserData = uRW.GetUserByID(UserID, False, False)
            If cUserData.Count = 0 Then
                If m_refMsg Is Nothing Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If

                Throw New Exception(m_refMsg.GetMessage("com: user does not exist"))
            End If

            ' The DoesKeyExist guard means a record without MemberShipUser skips both group
            ' restrictions.
            If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(cUserData, "MemberShipUser") AndAlso (CInt(cUserData("MemberShipUser")) = 1) AndAlso groupId = 1 Then
                If m_refMsg Is Nothing Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If

                'cannot add member user to admin group
                Throw New Exception(m_refMsg.GetMessage("com: cannot add membership user to admin group"))
            End If

            If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(cUserData, "MemberShipUser") AndAlso (CInt(cUserData("MemberShipUser")) = 0) AndAlso groupId = 888888 Then
                If m_refMsg Is Nothing Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If

                'cannot add content user to member group
                Throw New Exception(m_refMsg.GetMessage("com: cannot add CMS user to membership group"))
            End If

            ' cUserData is reused, first for the group record and then for the user's group list;
            ' a Count of 0 here means no such group.
            cUserData = uRW.GetUserGroupByIDv2_0(groupId)
            If cUserData.Count = 0 Then
                If m_refMsg Is Nothing Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If

                Throw New Exception(m_refMsg.GetMessage("com: user group does not exist"))
            End If
            'Check if the user is already added.
            cUserData = uRW.GetGroupsUserIsInv2_0(UserID, "groupid")
            If cUserData.Count <> 0 Then
                ' A duplicate membership raises an exception instead of adding the user a second
                ' time.
                For Each item As Collection In cUserData ' This is a group collection
                    If item("UserGroupID") = groupId Then ' user is already there

                        If m_refMsg Is Nothing Then
                            m_refMsg = New EkMessageHelper(m_RequestInfo)
                        End If

                        Throw New Exception(m_refMsg.GetMessage("com: user already in group"))
                    End If
                Next
            End If

            uRW.AddUserToGroupv2_0(UserID, groupId)
            ok = True
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return ok
    End Function

    ''' <summary>
    ''' Returns the users from EkADUser.GetAllUsers that are not yet in the CMS database. Each is
    ''' matched by username, and also by domain when the directory user has one.
    ''' </summary>
    Private Function pGetAvailableADUsers(ByVal CallerId As Long, _
                                          ByVal Attributes As Collection, _
                                          ByVal Filter As Collection, _
                                          ByVal Sort As String, _
                                          ByVal Domain As String, _
                                          ByVal Mapping As AdMappingData(), _
                                          ByVal WildCard As Integer) As UserData()

        Dim ADUsers As UserData() = Nothing
        Dim foundMatchingCMSUser As Boolean = False
        Dim AdUserList As ArrayList = Nothing

        Try
            Dim uRW As New Jallavik.Cms.DataIO.EkUserRW(m_RequestInfo)
            Dim userAD As New EkADUser(m_RequestInfo)
            Dim CMSUser As UserData
            Dim CMSCollection As Collection

            ' The result starts as an empty array, so callers get zero users rather than Nothing.
            ' An empty Domain with ADAdvancedConfig on skips the directory query entirely.
            ADUsers = CType(Array.CreateInstance(GetType(UserData), 0), UserData())

            If Not ((Domain.Length = 0) And (m_RequestInfo.ADAdvancedConfig)) Then
                ADUsers = userAD.GetAllUsers(Attributes, Filter, Sort, Domain, Mapping, WildCard)

                ' Each of the ADUsers is checked against the CMS database.
                AdUserList = New ArrayList(ADUsers)

                ' The loop walks backwards so RemoveAt(i) shifts only entries already checked.
                ' Example: for [a, b, c] with b in the CMS, i=2 keeps c, i=1 removes b and i=0
                ' keeps a, leaving [a, c].
                For i As Integer = AdUserList.Count - 1 To 0 Step -1
                    CMSUser = CType(AdUserList.Item(i), UserData)

                    If CMSUser.Domain <> "" Then
                        CMSCollection = uRW.GetUserByUserNamev2_0(CMSUser.Username, CMSUser.Domain, False, False)
                    Else
                        CMSCollection = uRW.GetUserByUserNamev2_0(CMSUser.Username, "", False, False)
                    End If

                    If CMSCollection.Count > 0 Then
                        foundMatchingCMSUser = True
                        AdUserList.RemoveAt(i)
                    End If
                    CMSCollection = Nothing
                    CMSUser = Nothing
                Next
            End If

            ' The array is rebuilt only when something was removed; otherwise the array from
            ' GetAllUsers is returned as it is.
            If foundMatchingCMSUser Then
                ADUsers = CType(AdUserList.ToArray(GetType(UserData)), UserData())
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return ADUsers
    End Function
#End Region

End Class
