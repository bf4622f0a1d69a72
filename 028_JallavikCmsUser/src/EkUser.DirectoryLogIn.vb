' Signs a user in through Active Directory or an LDAP server, finds or creates the matching CMS
' user record, and then logs that record into the CMS through pLogInUser. pADLogInUser and
' pLDAPLogInUser are the entry points. Each looks up the CMS user by name and directory domain.
' When none exists, it may auto-create one through pAddUserFromAD, pAddMemberUserFromAD or
' pAddLDAPUser before logging in. Errors are raised as exceptions whose text comes from m_refMsg,
' which is created on first need, and the outer catch hands them to EkException.ThrowException.
' The code treats a True or nonzero result from the add and update helpers as failure and zero or
' False as success.
Option Explicit On

Imports Jallavik.Cms.Site
Imports Jallavik.Cms.TellaraLDAP
Imports Jallavik.Cms.DataIO

Imports Jallavik.Cms.Common
Imports System.DirectoryServices
Imports Jallavik.Cms.Instrumentation

Partial Public NotInheritable Class EkUser
    Implements IPermission

#Region " pAddUserFromAD "
    ''' <summary>
    ''' Adds a standard CMS user from AD by passing type code 1000 to the shared helper.
    ''' pADLogInUser passes on its nonzero-means-failure result unchanged.
    ''' </summary>
    Private Function pAddUserFromAD(ByVal CallerId As Long, ByVal username As String, ByVal Domain As String) As Long
        Return pAddUserFromADbyTypeV4(CallerId, 1000, username, Domain)
    End Function
#End Region
#Region " pAddMemberUserFromAD "
    ''' <summary>
    ''' Same as pAddUserFromAD but with type code 2000. pADLogInUser picks this path when
    ''' Parameters("UserType") is MemberUserFromAD.
    ''' </summary>
    Private Function pAddMemberUserFromAD(ByVal CallerId As Long, ByVal username As String, ByVal Domain As String) As Long
        Return pAddUserFromADbyTypeV4(CallerId, 2000, username, Domain)
    End Function
