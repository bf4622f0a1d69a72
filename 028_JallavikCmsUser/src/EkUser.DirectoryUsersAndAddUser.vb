' Reads users from Active Directory or an LDAP directory, lists directory groups matched against
' the CMS user groups, and adds new users after license, password and password-history checks. The
' directory readers load attribute-mapping rows through EkUserRW and refuse to continue when there
' are none. They then copy the caller's name/value attributes and filters into keyed Collections
' and hand everything to EkADUser. Adding a user runs in a fixed order: license and seat limits,
' password validation, hashing, the insert, and finally the password-history record, which needs
' the user id the insert produced.
Imports System.Web
Imports System.Security.Cryptography
Imports System.Collections.ObjectModel
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Site
Imports Jallavik.Cms.UserGroup
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Content.EkContentCommon
Imports Jallavik.Cms.Modules
Imports Jallavik.cms.modules.EkModulesCommon
Imports Jallavik.Cms.Organization
Imports Jallavik.Cms.Framework.Personalization
Imports Jallavik.Cms.Framework.Organization
Imports Jallavik.Cms.Framework.Settings
Imports Jallavik.Cms.Framework.Settings.Content
Imports Jallavik.Cms.Framework.Settings.User
Imports Jallavik.Cms.Framework.User
Imports Jallavik.Cms.Framework.UI.Controls.ZenteTo
Imports Jallavik.Cms.Framework.Content
Imports Jallavik.Cms.Framework.Organization.ContentTaxonomy
Imports Jallavik.Cms.Organization.ContentTaxonomy
Imports Jallavik.Cms.Framework.Context
Imports Jallavik.Cms.WorkAreaNewsFeed
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.User.UserFactory
Imports Jallavik.Cms
Imports Jallavik.Cms.Instrumentation
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports System.DirectoryServices
Imports Jallavik.Cms.Contracts.User
Imports Jallavik.Cms.Commerce
Imports Jallavik.Cms.Organization.Permission

Partial Public NotInheritable Class EkUser
    Implements DataIO.IPermission
