' Administrator routines on the partial EkUser class that reconcile CMS user and group records
' with directory (AD) data. DeSynchUsers and DeSynchUserGroups rename domain-qualified duplicates
' to "name_@_domain" and can write the new names back. MapCMSUserToAD and MapCMSUserGroupToAD copy
' one directory entry onto an existing CMS record through pUpdateUser or UpDateUserGroupv2_0.
' GetCMSUsersToSynch lists users outside the configured AD domain, and SynchCMSUsersToAD applies a
' delete or map action to each listed user. Most entries first require m_iCallerId to be an admin
' or to hold a user or member admin role, and all of them hand errors to
' EkException.ThrowException.
Imports System.DirectoryServices
Imports Jallavik.Cms
Imports Jallavik.Cms.EkLDAP
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Collaboration
Imports Jallavik.Cms.Instrumentation
Imports Jallavik.Cms.Framework.UI
Imports Jallavik.Cms.UserGroup
Imports Jallavik.Cms.Framework.User
Imports Jallavik.Cms.Settings.Personalization

Partial Public NotInheritable Class EkUser


	#Region "Private Members"
	#End Region

	''' <summary>
	''' Builds one record per duplicate AD user name that has a domain: UserID, old name and domain,
	''' new name, and MemberShipUser. For example, UserName "jsmith" with Domain "corp" gives
	''' NewUserName "jsmith_@_corp". The list is returned even when updateUser is False, so callers
	''' can preview the renames. When updateUser is True, each renamed user is also written through
	''' pUpdateUser.
	''' </summary>
	Public Function DeSynchUsers(ByVal updateUser As Boolean) As Collection
		'user variables (users that need to be updated)
		Dim User As Collection = New Collection
		Dim UserLangs As Collection = New Collection
		Dim Users As Collection = New Collection
		Dim UpdatedUsers As Collection = New Collection
		Dim rtnUsers As Collection
		Dim DsRecord As Jallavik.Cms.DataIO.EkUserRW
		Dim CurrentUserID As Long, strTempADUserName As String
		CurrentUserID = m_iCallerId

		Try
			DsRecord = New Jallavik.Cms.DataIO.EkUserRW(m_RequestInfo)
			If (IsAllowed(CurrentUserID, 0, "users", "IsAdmin") OrElse IsARoleMember_UserAdmin OrElse IsARoleMember_MemberAdmin) Then
				rtnUsers = DsRecord.GetDuplicateADUserNames()
				For Each User In rtnUsers
					' A blank domain keeps the plain name, adds no record and skips the update
					' below, because that update also requires a domain.
					If User("Domain") = "" Then
						strTempADUserName = User("UserName")
					Else
						strTempADUserName = User("UserName") & "_@_" & User("Domain")
						Users.Add(User("UserID"), "UserID")
						Users.Add(User("UserName"), "OldUserName")
						Users.Add(User("Domain"), "OldUserDomain")
						Users.Add(strTempADUserName, "NewUserName")
						Users.Add(User("MemberShipUser"), "MemberShipUser")
						UpdatedUsers.Add(Users)
						' A fresh collection is needed for each user because Collection.Add throws
						' on a duplicate key. UpdatedUsers still holds the filled one.
						Users = Nothing
						Users = New Collection
					End If

					' Runs only for domain users, so strTempADUserName here is always the suffixed
					' name. The password field is set to that same new name.
					If (updateUser) And (User("Domain") <> "") Then
						UserLangs.Add(strTempADUserName, "UserName")
						UserLangs.Add(strTempADUserName, "Password")
						UserLangs.Add(User("FirstName"), "FirstName")
						UserLangs.Add(User("LastName"), "LastName")
						UserLangs.Add(User("UserID"), "UserID")
						UserLangs.Add(User("EditorOptions"), "EditorOptions")
						UserLangs.Add(User("Language"), "Language")
						UserLangs.Add(User("EmailAddr1"), "EmailAddr1")
						UserLangs.Add(User("DisableMsg"), "DisableMsg")
						UserLangs.Add(User("Domain"), "Domain")
						UserLangs.Add(User("UserPath"), "UserPath")
						UserLangs.Add(User("MemberShipUser"), "MemberShipUser")
						' pUpdateUser reports failure by returning True. The throw ends the loop,
						' and users updated before it keep their new names.
						If pUpdateUser(User("UserID"), UserLangs, True) Then
							' Creates the shared message helper only on first need. The same
							' pattern appears before every message below.
							If Not (m_refMsg IsNot Nothing) Then
								m_refMsg = New EkMessageHelper(m_RequestInfo)
							End If
							Throw New Exception(m_refMsg.GetMessage("com: Could not update CMS user information"))
						Else
							UserLangs = Nothing
							UserLangs = New Collection
						End If
					End If
				Next
			Else
				If Not (m_refMsg IsNot Nothing) Then
					m_refMsg = New EkMessageHelper(m_RequestInfo)
				End If
				Throw New Exception(m_refMsg.GetMessage("com: user does not have permission"))
			End If
			' The result is a collection of per-user collections keyed as added above.
			DeSynchUsers = UpdatedUsers
		Catch ex As Exception
			' If ThrowException returns instead of rethrowing, the caller gets an empty
			' collection.
			EkException.ThrowException(ex)
			DeSynchUsers = New Collection
		Finally
			DsRecord = Nothing
			rtnUsers = Nothing
			User = Nothing
			Users = Nothing
			UpdatedUsers = Nothing
			UserLangs = Nothing
		End Try

	End Function

	''' <summary>
	''' Works like DeSynchUsers but on duplicate AD group names. The candidate
	''' "GroupName_@_GroupDomain" is also checked against existing groups and extended until it is
	''' free.
	''' </summary>
	Public Function DeSynchUserGroups(ByVal updateUserGroup As Boolean) As Collection
		'user group variables (usergroups that need to be updated)
		Dim UserGroup As List(Of UserGroupData) = New List(Of UserGroupData)
		Dim UserGroupLangs As Collection = New Collection
		Dim UserGroups As Collection = New Collection
		Dim UpdatedUserGroups As Collection = New Collection
		Dim DsRecord As Jallavik.Cms.DataIO.EkUserRW
		Dim strTempADUserGroupName As String
		Dim accepted As Boolean
		Dim CurrentUserID As Long

		CurrentUserID = m_iCallerId

		Try
			DsRecord = New Jallavik.Cms.DataIO.EkUserRW(m_RequestInfo)
			If (IsAllowed(CurrentUserID, 0, "users", "IsAdmin") OrElse IsARoleMember_UserAdmin OrElse IsARoleMember_MemberAdmin) Then
				UserGroup = DsRecord.GetDuplicateADGroupNames()
				For Each UGroup As UserGroupData In UserGroup
					If UGroup.GroupDomain = "" Then
						strTempADUserGroupName = UGroup.GroupName
					Else
						strTempADUserGroupName = UGroup.GroupName & "_@_" & UGroup.GroupDomain
						accepted = False
						' Appends "_temp" until GetUserGroupByNamev2_0 finds no group with that
						' name. For example, if "Sales_@_corp" is taken, the next candidate is
						' "Sales_@_corp_temp", then "Sales_@_corp_temp_temp".
						While (accepted = False)
							If DsRecord.GetUserGroupByNamev2_0(strTempADUserGroupName, "").Count <> 0 Then
								accepted = False
								strTempADUserGroupName = strTempADUserGroupName & "_temp"
							Else
								accepted = True
							End If
						End While
						' A new collection is created per group after adding, because the keys
						' would otherwise repeat.
						UserGroups.Add(UGroup.Id, "UserGroupID")
						UserGroups.Add(UGroup.GroupName, "OldUserGroupName")
						UserGroups.Add(UGroup.GroupDomain, "OldUserGroupDomain")
						UserGroups.Add(strTempADUserGroupName, "NewUserGroupName")
						UpdatedUserGroups.Add(UserGroups)
						UserGroups = Nothing
						UserGroups = New Collection
					End If
					If (updateUserGroup) And (UGroup.GroupDomain <> "") Then
						UserGroupLangs.Add(UGroup.Id, "UserGroupID")
						UserGroupLangs.Add(strTempADUserGroupName, "UserGroupName")
						UserGroupLangs.Add(UGroup.GroupPath, "UserGroupPath")
						UserGroupLangs.Add(UGroup.GroupDomain, "UserGroupDomain")

						' UpDateUserGroupv2_0 signals failure with True. Groups renamed earlier in
						' the loop stay renamed.
						If UpDateUserGroupv2_0(UserGroupLangs) Then
							If Not (m_refMsg IsNot Nothing) Then
								m_refMsg = New EkMessageHelper(m_RequestInfo)
							End If
							Throw New Exception(m_refMsg.GetMessage("com: generic update user group error"))
						Else
							UserGroupLangs = Nothing
							UserGroupLangs = New Collection
						End If
					End If
				Next


			Else
				If Not (m_refMsg IsNot Nothing) Then
					m_refMsg = New EkMessageHelper(m_RequestInfo)
				End If
				Throw New Exception(m_refMsg.GetMessage("com: user does not have permission"))
			End If
			' Returned as a preview list whether or not updateUserGroup wrote anything.
			DeSynchUserGroups = UpdatedUserGroups
		Catch ex As Exception
			EkException.ThrowException(ex)
			DeSynchUserGroups = New Collection
		Finally
			UserGroups = Nothing
			UpdatedUserGroups = Nothing
			UserGroupLangs = Nothing
		End Try
	End Function

	''' <summary>
	''' Loads the account whose id is EkConstants.BuiltIn. No permission check is made here.
	''' </summary>
	Public Function GetBuiltInUser() As Collection
		GetBuiltInUser = GetUserByIDv2_0(EkConstants.BuiltIn, False)
	End Function

	''' <summary>
	''' Only rejects a caller id of 0. The preference data read for UserID is passed through
	''' pUserPreferences and stored under the key "Preferences".
	''' </summary>
	Public Function GetUsersPreferences(ByVal UserID) As Object
		Dim RetObj As New Collection
		Dim FieldsReturned As New Collection


		Dim intCallerId As Long = m_iCallerId
		Try

			If intCallerId = 0 Then
				Throw New Exception("User does not have permissions to carry out the request.")
			End If
			RetObj = New Jallavik.Cms.DataIO.EkUserRW(m_RequestInfo).GetUsersPreferences(UserID)
			FieldsReturned.Add(pUserPreferences(RetObj), "Preferences")
		Catch ex As Exception
			EkException.ThrowException(ex)
		End Try
		' If the error handler returns, FieldsReturned is still empty and is returned as is.
		GetUsersPreferences = FieldsReturned
	End Function


	''' <summary>
	''' Uses ReMap False, so the directory lookup is given the user's stored AuthGuid.
	''' </summary>
	Public Function MapCMSUserToAD(ByVal UserID As Long, ByVal username As String, ByVal Domain As String, ByVal PullInfo As Integer) As Boolean
		Return MapCMSUserToAD(UserID, username, Domain, PullInfo, False)
	End Function
	''' <summary>
	''' Reads the CMS user and the AD user, builds a full update collection, and writes it with
	''' pUpdateUser. Names and email come from AD or from the old record depending on PullInfo.
	''' Domain, UserPath and AuthGuid always come from AD. Every other field is carried over from
	''' the old record.
	''' </summary>
	Public Function MapCMSUserToAD(ByVal UserID As Long, ByVal username As String, ByVal Domain As String, ByVal PullInfo As Integer, ByVal ReMap As Boolean) As Boolean
		Dim dbhelp As Jallavik.Cms.DataIO.EkUserRW
		Dim ADInfo As EkADUser
		Dim thisSiteApi As Jallavik.Cms.Site.EkSite
		Dim UserData As New Collection
		Dim cmsMappingData As Jallavik.Cms.AdMappingData()
		Dim ADUserData, OldUserData As Collection
		Dim vars As Hashtable
		Dim CurrentUserID As Long = m_iCallerId
		cmsMappingData = Nothing
		Try
			dbhelp = New Jallavik.Cms.DataIO.EkUserRW(m_RequestInfo)
			thisSiteApi = New Jallavik.Cms.Site.EkSite(m_RequestInfo)

			If (IsAllowed(CurrentUserID, 0, "users", "IsAdmin") OrElse IsARoleMember_UserAdmin OrElse IsARoleMember_MemberAdmin) Then
				OldUserData = GetUserByIDv2_0(UserID, False)
				'Get AD mapping
				cmsMappingData = dbhelp.GetADMappingArray("userprop", 1, 0, 2)
				' Without a user property mapping the directory lookup cannot proceed, so the call
				' aborts.
				If cmsMappingData.Length = 0 Then
					If Not (m_refMsg IsNot Nothing) Then
						m_refMsg = New EkMessageHelper(m_RequestInfo)
					End If
					Throw New Exception(m_refMsg.GetMessage("com: Could not retrieve AD mapping information"))
				End If

				ADInfo = New EkADUser(m_RequestInfo)
				' ReMap passes an empty AuthGuid instead of the one stored on the CMS user.
				If (ReMap) Then
					ADUserData = ADInfo.GetUserInformation("", username, Domain, cmsMappingData)
				Else
					ADUserData = ADInfo.GetUserInformation(OldUserData("AuthGuid"), username, Domain, cmsMappingData)
				End If

				' If AD returns nothing, no update happens and the function falls through to
				' return False without an error.
				If ADUserData.Count > 0 Then
					UserData.Add(ADUserData("UserName"), "UserName")
					UserData.Add(ADUserData("UserName"), "Password")
					vars = thisSiteApi.GetSiteVariables()
					If vars.Count = 0 Then
						If Not (m_refMsg IsNot Nothing) Then
							m_refMsg = New EkMessageHelper(m_RequestInfo)
						End If
						Throw New Exception(m_refMsg.GetMessage("com: Could not retrieve CMS settings"))
					End If
					' The site's ADIntegration setting forces a pull. For example, ADIntegration
					' False with PullInfo 2 becomes 0, so the old names are kept. Any value other
					' than 1 counts as no pull.
					If CBool(vars("ADIntegration")) Or PullInfo = 1 Then
						PullInfo = 1
					Else
						PullInfo = 0
					End If
					If PullInfo = 1 Then
						' A blank AD first or last name falls back to the CMS username, not to the
						' old first or last name.
						If (ADUserData("FirstName") <> "") Then
							UserData.Add(ADUserData("FirstName"), "FirstName")
						Else
							UserData.Add(CStr(OldUserData("Username")), "FirstName")
						End If
						If (ADUserData("LastName") <> "") Then
							UserData.Add(ADUserData("LastName"), "LastName")
						Else
							UserData.Add(CStr(OldUserData("Username")), "LastName")
						End If
						UserData.Add(CStr(ADUserData("EmailAddr1")), "EmailAddr1")
					Else
						UserData.Add(CStr(OldUserData("FirstName")), "FirstName")
						UserData.Add(CStr(OldUserData("LastName")), "LastName")
						UserData.Add(CStr(OldUserData("EmailAddr1")), "EmailAddr1")
					End If
					UserData.Add(UserID, "UserID")
					UserData.Add(CStr(OldUserData("EditorOptions")), "EditorOptions")
					UserData.Add(CStr(OldUserData("LoginAttempts")), "LoginAttempts")
					' A display name equal to the first name is stored as empty.
					If (OldUserData("DisplayName") = OldUserData("FirstName")) Then
						UserData.Add("", "DisplayName")
					Else
						UserData.Add(CStr(OldUserData("DisplayName")), "DisplayName")
					End If
					UserData.Add(CStr(OldUserData("Signature")), "Signature")
					UserData.Add(CBool(OldUserData("AcceptedTerms")), "AcceptedTerms")
					UserData.Add(CStr(OldUserData("Avatar")), "Avatar")
					UserData.Add(CLng(OldUserData("Language")), "Language")
					UserData.Add(CLng(OldUserData("DisableMsg")), "DisableMsg")
					UserData.Add(CStr(ADUserData("Domain")), "Domain")
					UserData.Add(CStr(ADUserData("UserPath")), "UserPath")
					UserData.Add(CStr(ADUserData("AuthGuid")), "AuthGuid")
					UserData.Add(True, "ADUser")
					ADUserData = Nothing

					' pUpdateUser returning True means the write failed.
					If pUpdateUser(UserID, UserData, True) Then
						If Not (m_refMsg IsNot Nothing) Then
							m_refMsg = New EkMessageHelper(m_RequestInfo)
						End If
						Throw New Exception(m_refMsg.GetMessage("com: Could not update CMS user information"))
					End If
				End If
			Else
				If Not (m_refMsg IsNot Nothing) Then
					m_refMsg = New EkMessageHelper(m_RequestInfo)
				End If
				Throw New Exception(m_refMsg.GetMessage("com: user does not have permission"))
			End If
			' False is also returned on success. Failures are reported only as exceptions.
			Return False

		Catch ex As Exception
			EkException.ThrowException(ex)
		Finally
			dbhelp = Nothing
			ADInfo = Nothing
			cmsMappingData = Nothing
			OldUserData = Nothing
			ADUserData = Nothing
			UserData = Nothing
		End Try
		Return False
	End Function

	''' <summary>
	''' Fetches AD groups matching GroupName and Domain and picks one whose GroupDomain equals
	''' Domain, ignoring case. It then overwrites CMS group groupId with that group's name, path and
	''' domain.
	''' </summary>
	Public Function MapCMSUserGroupToAD(ByVal groupId As Long, ByVal GroupName As String, ByVal Domain As String) As Boolean
		Dim ADUserGroupData As Collection
		Dim ADUserGroup As Collection = Nothing
		Dim UserGroup As Collection = New Collection
		Dim CurrentUserID As Long = m_iCallerId
		Try
			If (IsAllowed(CurrentUserID, 0, "users", "IsAdmin") OrElse IsARoleMember_UserAdmin OrElse IsARoleMember_MemberAdmin) Then

				Dim ADInfo As EkADUser
				ADInfo = New EkADUser(m_RequestInfo)
				ADUserGroupData = CType(ADInfo.GetAllGroups(GroupName, Domain, 0), Collection)
				' No AD match aborts the call with an error.
				If ADUserGroupData.Count = 0 Then
					If Not (m_refMsg IsNot Nothing) Then
						m_refMsg = New EkMessageHelper(m_RequestInfo)
					End If
					Throw New Exception(m_refMsg.GetMessage("com: Could not retrieve AD UserGroup info"))
				End If

				If ADUserGroupData.Count > 0 Then
					For Each usg As Collection In ADUserGroupData
						' The loop does not stop at the first match, so the last matching group
						' wins.
						If (CType(usg("GroupDomain"), String).ToLower = Domain.ToLower) Then
							ADUserGroup = usg
						End If
					Next
					If ADUserGroup Is Nothing Then
						If (m_refMsg Is Nothing) Then
							m_refMsg = New Common.EkMessageHelper(m_RequestInfo)
						End If
						Throw New Exception(m_refMsg.GetMessage("com: Could not retrieve AD UserGroup info"))
					End If
				Else
					ADUserGroup = ADUserGroupData(1)
				End If

				'package up for updateUserGroup sproc
				UserGroup.Add(groupId, "UserGroupID")
				' The CMS group takes the AD name as is, replacing any earlier "_@_" or "_temp"
				' name.
				UserGroup.Add(CStr(ADUserGroup("GroupName")), "UserGroupName")
				UserGroup.Add(CStr(ADUserGroup("GroupPath")), "UserGroupPath")
				UserGroup.Add(CStr(ADUserGroup("GroupDomain")), "UserGroupDomain")
				ADUserGroup = Nothing

				If UpDateUserGroupv2_0(UserGroup) Then
					If Not (m_refMsg IsNot Nothing) Then
						m_refMsg = New EkMessageHelper(m_RequestInfo)
					End If
					Throw New Exception(m_refMsg.GetMessage("com: generic update user group error"))
				End If

			Else
				If Not (m_refMsg IsNot Nothing) Then
					m_refMsg = New EkMessageHelper(m_RequestInfo)
				End If
				Throw New Exception(m_refMsg.GetMessage("com: user does not have permission"))
			End If
			Return False

		Catch ex As Exception
			EkException.ThrowException(ex)
		Finally
			ADUserGroupData = Nothing
			ADUserGroup = Nothing
			UserGroup = Nothing
		End Try
		Return False
	End Function

	''' <summary>
	''' Lists CMS users whose domain is not an AD domain, so they can be mapped or deleted. Max is
	''' passed to GetAllUsersV4_0 after conversion to Integer. The row limit is 3000, or 1000 when
	''' LDAPMembershipUser is off.
	''' </summary>
	Public Function GetCMSUsersToSynch(ByVal Max As Long) As Collection
		Dim RetVal As New Collection
		Dim User As Collection
		Dim Users As Collection = New Collection
		Dim FieldNames As New Collection
		Dim rtnUsers As Collection
		Dim DsRecord As Jallavik.Cms.DataIO.EkUserRW
		Dim ADInfo As EkADUser
		Dim CurrentUserID As Long, strSiteADUserAlias As String = ""
		Dim maxrows As Integer = 3000
		CurrentUserID = m_iCallerId
		Try
			DsRecord = New Jallavik.Cms.DataIO.EkUserRW(m_RequestInfo)
			ADInfo = New EkADUser(m_RequestInfo)
			If (IsAllowed(CurrentUserID, 0, "users", "IsAdmin") OrElse IsARoleMember_UserAdmin OrElse IsARoleMember_MemberAdmin) Then
				' In simple configuration, the single site domain comes from the ADDomainName site
				' variable.
				If m_RequestInfo.ADAdvancedConfig = False Then
					Dim thisSiteApi As Jallavik.Cms.Site.EkSite = New Jallavik.Cms.Site.EkSite(m_RequestInfo)
					strSiteADUserAlias = thisSiteApi.GetSiteVariables(CurrentUserID, False)("ADDomainName")
				End If
				If RequestInformation.LDAPMembershipUser = False Then
					maxrows = 1000
				End If
				Dim cmsMappingData As Jallavik.Cms.AdMappingData()
				cmsMappingData = DsRecord.GetADMappingArray("userprop", 1, 0, 2)
				' A missing AD mapping aborts the listing even though the rows below do not use
				' it.
				If cmsMappingData.Length = 0 Then
					If Not (m_refMsg IsNot Nothing) Then
						m_refMsg = New EkMessageHelper(m_RequestInfo)
					End If
					Throw New Exception(m_refMsg.GetMessage("com: Could not retrieve AD mapping information"))
				End If
				FieldNames.Add("UserName", "UserName")
				FieldNames.Add("FirstName", "FirstName")
				FieldNames.Add("LastName", "LastName")
				FieldNames.Add("EmailAddr1", "EmailAddr1")
				FieldNames.Add("UserPath", "UserPath")
				FieldNames.Add("Domain", "Domain")
				' Advanced configuration excludes every domain listed in ad_domain_tbl. Otherwise
				' only the site domain is excluded, and it is passed as the @addomain parameter.
				If (m_RequestInfo.ADAdvancedConfig = True) Then
					rtnUsers = DsRecord.GetAllUsersV4_0("user_domain NOT IN (select domain_dns from ad_domain_tbl)", "", maxrows, CType(Max, Integer), Nothing)
				Else
					Dim parameters As Dictionary(Of String, String) = New Dictionary(Of String, String)()
					parameters.Add("addomain", strSiteADUserAlias)
					rtnUsers = DsRecord.GetAllUsersV4_0(" NOT user_domain = @addomain ", "", maxrows, CType(Max, Integer), parameters)
				End If


				For Each User In rtnUsers
					Users.Add(CLng(User("UserID")), "UserID")
					' UserName is built with FormatDisplayName from name and domain. ADUserName
					' and ADDomain start blank for the caller to fill in before synching.
					Users.Add(Me.FormatDisplayName(CType(User("UserName"), String), CType(User("Domain"), String), Jallavik.Cms.Common.EkEnumeration.CmsUserFields.AdDisplayName), "UserName")
					Users.Add("", "ADUserName")
					Users.Add("", "ADDomain")
					Users.Add(User("Membershipuser"), "Membershipuser")
					RetVal.Add(Users)
					' A new collection is created per user because repeated keys in one collection
					' would throw.
					Users = Nothing
					Users = New Collection

				Next
			Else
				If Not (m_refMsg IsNot Nothing) Then
					m_refMsg = New EkMessageHelper(m_RequestInfo)
				End If
				Throw New Exception(m_refMsg.GetMessage("com: user does not have permission"))
			End If

			Return RetVal
		Catch ex As Exception
			EkException.ThrowException(ex)
			Return New Collection
		Finally
			DsRecord = Nothing
			rtnUsers = Nothing
			User = Nothing
			' Clearing RetVal here does not affect the caller, since Return has already taken the
			' reference.
			RetVal = Nothing
			Users = Nothing
			FieldNames = Nothing
		End Try
	End Function

	''' <summary>
	''' Treats the four collections as parallel 1-based lists indexed by position in IDs. Each must
	''' hold at least IDs.Count items. Actions other than "delete" or "map" are skipped, and "map"
	''' uses the overload with ReMap False. An exception from one user stops processing of the rest.
	''' </summary>
	Public Function SynchCMSUsersToAD(ByVal IDs As Collection, ByVal usernames As Collection, ByVal domains As Collection, ByVal actions As Collection, ByVal PullInfo As Integer) As Boolean
		Dim i As Long, UserID As Long, username As String, Domain As String, action As String
		Dim outerIDs, outerusernames, outerdomains, outeractions As Collection

		Dim CurrentUserID As Long = m_iCallerId
		Try
			If (IsAllowed(CurrentUserID, 0, "users", "IsAdmin") OrElse IsARoleMember_UserAdmin OrElse IsARoleMember_MemberAdmin) Then
				outerIDs = IDs
				outerusernames = usernames
				outerdomains = domains
				outeractions = actions
				For i = 1 To IDs.Count
					UserID = CType(outerIDs(i), Long)
					username = CType(outerusernames(i), String)
					Domain = CType(outerdomains(i), String)
					action = CType(outeractions(i), String)
					If (action = "delete") Then
						DeleteUserByIDv2_0(UserID)
					ElseIf (action = "map") Then
						MapCMSUserToAD(UserID, username, Domain, PullInfo)
					End If
				Next
			Else
				If Not (m_refMsg IsNot Nothing) Then
					m_refMsg = New EkMessageHelper(m_RequestInfo)
				End If
				Throw New Exception(m_refMsg.GetMessage("com: user does not have permission"))
			End If

			' False is returned on success. If the error handler returns, the function ends
			' without Return and yields the default, also False.
			Return False


		Catch ex As Exception
			EkException.ThrowException(ex)
		End Try
	End Function

End Class