#End Region
#Region " pAddLDAPUser "
    ''' <summary>
    ''' Builds the field collection for a new CMS user from LDAP directory data and adds it,
    ''' returning 0 on success. Domain is ByRef: when the directory returns the user, Domain is
    ''' overwritten with the directory's domain, so the caller's variable (user in pLDAPLogInUser)
    ''' then holds that value for the later pLogInUser call.
    ''' </summary>
    Private Function pAddLDAPUser(ByVal CallerId As Long, ByVal username As String, ByRef Domain As String, ByVal AutoAddType As EkEnumeration.AutoAddUserTypes) As Long

        Dim myParams As New Collection
        Dim bReturn As Boolean
        Dim oUser As New UserData
        ' Starts as an empty array so the variable is never Nothing before GetADMappingArray
        ' replaces it.
        Dim adMapping() As Jallavik.Cms.AdMappingData = Array.CreateInstance(GetType(Jallavik.Cms.AdMappingData), 0)
        Dim ADProp As New Hashtable

        Dim UserRw As EkUserRW
        Dim LDAPData As New LDAPSettingsData

        Try
            Try

                UserRw = New EkUserRW(m_RequestInfo)
                Dim ADUser As New EkADUser(m_RequestInfo)
                Dim siteapi As New EkSite(m_RequestInfo)

                ' The mapping tells GetLDAPUserInformation which directory attributes fill which
                ' user fields. An empty mapping is raised as an exception, and the inner catch
                ' below turns that into the fallback fields.
                adMapping = UserRw.GetADMappingArray("userprop", 1, 0, 2)

                If (adMapping.Length = 0) Then
                    If m_refMsg Is Nothing Then
                        m_refMsg = New Common.EkMessageHelper(m_RequestInfo)
                    End If
                    Throw New Exception(m_refMsg.GetMessage("com: Could not retrieve AD mapping information"))
                End If

                ' The LDAP connection settings come from the site variables, not from the Domain
                ' argument.
                LDAPData = CType(siteapi.GetSiteVariables()("LDAPSettings"), LDAPSettingsData)
                oUser = ADUser.GetLDAPUserInformation(username, Domain, LDAPData, adMapping)

                ' An empty Username means the directory lookup found nobody. The Else branch then
                ' builds the record from the login name alone.
                If (oUser.Username <> "") Then

                    myParams.Add(oUser.Username, "UserName", Nothing, Nothing)
                    ' The password field is filled with the username. Password validation is
                    ' turned off further down through NotValidatePwd.
                    myParams.Add(oUser.Username, "Password", Nothing, Nothing)

                    ' Each missing name part falls back to the username. For example, a user with
                    ' no FirstName or LastName gets both set to the username.
                    If Len(oUser.FirstName) > 0 Then
                        myParams.Add(oUser.FirstName, "FirstName", Nothing, Nothing)
                    Else
                        myParams.Add(oUser.Username, "FirstName", Nothing, Nothing)
                    End If

                    If Len(oUser.LastName) > 0 Then
                        myParams.Add(oUser.LastName, "LastName", Nothing, Nothing)
                    Else
                        myParams.Add(oUser.Username, "LastName", Nothing, Nothing)
                    End If

                    If oUser.DisplayName <> "" Then
                        myParams.Add(oUser.DisplayName, "DisplayName", Nothing, Nothing)
                    Else
                        myParams.Add(oUser.Username, "DisplayName", Nothing, Nothing)
                    End If

                    myParams.Add(oUser.Email, "EmailAddr1", Nothing, Nothing)

                    ' Hands the directory's domain back to the caller through the ByRef parameter.
                    ' The same value is stored in the Domain field added below.
                    Domain = oUser.Domain

                Else

                    ' The user is not in the directory, so every name field takes the login name
                    ' and the email is left blank.
                    myParams.Add(username, "UserName", Nothing, Nothing)
                    myParams.Add(username, "DisplayName", Nothing, Nothing)
                    myParams.Add(username, "Password", Nothing, Nothing)
                    myParams.Add(username, "FirstName", Nothing, Nothing)
                    myParams.Add(username, "LastName", Nothing, Nothing)
                    myParams.Add("", "EmailAddr1", Nothing, Nothing)

                End If

            Catch ex As Exception
                ' Any failure while reading directory properties is logged at Information level
                ' only, and the user is still created from the login name.
                EkException.WriteToEventLog(ex.Message, EventLogEntryType.Information)
                'error getting AD user properties for this user, go ahead and create them anyhow
                myParams.Add(username, "UserName", Nothing, Nothing)
                myParams.Add(username, "DisplayName", Nothing, Nothing)
                myParams.Add(username, "Password", Nothing, Nothing)
                myParams.Add(username, "FirstName", Nothing, Nothing)
                myParams.Add(username, "LastName", Nothing, Nothing)
                myParams.Add("", "EmailAddr1", Nothing, Nothing)
            End Try
            ' These fields are added on every path, whether or not directory data was read. On the
            ' directory path, Domain holds the value copied from oUser.
            myParams.Add("", "EditorOptions", Nothing, Nothing)
            myParams.Add(0, "Language", Nothing, Nothing)
            myParams.Add(1, "DisableMsg", Nothing, Nothing)
            myParams.Add(Domain, "Domain", Nothing, Nothing)
            myParams.Add("", "UserPath", Nothing, Nothing)
            myParams.Add(True, "NotValidatePwd", Nothing, Nothing)

            ' UserFromAD adds a standard user through pAddUser. Any other type goes through
            ' pAddUserByType with type code 2000.
            If AutoAddType = EkEnumeration.AutoAddUserTypes.UserFromAD Then
                bReturn = pAddUser(CallerId, myParams)
            Else
                bReturn = pAddUserByType(CallerId, myParams, 2000)
            End If
            ' pAddUser and pAddUserByType return True on failure, so True raises "Could not add
            ' user to CMS".
            If bReturn Then
                If m_refMsg Is Nothing Then
                    m_refMsg = New Common.EkMessageHelper(m_RequestInfo)
                End If
                Throw New Exception(m_refMsg.GetMessage("com: Could not add user to CMS"))
            Else
                Return 0 'added the user just fine...
            End If

        Catch ex As Exception
            ' Errors from both the add step and the mapping check end up here.
            EkException.ThrowException(ex)
        End Try

    End Function