#Region "Membership handling functionality.  Adds Active Directory info to usertable"

    ''' <summary>
    ''' Returns the directory users of a domain, shaped by the given attribute and filter sets;
    ''' usersReturn stays Nothing unless GetAllUsers completes.
    ''' </summary>
    Private Function pGetADUsers(ByVal CallerID As Int64, ByVal Attributes As Object, ByVal Filters As Object, ByVal OrderBy As String, ByVal Domain As String) As Jallavik.Cms.UserData()

        Dim usersReturn As UserData() = Nothing
        Dim UObject As EkADUser
        Dim iMappingData As AdMappingData() = Nothing
        Dim attColl As New Collection
        Dim filterColl As New Collection

        Try
            Dim dao As New DataIO.EkUserRW(m_RequestInfo)

            UObject = New EkADUser(m_RequestInfo)

            Dim i As Integer
            Dim LDAP_PAGE_SIZE As Integer

            ' The page size reaches GetAllUsers as the string "1" through CStr.
            LDAP_PAGE_SIZE = 1

            ' Loads the user-property mapping rows, with the numeric arguments passed as they
            ' stand; an empty array stops the lookup with an exception before any directory call
            ' is made.
            iMappingData = dao.GetADMappingArray("userprop", 1, 0, 2)
            If (iMappingData.Length = 0) Then
                If (m_refMsg Is Nothing) Then m_refMsg = New EkMessageHelper(m_RequestInfo)
                Throw New Exception(m_refMsg.GetMessage("com: Could not retrieve AD mapping information"))
            End If

            Dim keys As Object

            'setup the dictionary object
            keys = Attributes.AllKeys
            ' Attributes and Filters are late-bound, so they must expose AllKeys, Count and a key
            ' indexer, as a NameValueCollection does. Each value is stored under its key, and
            ' Collection.Add throws on a repeated key.
            For i = 0 To Attributes.Count - 1
                attColl.Add(Attributes(keys(i)), CStr(keys(i)))
            Next
            'setup the dictionary object
            keys = Filters.AllKeys
            For i = 0 To Filters.Count - 1
                filterColl.Add(Filters(keys(i)), CStr(keys(i)))
            Next
            'retrieve the users from AD
            usersReturn = UObject.GetAllUsers(attColl, filterColl, OrderBy, Domain, iMappingData, CStr(LDAP_PAGE_SIZE))

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return (usersReturn)

    End Function

    ''' <summary>
    ''' LDAP counterpart of pGetADUsers: it reads the settings for LDAPdomain, then passes the
    ''' supplied username, password, path, Recurse flag and those settings to GetAllLDAPUsers along
    ''' with the same mapping, attribute and filter data.
    ''' </summary>
    Private Function pGetLDAPUsers(ByVal LDAPdomain As String, ByVal username As String, ByVal password As String, ByVal path As String, ByVal CallerID As Int64, ByVal Attributes As Object, ByVal Filters As Object, ByVal OrderBy As String, ByVal Recurse As Int32) As Jallavik.Cms.UserData()

        Dim usersReturn As UserData() = Nothing
        Dim UObject As EkADUser
        Dim iMappingData As AdMappingData() = Nothing
        Dim attColl As New Collection
        Dim filterColl As New Collection
        Dim LDAP_PAGE_SIZE As Integer
        Dim i As Integer
        Dim keys As Object
        Dim ldapSettings As New LDAPSettingsData
        Try
            'Allow for LDAP Settings to change without requiring a new COM Broker call per EmWebControls 6.6+
            ldapSettings = EkFunctions.GetLDAPSettings(LDAPdomain)
            Dim dao As New DataIO.EkUserRW(m_RequestInfo)

            UObject = New EkADUser(m_RequestInfo)

            LDAP_PAGE_SIZE = 1

            ' Same mapping rows and empty-array guard as the domain lookup, so both readers fail
            ' the same way when no user-property mapping exists.
            iMappingData = dao.GetADMappingArray("userprop", 1, 0, 2)

            If (iMappingData.Length = 0) Then
                If (m_refMsg Is Nothing) Then m_refMsg = New EkMessageHelper(m_RequestInfo)
                Throw New Exception(m_refMsg.GetMessage("com: Could not retrieve AD mapping information"))
            End If

            'setup the dictionary object
            keys = Attributes.AllKeys
            For i = 0 To Attributes.Count - 1
                ' Keys go in without CStr here; late binding converts them to the String key that
                ' Collection.Add takes.
                attColl.Add(Attributes(keys(i)), keys(i))
            Next
            'setup the dictionary object
            keys = Filters.AllKeys
            For i = 0 To Filters.Count - 1
                filterColl.Add(Filters(keys(i)), keys(i))
            Next
            'retrieve the users from AD
            usersReturn = UObject.GetAllLDAPUsers(username, password, path, attColl, filterColl, OrderBy, iMappingData, CStr(LDAP_PAGE_SIZE), Recurse, "", ldapSettings)

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return (usersReturn)

    End Function
    ''' <summary>
    ''' Returns all users of the AdministratorOnly type in the given order; if control leaves the
    ''' Catch block, an empty Collection is returned instead of Nothing.
    ''' </summary>
    Private Function pGetAllUsers(ByVal CallerId As Int64, ByVal OrderBy As String) As Collection
        Try
            Return New DataIO.EkUserRW(m_RequestInfo).GetAllUsersv2_0(OrderBy, Common.EkEnumeration.UserTypes.AdministratorOnly)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (New Collection)

    End Function
    ''' <summary>
    ''' Parses group path to return group name
    ''' </summary>
    ''' <param name="GroupPath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetGroupName(ByVal GroupPath As String) As String
        Dim start As Integer
        Dim terminal As Integer

        ' Takes the text between the first "CN=" and the first comma after it. For
        ' "CN=Editors,OU=Staff,DC=example,DC=com", start is 4 and terminal is 11, so Mid
        ' returns the 7 characters "Editors".
        start = InStr(1, GroupPath, "CN=")
        ' InStr is 1-based like Mid, and adding the three characters of "CN=" makes start point at
        ' the first letter of the name itself.
        If start <> 0 Then start = start + Len("CN=")
        terminal = If(start <> 0, InStr(start, GroupPath, ","), 0)

        ' The IsDBNull tests are False for any Integer, so the result depends on start and
        ' terminal both being non-zero: a path such as "CN=Editors" with no comma after the name
        ' yields an empty string, as does a path without "CN=".
        If Not (IsDBNull(start)) And start <> 0 And Not (IsDBNull(terminal)) And terminal <> 0 Then
            Return Mid(GroupPath, start, terminal - start)
        Else
            Return ("")
        End If
    End Function
    ''' <summary>
    ''' Retrieves Available ad groups and properly flags these ad groups.
    ''' </summary>
    ''' <param name="CallerId"></param>
    ''' <param name="Filter"></param>
    ''' <param name="Domain"></param>
    ''' <param name="WildCard"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function pGetAvailableADGroups(ByVal CallerId As Int64, ByVal Filter As String, ByVal Domain As String, ByVal WildCard As Integer) As Collection

        Try
            Dim dao As New DataIO.EkUserRW(m_RequestInfo)
            Dim uObject As EkADUser
            Dim groupsReturn As Collection
            uObject = New EkADUser(m_RequestInfo)

            ' Each returned directory group is itself a Collection with GroupName and GroupPath
            ' keys, to which a GroupId is appended below when a CMS group matches.
            groupsReturn = uObject.GetAllGroups(Filter, Domain, WildCard)
            Dim group As Collection
            ' Loads the visible CMS user groups with the arguments as they stand; each item is a
            ' Collection read by its GroupName, GroupPath and GroupId keys.
            Dim groups As Collection = dao.GetAllVisibleUserGroupsV4(3000, "usergroup_name", True, "", 0, Nothing)
            Dim i As Integer
            Dim iMappingData As AdMappingData() = Nothing
            iMappingData = dao.GetADMappingArray("group", 0, 1, 2)

            If (iMappingData.Length = 0) Then
                If (m_refMsg Is Nothing) Then m_refMsg = New EkMessageHelper(m_RequestInfo)
                Throw New Exception(m_refMsg.GetMessage("com: Could not retrieve AD mapping information"))
            End If

            ' Only the first group mapping row is used; its CmsName is compared against every
            ' directory group's name.
            Dim thisADMapping As AdMappingData = iMappingData(0)

            'loop through every adgroup found and determine whether it should be placed into the returned collection
            For i = groupsReturn.Count To 1 Step -1

                ' Walks from the last item to the first with 1-based Collection indexes; nothing
                ' is removed, so the reverse order only sets the visiting order.
                group = groupsReturn.Item(i)

                Dim iCount As Integer
                Dim iTotal As Integer
                iTotal = groups.Count

                'checks to see whether the ad group is an Jallavik group.  If it is then flag the ADGroup
                For iCount = 1 To iTotal
                    Dim ugroup As Collection = groups.Item(iCount)
                    ' A match on both name and path tags the directory group with that CMS group's
                    ' id. For a directory group whose name equals CmsName, the ElseIf already
                    ' holds at the first CMS group compared, so it receives the id of groups(1).
                    ' Directory groups with no match, or any group when the CMS list is empty,
                    ' carry no GroupId key.
                    If ((group.Item("GroupName") = ugroup.Item("GroupName")) And (group.Item("GroupPath") = ugroup.Item("GroupPath"))) Then
                        ' Exit For keeps GroupId from being added twice to the same item, which
                        ' Collection.Add would reject.
                        groupsReturn.Item(i).Add(ugroup.Item("GroupId"), "GroupId")
                        Exit For
                    ElseIf (group.Item("GroupName") = thisADMapping.CmsName) Then
                        groupsReturn.Item(i).Add(ugroup.Item("GroupId"), "GroupId")
                        Exit For
                    End If
                    ugroup = Nothing
                Next
                group = Nothing
            Next

            Return (groupsReturn)

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (New Collection)
    End Function