#End Region
#Region "pADLogInUser"

    ''' <summary>
    ''' Signs in an AD user and returns the session data from pLogInUser. It authenticates (unless
    ''' ForceLogin or autologin is set), finds the CMS record, refreshes it from AD when
    ''' ADIntegration is set, or auto-creates it when ADAutoUserAdd allows. It then optionally syncs
    ''' group membership.
    ''' </summary>
    Private Function pADLogInUser(ByVal CallerId As Long, ByVal Parameters As Hashtable, ByVal username As String, ByVal Password As String, ByRef Domain As String, ByRef Protocol As String, Optional autologin As Boolean = False) As Hashtable
        Dim parameter As String = ""
        Dim authenticated As Boolean = False
        Dim aliasedUsers As New Collection
        Dim forceLogin As Boolean = False
        Dim userInfo As Hashtable
        Dim ADUser As EkADUser
        Dim UserRw As EkUserRW

        Try

            ' ForceLogin is read only when the key is present. Otherwise it stays False.
            If Parameters.ContainsKey("ForceLogin") Then
                forceLogin = CBool(Parameters("ForceLogin"))
            End If

            UserRw = New EkUserRW(Me.m_RequestInfo)
            ADUser = New EkADUser(Me.m_RequestInfo)
            Dim site As String = m_strSite

            ' ForceLogin and autologin skip the directory password check. Otherwise a non-empty result from
            ' Authenticate counts as success.
            If forceLogin = False Then
                If autologin = True Then
                    authenticated = True
                Else
                    authenticated = (CStr(ADUser.Authenticate(username, Password, Domain, Protocol)) <> "")
                End If
            Else
                authenticated = True
            End If

            If Not (authenticated) Then
                If m_refMsg Is Nothing Then
                    m_refMsg = New Common.EkMessageHelper(m_RequestInfo)
                End If
                Throw New Exception(m_refMsg.GetMessage("com: Could not Authenticate user against AD"))

            Else

                ' The CMS stores AD users under the domain path form from GetDomainPath, not the
                ' raw Domain string. The rest of the method uses ADDomain for that reason.
                Dim ADDomain As String = EkConstants.GetDomainPath(Domain)
                aliasedUsers = UserRw.GetUserByUserNamev2_0(username, ADDomain, False, False)

                ' No CMS user has this name. The method then reads the AD record's AuthGuid and
                ' looks for a CMS user tied to that guid, so a user whose AD login name changed
                ' still maps to their existing record.
                If Not aliasedUsers.Count Then
                    Dim userProps() As Jallavik.Cms.AdMappingData = UserRw.GetADMappingArray("userprop", 1, 0, 2)
                    Dim userInformation As Collection

                    ' The mapping array tells GetUserInformation which AD properties to fetch. The
                    ' method needs the AuthGuid property here.
                    userInformation = ADUser.GetUserInformation("", username, ADDomain, userProps)
                    If EkFunctions.DoesKeyExist(userInformation, "AuthGuid") Then
                        If userInformation("AuthGuid") <> "" Then
                            parameter = UserRw.GetUserNameByAuthGuid(CStr(userInformation("AuthGuid")))
                            If parameter <> "" Then
                                aliasedUsers = UserRw.GetUserByUserNamev2_0(parameter, ADDomain, False, False)
                            End If
                        End If
                    End If
                End If

                ' Either the direct name lookup or the AuthGuid lookup found a CMS record.
                If aliasedUsers.Count <> 0 Then

                    ' Only with ADIntegration set are the CMS fields refreshed from AD. The name
                    ' from the AuthGuid lookup is used when there is one, otherwise the login
                    ' name.
                    If CBool(Parameters("ADIntegration")) Then

                        If parameter = "" Then
                            parameter = username
                        End If

                        ' A True result means the update failed.
                        If pUpdateUsersInfoFromAD(CallerId, parameter, ADDomain) Then
                            If m_refMsg Is Nothing Then
                                m_refMsg = New Common.EkMessageHelper(m_RequestInfo)
                            End If
                            Throw New Exception(m_refMsg.GetMessage("com: Could not update CMS user information"))
                        End If

                    End If

                    ' Logs in under the login name in ADDomain. An empty Hashtable result means
                    ' the CMS login failed.
                    userInfo = pLogInUser(Parameters, username, username, ADDomain)

                    If userInfo.Count = 0 Then

                        If m_refMsg Is Nothing Then
                            m_refMsg = New Common.EkMessageHelper(m_RequestInfo)
                        End If
                        Throw New Exception(m_refMsg.GetMessage("com: Could not Authenticate user against CMS"))
                    End If
                Else
                    'see if we're allowed to auto add this user...
                    If Not (Parameters.ContainsKey("ADAutoUserAdd")) Then
                        If m_refMsg Is Nothing Then
                            m_refMsg = New Common.EkMessageHelper(m_RequestInfo)
                        End If
                        Throw New Exception(m_refMsg.GetMessage("com: Could not retrieve ADIntegration setting"))
                    End If

                    ' A missing mapping is rejected before any auto-add is tried. This happens
                    ' even though the add helpers get no mapping from here.
                    Dim ADProp() As Cms.AdMappingData = UserRw.GetADMappingArray("userprop", 1, 0, 2)

                    If (ADProp.Length = 0) Then
                        If m_refMsg Is Nothing Then
                            m_refMsg = New Common.EkMessageHelper(m_RequestInfo)
                        End If
                        Throw New Exception(m_refMsg.GetMessage("com: Could not retrieve AD mapping information"))
                    End If

                    ' With ADAutoUserAdd False, an unknown user is refused with the same "Could
                    ' not Authenticate user against AD" message used for a bad password.
                    If CBool(Parameters("ADAutoUserAdd")) Then
                        'auto user add allowed, see if we are a member user.
                        Dim luserinfo As Long
                        ' Member users are chosen only when UserType is present and equals
                        ' MemberUserFromAD. Any other value adds a standard user.
                        If EkFunctions.DoesKeyExist(Parameters, "UserType") _
                            AndAlso Parameters("UserType") = EkEnumeration.AutoAddUserTypes.MemberUserFromAD Then
                            luserinfo = pAddMemberUserFromAD(CallerId, username, ADDomain)
                        Else
                            luserinfo = pAddUserFromAD(CallerId, username, ADDomain)
                        End If
                        ' Zero means the user was added. A nonzero value is raised as an add
                        ' error.
                        If luserinfo Then
                            If m_refMsg Is Nothing Then
                                m_refMsg = New Common.EkMessageHelper(m_RequestInfo)
                            End If
                            Throw New Exception(m_refMsg.GetMessage("com: add user from AD error"))

                        Else
                            userInfo = pLogInUser(Parameters, username, username, ADDomain)

                            If userInfo.Count = 0 Then

                                If m_refMsg Is Nothing Then
                                    m_refMsg = New Common.EkMessageHelper(m_RequestInfo)
                                End If
                                Throw New Exception(m_refMsg.GetMessage("com: Could not Authenticate user against CMS"))
                            End If
                        End If
                    Else
                        If m_refMsg Is Nothing Then
                            m_refMsg = New Common.EkMessageHelper(m_RequestInfo)
                        End If
                        Throw New Exception(m_refMsg.GetMessage("com: Could not Authenticate user against AD"))
                    End If

                End If

                ' ADAutoUserToGroup must exist in Parameters even after a successful login. If it
                ' is missing, the login is turned into an exception.
                If Not (Parameters.ContainsKey("ADAutoUserToGroup")) Then
                    If m_refMsg Is Nothing Then
                        m_refMsg = New Common.EkMessageHelper(m_RequestInfo)
                    End If
                    Throw New Exception(m_refMsg.GetMessage("com: Could not retrieve ADIntegration setting"))
                End If

                ' When enabled, CMS group membership is synced from AD on every login. A True
                ' result from the update means failure.
                If CBool(Parameters("ADAutoUserToGroup")) Then
                    'auto add user to usergroup allowed
                    If pUpdateADUserInCMSGroups(CallerId, username, ADDomain) Then
                        If m_refMsg Is Nothing Then
                            m_refMsg = New Common.EkMessageHelper(m_RequestInfo)
                        End If
                        Throw New Exception(m_refMsg.GetMessage("com: error updateing ad user group info"))
                    End If
                End If

                Return userInfo

            End If

        Catch ex As Exception

            ' The empty Hashtable after the Try block is returned only if ThrowException returns
            ' instead of throwing.
            EkException.ThrowException(ex)

        Finally

            ADUser = Nothing
            UserRw = Nothing
            aliasedUsers = Nothing

        End Try

        Return New Hashtable

    End Function

    ''' <summary>
    ''' Signs in an LDAP user and returns the session data from pLogInUser. Domain carries a packed
    ''' server description: segments split by "&lt;/server&gt;", the second segment holding
    ''' candidate nodes split by "&lt;/&gt;", and an optional third holding the root DSE. The method
    ''' builds the user's distinguished-name context (user), authenticates against it, and logs in
    ''' or auto-creates the user. LDAPAuthenticate returning 0 means success.
    ''' </summary>
    Private Function pLDAPLogInUser(ByVal CallerId As Long, ByVal Parameters As Hashtable, ByVal username As String _
                                  , ByVal Password As String, ByRef Domain As String, ByRef Protocol As String) As Hashtable
        Dim aliasedUsers As Collection
        Dim encrypted As Integer
        Dim user As String = ""
        Dim bReturn As Long
        Dim ldapnodes As String
        Dim ldapServerNodes As Array
        Dim LdapRootDse As String = ""
        Dim _ldapBase As String = ""
        Dim useSSL As Boolean = False
        Dim forceLogin As Boolean = False
        Dim userInfo As Hashtable

        Try
            If Parameters.ContainsKey("ForceLogin") Then forceLogin = CBool(Parameters("ForceLogin"))

            ' Retrieve the LDAP settings
            Dim _ldapSettings As LDAPSettingsData = EkFunctions.GetLDAPSettings(Domain)
            ' The first segment holds the server part, the second the candidate nodes, and an
            ' optional third the root DSE.
            ldapServerNodes = Split(Domain, "</server>")
            Dim ldapParts() As String = Split(ldapServerNodes(0), "</p>")
            If (ldapServerNodes.Length >= 3) Then LdapRootDse = ldapServerNodes(2)
            ' SSL is used only when the configured encryption type is enablessl.
            useSSL = (_ldapSettings.EncryptionType = EkEnumeration.LDAPEncryptionType.enablessl)
            _ldapBase = _ldapSettings.Base

            Dim DomainParts As Array
            Dim intloop1 As Long
            Dim myServerPort As String = ""

            DomainParts = Split(ldapServerNodes(1), "</>")
            ldapnodes = ""

            ' If any candidate node has the key "o", myServerPort is set to the base with its
            ' first "o=" removed, ignoring case. For example, a base of "o=corp" gives "corp".
            For intloop1 = LBound(DomainParts) To UBound(DomainParts)
                If Not (DomainParts(intloop1) = "") Then
                    If (Split(DomainParts(intloop1), "=")(0) = "o") Then
                        myServerPort = Replace(_ldapSettings.Base, "o=", "", , 1, CompareMethod.Text)
                    End If
                End If
            Next
            ' The CMS record is looked up under the OU base itself, or under "o=" plus the
            ' organization name when the base type is O.
            If _ldapSettings.BaseType = EkEnumeration.LDAPBaseType.OU Then
                aliasedUsers = UserRw.GetUserByUserNamev2_0(username, _ldapBase, False, False)
            Else
                aliasedUsers = UserRw.GetUserByUserNamev2_0(username, "o=" + myServerPort, False, False)
            End If

            Dim domainMatched As Boolean = False
            Dim localDomainMatch As Boolean = False
            ' When a CMS record with a domain exists, the method checks that the stored domain
            ' fits one of the candidate nodes before authenticating against it.
            If aliasedUsers.Count <> 0 AndAlso aliasedUsers("Domain") <> "" Then
                Dim moveon As Integer = -1
                Dim newdomain As String = ""
                ' For an O base, the organization suffix is searched for inside the stored domain.
                ' For other bases, the whole stored domain is used, so IndexOf returns 0 and no
                ' node prefix is taken.
                If _ldapSettings.BaseType = EkEnumeration.LDAPBaseType.O Then
                    newdomain = "o=" + myServerPort
                Else
                    myServerPort = ""
                    newdomain = aliasedUsers("Domain")
                End If

                ' Example: the stored domain is "ou=sales,o=corp" and newdomain is "o=corp".
                ' IndexOf gives 9, and Mid(domain, 1, 8) takes "ou=sales" without the comma. If
                ' the suffix is at position 0, the prefix is empty.
                moveon = aliasedUsers("Domain").ToString.ToLower.IndexOf(newdomain.ToLower)
                If moveon = 0 Then
                    ldapnodes = ""
                ElseIf moveon > -1 AndAlso aliasedUsers("domain").ToString.Length >= (moveon - 1) Then
                    ldapnodes = Mid(aliasedUsers("Domain").ToString, 1, moveon - 1)
                End If
                domainMatched = False

                ' An empty prefix matches straight away. Otherwise the prefix must equal one of
                ' the candidate nodes, ignoring case and surrounding spaces.
                For intloop1 = LBound(DomainParts) To UBound(DomainParts)
                    If (Trim(ldapnodes).Length = 0) Then
                        domainMatched = True
                        Exit For
                    End If

                    If (Trim(ldapnodes).ToLower = Trim(DomainParts(intloop1)).ToLower) Then
                        domainMatched = True
                        Exit For
                    End If
                Next

                If (domainMatched = True) Then
                    ' For OpenLDAP, the configured Attribute is passed in the position that
                    ' otherwise takes the organization name.
                    If _ldapSettings.ServerType = EkEnumeration.LDAPServerType.OpenLDAP Then
                        myServerPort = _ldapSettings.Attribute
                    End If
                    encrypted = CInt(ADUser.LDAPAuthenticate(0, username, Password, _ldapSettings.Server, ldapnodes, myServerPort _
                                                           , CStr(_ldapSettings.Port), _ldapBase, LdapRootDse, useSSL))
                Else
                    ' A stored domain that matches no candidate node is treated as failed
                    ' authentication.
                    encrypted = -1
                End If
                ' Marks that the CMS record's stored domain decides the login context. The
                ' DomainParts search below is then skipped.
                localDomainMatch = True
            End If

            ' No usable CMS record exists, so the user is authenticated against the directory
            ' directly. First the bare base is tried, and if that fails, each candidate node in
            ' turn.
            If (localDomainMatch = False) Then
                domainMatched = False
                If (_ldapSettings.BaseType = EkEnumeration.LDAPBaseType.O) Then
                    _ldapBase = ""
                Else
                    myServerPort = ""
                End If
                ' For an O base, _ldapBase is cleared so the organization name alone gives the
                ' context. For other bases, myServerPort is cleared so the OU base is used.
                encrypted = CInt(ADUser.LDAPAuthenticate(0, username, Password, _ldapSettings.Server, "", myServerPort, CStr(_ldapSettings.Port), _ldapBase, LdapRootDse, useSSL))

                If (encrypted <> 0) Then
                    'AD usernames must be different from each other
                    'Can not use inforamtion from AD in two different domains.
                    domainMatched = True
                    ' Each node is tried in order until one returns 0. For example, with nodes
                    ' "ou=a" and "ou=b", if "ou=a" fails and "ou=b" succeeds, the loop ends with
                    ' intloop1 at 2.
                    intloop1 = LBound(DomainParts)
                    encrypted = CInt(ADUser.LDAPAuthenticate(0, username, Password, _ldapSettings.Server, DomainParts(intloop1), myServerPort, CStr(_ldapSettings.Port), _ldapBase, LdapRootDse, useSSL))
                    intloop1 = intloop1 + 1
                    While ((encrypted <> 0) And (intloop1 < DomainParts.Length))
                        encrypted = CInt(ADUser.LDAPAuthenticate(0, username, Password, _ldapSettings.Server, DomainParts(intloop1), myServerPort, CStr(_ldapSettings.Port), _ldapBase, LdapRootDse, useSSL))
                        intloop1 = intloop1 + 1
                    End While
                    ' Steps back to the last node tried. After a success that is the node that
                    ' authenticated, so in the example the index returns to 1.
                    intloop1 = intloop1 - 1
                End If

                ' Builds the user's context from the matched node plus the organization, base or
                ' root DSE. Example: node "ou=staff" and organization "corp" give
                ' "ou=staff,o=corp".
                If (encrypted = 0) Then
                    If domainMatched = True Then
                        user = DomainParts(intloop1)
                    Else
                        user = ""
                    End If
                    ' The organization name takes priority over the base, and the server's root
                    ' DSE is fetched only when neither is set.
                    If myServerPort <> "" Then
                        If domainMatched = True Then
                            user += ","
                        End If
                        user += "o="
                        user += myServerPort
                    ElseIf _ldapBase <> "" Then
                        If domainMatched = True Then
                            user += ","
                        End If
                        user += _ldapBase
                    Else
                        If domainMatched = True Then
                            user += ","
                        End If
                        user += ADUser.GetLDAPRootDSE(_ldapSettings.Server, CStr(_ldapSettings.Port))
                    End If
                End If
            Else
                ' For an existing CMS user, the stored domain is used as the login context,
                ' whatever the directory search returned.
                user = CStr(aliasedUsers("Domain"))
            End If

            ' Without ForceLogin, any failed authentication is an error. With ForceLogin, the
            ' password result is ignored for users already in the CMS. A user not yet in the CMS
            ' must still authenticate once so a record can be created.
            If Not forceLogin Then
                If encrypted <> 0 Then
                    Throw New Exception(GetMessage("com: Could not Authenticate user against LDAP"))
                End If
            ElseIf Not localDomainMatch AndAlso encrypted <> 0 Then
                Throw New Exception("User not found in CMS and LogInUser() API [ForceLogin: i.e no password] will work after first successfull LDAP User Login into CMS")
            End If

            ' aliasedUsers still holds the lookup made before authentication. It decides between
            ' logging in an existing user and auto-creating one.
            If (aliasedUsers.Count <> 0) Then
                userInfo = pLogInUser(Parameters, username, username, user)
                If userInfo.Count = 0 Then
                    Throw New Exception(GetMessage("com: Could not Authenticate user against CMS"))
                End If
            Else
                ' Good idea to get the User, as we should ensure its a member user.
                If EkFunctions.DoesKeyExist(Parameters, "UserType") _
                AndAlso Parameters("UserType") = EkEnumeration.AutoAddUserTypes.MemberUserFromAD Then
                    ' pAddLDAPUser may overwrite user with the directory's domain, and that value
                    ' is then used for the login below.
                    bReturn = pAddLDAPUser(CallerId, username, user, EkEnumeration.AutoAddUserTypes.MemberUserFromAD)
                Else
                    bReturn = pAddLDAPUser(CallerId, username, user, EkEnumeration.AutoAddUserTypes.UserFromAD)
                End If
                ' Zero means the user was added. A nonzero value is raised as an add error.
                If bReturn Then
                    Throw New Exception(GetMessage("com: add user from LDAP error"))
                Else
                    userInfo = pLogInUser(Parameters, username, username, user)
                    If userInfo.Count = 0 Then
                        Throw New Exception(GetMessage("com: Could not Authenticate user against CMS"))
                    End If
                End If
            End If

            Return userInfo

        Catch ex As Exception

            EkException.ThrowException(ex)

        Finally

            aliasedUsers = Nothing

        End Try

        ' The same fallback empty result as in pADLogInUser, used only when the catch does not end
        ' in an exception.
        Return New Hashtable

    End Function

#End Region

End Class