#End Region
    ''' <summary>
    ''' Adds a user of the given type and changes UserObj for the caller along the way. Password is
    ''' replaced by its hash, UserType is added, PasswordExpired may be added, and the insert must
    ''' leave a UserID key behind. Success is reported as False; failures surface only as
    ''' exceptions.
    ''' </summary>
    Private Function pAddUserByType(ByVal CallerId As Int64, ByRef UserObj As Collection, ByVal userType As Integer) As Boolean

        Dim verificationDepth As Integer
        Try
            Dim dao As DataIO.EkUserRW = New DataIO.EkUserRW(m_RequestInfo)
            Dim hashedPassword As String
            Dim userid As Long
            Dim UName As String = CType(UserObj("UserName"), String)
            Dim ldap As String = CType(UserObj("Domain"), String)
            Dim validatePwdHistory As Boolean = False
            Dim passwordHistoryVerificationDepth As Int32 = 0
            Dim passwordHistoryRecord As Commerce.PasswordHistoryData

            Dim siteSettings As Hashtable
            Dim userCount As Int64
            Dim maxUsersAllowed As Int32
            Dim siteLicenses As License.EkLicenses

            Dim oSiteInfo As Site.EkSite = New Site.EkSite(m_RequestInfo)
            siteSettings = oSiteInfo.GetSiteVariables(CallerId, False)

            ' The Unlimited value skips the seat count entirely, and the
            ' GetUserSettingFromLicenseKey value defers the limit to the license key.
            maxUsersAllowed = CInt(siteSettings("MaxUsersAllowed"))
            siteLicenses = New License.EkLicenses
            siteLicenses.SetLicenses(siteSettings("LicKey"), "", "")
            ' The license is evaluated against this request's host URL.
            siteLicenses.ServerName = RequestInformation.HostUrl

            ' Membership users are never counted against the seat limit; instead a valid "I"
            ' modifier on the license blocks them outright.
            If userType = Common.EkEnumeration.UserTypes.MembershipUser Then
                If siteLicenses.ValidLicWithModifier("I") Then
                    If (m_refMsg Is Nothing) Then m_refMsg = New EkMessageHelper(m_RequestInfo)
                    Throw New Exception(m_refMsg.GetMessage("License key does not allow membership users."))
                End If
            ElseIf maxUsersAllowed <> Common.EkEnumeration.UserFeatureSettingTypes.Unlimited Then 'maxUsersAllowed equals -2 if it is unlimited 
                ' The count is taken before this user is inserted.
                userCount = dao.GetTotalUsersNumberV4
                If maxUsersAllowed = EkEnumeration.UserFeatureSettingTypes.GetUserSettingFromLicenseKey Then
                    maxUsersAllowed = siteLicenses.GetMaxUsers
                End If
                ' Checked again because the limit read from the license key may itself be
                ' Unlimited.
                If maxUsersAllowed <> EkEnumeration.UserFeatureSettingTypes.Unlimited Then
                    ' Example: a limit of 25 with 25 existing users throws, since the test is >=
                    ' on the count before insertion; with 24 users the add goes ahead and the site
                    ' reaches 25.
                    If userCount >= maxUsersAllowed Then
                        If (m_refMsg Is Nothing) Then m_refMsg = New EkMessageHelper(m_RequestInfo)
                        Throw New Exception(m_refMsg.GetMessage("com: max users reached") & vbCrLf & "License maxAllowedUser: " & maxUsersAllowed & vbCrLf & "CMS TotalUserCount: " & userCount & vbCrLf & "License GetMaxUsers: " & siteLicenses.GetMaxUsers & vbCrLf & "License In Use: " & siteLicenses.Licenses)
                    End If
                End If
            End If

            ' AuthenticationType doubles as the switch for extra validation: any positive integer
            ' turns on the type-specific validator below, while a missing, empty or non-numeric
            ' value leaves verificationDepth at 0, since TryParse writes 0 on failure.
            If UserObj.Contains("AuthenticationType") AndAlso UserObj.Item("AuthenticationType").ToString.Length > 0 Then
                Integer.TryParse(UserObj.Item("AuthenticationType").ToString, verificationDepth)
            End If

            'Validate the password before any password logic
            If EkFunctions.DoesKeyExist(UserObj, "NotValidatePwd") = False Then
                ' Runs unless the caller put a NotValidatePwd key in UserObj, whatever its value;
                ' all validation messages are joined into one exception.
                Dim result As ValidationResults = IUserService.ValidatePassword(CType(UserObj("Password"), String))
                If result.IsValid = False Then
                    Throw New Exception(EkFunctions.GetAllValidationMessages(result))
                End If
            End If

            If verificationDepth > 0 Then
                Dim validation As ValidationResults
                If userType = Common.EkEnumeration.UserTypes.MembershipUser Then
                    ' Members and all other user types are checked against different rule sets.
                    validation = PasswordValidator.ValidateForMember(CType(UserObj("Password"), String))
                Else
                    validation = PasswordValidator.ValidateForAuthor(CType(UserObj("Password"), String))
                End If
                If validation.IsValid = False Then
                    Throw New Exception(EkFunctions.GetAllValidationMessages(validation))
                End If
            End If

            'Check for password settings requirements. If password
            'is enabled for change at first logon then set the Expired flag.
            If PasswordValidator.UserMustChangePasswordAtFirstLogon(CType(userType, EkEnumeration.UserTypes)) Then
                ' Set before the insert so it is stored with the user; if the caller already
                ' supplied PasswordExpired, this Add throws.
                UserObj.Add(True, "PasswordExpired")
            End If

            ' Hashing must follow every validation step, which all need the plain text. The legacy
            ' flag chooses the hashing scheme, and Remove then Add is needed because a Collection
            ' item cannot be reassigned by key.
            hashedPassword = EkFunctions.HashPassword(UserObj("Password"), m_RequestInfo.UseLegacyPasswordHash)
            UserObj.Remove("Password")
            UserObj.Add(hashedPassword, "Password")
            UserObj.Add(userType, "UserType")
            ' The row is written with the hashed password and the user type; UserID must be
            ' present afterwards or the next line fails.
            dao.AddUserv4_0(UserObj)

            userid = CType(UserObj("UserID"), Int64)

            'Validate for password history
            If userType = Common.EkEnumeration.UserTypes.MembershipUser Then
                validatePwdHistory = False
            Else
                ' History is tracked only for non-member types and only when the validator enables
                ' it for this user id, which is why the check follows the insert.
                validatePwdHistory = PasswordValidator.ValidatePasswordHistory(userid)
            End If

            'If password history checks are on, add to password history table
            If validatePwdHistory Then

                ' Depth starts at the configured reuse count and is only ever raised to the
                ' commerce PasswordHistory value for commerce administrators. Example: reuse count
                ' 3 with PasswordHistory 5 gives 5, while reuse count 6 with PasswordHistory 5
                ' stays 6.
                passwordHistoryVerificationDepth = m_RequestInfo.PasswordReuseCount
                'Admin/CommerceAdmin shard seats takes a value of configured 'PasswordHistory' in commerce settings.
                If IsUserIdCommerceAdmin(userid) AndAlso (passwordHistoryVerificationDepth < m_RequestInfo.CommerceSettings.PasswordHistory) Then
                    passwordHistoryVerificationDepth = m_RequestInfo.CommerceSettings.PasswordHistory
                End If
                passwordHistoryRecord = New Commerce.PasswordHistoryData(userid, hashedPassword, passwordHistoryVerificationDepth)
                ' Stores the same hash that went into the user row, so the initial password
                ' becomes part of the user's history.
                ObjectFactory.GetPasswordHistory(m_RequestInfo).Add(passwordHistoryRecord)
                Log.WriteMessage("Password changed for user id " & UserObj("UserID").ToString() & " by user id " & userid.ToString(), New String() {"CommerceRightsAccess"}, GetLogProperties(userid))
            End If

            Return (False)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

    End Function
    ''' <summary>
    ''' Adds a user of the AdministratorOnly type through pAddUserByType; UserObj is a reference, so
    ''' the hashed password, UserType and UserID changes are visible to the caller.
    ''' </summary>
    Private Function pAddUser(ByVal CallerId As Int64, ByVal UserObj As Collection) As Boolean
        Try

            Return pAddUserByType(CallerId, UserObj, EkEnumeration.UserTypes.AdministratorOnly)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

    End Function
End Class
