' Creates CMS users from caller-supplied fields or from Active Directory and LDAP lookups, and
' reconciles an AD user's CMS group memberships with their directory groups. AddUserByUserTypeV4
' checks permissions and copies fields into a new collection for pAddUserByType. The AD and LDAP
' paths fill the same collection keys from directory data, with a random password from
' pCreateDirectoryUserPassword. pUpdateADUserInCMSGroups loads the user's CMS groups and the
' candidate CMS groups, filters both lists, and gets ADD and DELETE entries from
' pCompareGroupInfo. It applies those entries, then calls pCheckUserMemberShipState to adjust the
' user's membership type. The shared m_refMsg helper is created lazily, wherever a localized error
' message is first needed.
Imports Jallavik.Cms.Common
Imports System.Web
Imports System.Data.SqlClient
Imports Jallavik.Cms.ObjectFactory
Imports Jallavik.Cms.Content
Imports System.DirectoryServices
Imports System.Security.Cryptography

Imports Jallavik.Cms.Instrumentation
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.DataIO.ProviderDataAccess
Imports Jallavik.Cms.Site
Imports Jallavik.Cms.Contracts
Imports Jallavik.Cms.Common.EkConstants

Partial Public NotInheritable Class EkUser
	Implements Jallavik.Cms.DataIO.IPermission
	#Region "Member Variables"
	#End Region


	#Region "SyncADUserGroupsToCMS"

	''' <summary>
	''' Builds a normalized field collection from UserObj and adds the user as Community or Default
	''' type. UserObj is ByRef and is replaced by the built collection, so the caller sees the keys
	''' that were actually stored, including any generated UserGUID.
	''' </summary>
	Private Function AddUserByUserTypeV4(ByVal CallerId As Int64, ByVal userType As Integer, ByRef UserObj As Collection, ByVal sendActivationEmail As Boolean) As Boolean

		Dim tmpUserVal As New Collection

		Dim nSuccess As Boolean
		Dim allowed As Boolean = False
		Dim requiresActivation As Boolean = False
		Dim activationCode As String = ""
		Try
			' Community users skip the permission check. Every other type needs IsAdmin on
			' "users", or membership in the user-admin or member-admin role.
			If userType = EkEnumeration.CmsUserType.Community Then
				allowed = True
			Else
				'Check permissions
				allowed = IsAllowed(CallerId, 0, "users", "IsAdmin", 0)
				If Not allowed Then
					allowed = IsARoleMember_UserAdmin() OrElse IsARoleMember_MemberAdmin()
				End If
			End If
			If (allowed) Then
				'Required fields

				If (UserObj("UserName") <> "") Then
					tmpUserVal.Add(UserObj("UserName"), "UserName")
				Else
					If (m_refMsg Is Nothing) Then
						m_refMsg = New Common.EkMessageHelper(m_RequestInfo)
					End If
					Throw New Exception(m_refMsg.GetMessage("js: alert username required"))
				End If
				tmpUserVal.Add(UserObj("FirstName"), "FirstName")
				tmpUserVal.Add(UserObj("LastName"), "LastName")
				tmpUserVal.Add(UserObj("Password"), "Password")
				tmpUserVal.Add(UserObj("EditorOptions"), "EditorOptions")

				' Language and DisableMsg go through CLng, so these keys must hold
				' numeric-convertible values; a missing key or non-numeric text throws and lands
				' in the Catch below.
				tmpUserVal.Add(CLng(UserObj("Language")), "Language")
				tmpUserVal.Add(UserObj("EmailAddr1"), "EmailAddr1")
				tmpUserVal.Add(CLng(UserObj("DisableMsg")), "DisableMsg")
				' Domain, UserPath and UserCustomProperty are always present in the output,
				' defaulting to "", "" and Nothing. The other optional keys are copied only when
				' the caller supplied them.
				If (Not EkFunctions.DoesKeyExist(UserObj, "Domain")) Then
					tmpUserVal.Add("", "Domain")
				Else
					tmpUserVal.Add(UserObj("Domain"), "Domain")
				End If
				If EkFunctions.DoesKeyExist(UserObj, "Displayname") Then
					tmpUserVal.Add(UserObj("Displayname"), "Displayname")
				End If
				If EkFunctions.DoesKeyExist(UserObj, "Signature") Then
					tmpUserVal.Add(UserObj("Signature"), "Signature")
				End If
				If EkFunctions.DoesKeyExist(UserObj, "AcceptedTerms") Then
					tmpUserVal.Add(UserObj("AcceptedTerms"), "AcceptedTerms")
				End If
				If EkFunctions.DoesKeyExist(UserObj, "Avatar") Then
					tmpUserVal.Add(UserObj("Avatar"), "Avatar")
				End If
				If EkFunctions.DoesKeyExist(UserObj, "Address") Then
					tmpUserVal.Add(UserObj("Address"), "Address")
				End If
				If EkFunctions.DoesKeyExist(UserObj, "Latitude") Then
					tmpUserVal.Add(UserObj("Latitude"), "Latitude")
				End If
				If EkFunctions.DoesKeyExist(UserObj, "Longitude") Then
					tmpUserVal.Add(UserObj("Longitude"), "Longitude")
				End If
				If (Not EkFunctions.DoesKeyExist(UserObj, "UserPath")) Then
					tmpUserVal.Add("", "UserPath")
				Else
					tmpUserVal.Add(UserObj("UserPath"), "UserPath")
				End If
				If (Not EkFunctions.DoesKeyExist(UserObj, "UserCustomProperty")) Then
					tmpUserVal.Add(Nothing, "UserCustomProperty")
				Else
					tmpUserVal.Add(UserObj("UserCustomProperty"), "UserCustomProperty")
				End If
				If EkFunctions.DoesKeyExist(UserObj, "Preferences") Then
					tmpUserVal.Add(UserObj("Preferences"), "Preferences")
				End If
				If EkFunctions.DoesKeyExist(UserObj, "NotValidatePwd") Then
					tmpUserVal.Add(UserObj("NotValidatePwd"), "NotValidatePwd")
				End If

				' Activation is required only when verification is enabled and the input has no
				' "Customer" key. Only the Community branch below acts on it.
				If (m_VerifyUsersBeforeAdding) Then
					If Not EkFunctions.DoesKeyExist(UserObj, "Customer") Then
						requiresActivation = True
					End If
				End If

				If userType = EkEnumeration.CmsUserType.Community Then
					If (requiresActivation) Then
						' The activation code is the GUID's 32 hex digits with the dashes
						' stripped. It is stored as UserGUID so it is saved with the user and is
						' also available to the email.
						activationCode = Guid.NewGuid().ToString().Replace("-", "")
						tmpUserVal.Add(activationCode, "UserGUID")

					End If

					nSuccess = pAddUserByType(CallerId, tmpUserVal, EkEnumeration.CmsUserType.Community)

					' UserObj is reassigned before the email is sent, so SendReqActivateAccEmail
					' receives the normalized collection that carries UserGUID.
					UserObj = tmpUserVal
					If requiresActivation Then
						If sendActivationEmail Then
							SendReqActivateAccEmail(UserObj, activationCode)
						End If
					End If


				Else
					' Every non-Community userType value is added as Default.
					nSuccess = pAddUserByType(CallerId, tmpUserVal, EkEnumeration.CmsUserType.Default)
					UserObj = tmpUserVal
				End If

			Else
				If (m_refMsg Is Nothing) Then
					m_refMsg = New Common.EkMessageHelper(m_RequestInfo)
				End If
				Throw New Exception(m_refMsg.GetMessage("com: user does not have permission"))
			End If

		Catch ex As Exception
			Jallavik.Cms.EkException.ThrowException(ex)
		End Try

		Return nSuccess
	End Function

	''' <summary>
	''' Makes three passes and returns one collection of entries tagged "ADD" or "DELETE". Pass one
	''' matches each AD group to candidate CMS groups by decoded name and path. Pass two drops
	''' entries the user already belongs to. Pass three marks the user's remaining CMS groups for
	''' deletion. Example: AD groups {A,B}, user groups {A,C}, candidates {A,B,C}. Pass one gives
	''' ADD A and ADD B; pass two cancels A in both lists; the result is ADD B, DELETE C.
	''' </summary>
	Private Function pCompareGroupInfo(ByVal ADUserGroups As Collection, ByVal CMSUserGroups As Collection, ByVal CMSGroups As Collection) As Collection

		Dim GroupCol As New Collection
		Dim AddGroupCol As New Collection

		Try

			Dim tmpADColl As Collection
			Dim tmpCMSColl As Collection
			Dim tmpGroupColl As Collection

			Dim intADCount As Integer = ADUserGroups.Count()
			Dim intCMSCount As Integer
			Dim intGroupCount As Integer
			Dim ADGroupPath, CMSGroupName, CMSGroupPath As String

			For intADCount = 1 To ADUserGroups.Count
				tmpADColl = ADUserGroups(intADCount)
				intGroupCount = CMSGroups.Count
				For intCMSCount = 1 To intGroupCount
					tmpCMSColl = CMSGroups(intCMSCount)

					CMSGroupName = EkFunctions.HtmlDecode(tmpCMSColl("GroupName"))
					CMSGroupPath = EkFunctions.HtmlDecode(tmpCMSColl("GroupPath"))

					' CMS names and paths are HTML-decoded before being compared with the raw AD
					' values.
					If tmpADColl("GroupName") = CMSGroupName Then
						If pCompareGroupPath(CStr(tmpADColl("GroupPath")), CMSGroupPath) = True Then

							AddGroupCol = New Collection
							AddGroupCol.Add(CMSGroupName, "GroupName")
							AddGroupCol.Add(tmpCMSColl("GroupID"), "GroupID")
							AddGroupCol.Add(CMSGroupPath, "GroupPath")
							AddGroupCol.Add("ADD", "Status")
							GroupCol.Add(AddGroupCol)
							AddGroupCol = Nothing
						ElseIf GetDomainPath(CStr(tmpADColl("GroupPath"))) = GetDomainPath(CMSGroupPath) Then
							Dim dao As New EkUserRW(m_RequestInfo)
							dao.UpdateADUserGroupPath(CLng(tmpCMSColl("GroupID")), CStr(tmpADColl("GroupPath")))
							AddGroupCol = New Collection
							AddGroupCol.Add(CMSGroupName, "GroupName")
							AddGroupCol.Add(tmpCMSColl("GroupID"), "GroupID")
							AddGroupCol.Add(CMSGroupPath, "GroupPath")
							AddGroupCol.Add("ADD", "Status")
							GroupCol.Add(AddGroupCol)
							AddGroupCol = Nothing
						End If
					End If
					tmpCMSColl = Nothing
				Next
				tmpADColl = Nothing
			Next

			intADCount = GroupCol.Count
			' Both lists are walked from the end so that Remove does not shift entries not yet
			' visited. Exit For makes each ADD entry cancel at most one user-group entry.
			For intADCount = intADCount To 1 Step -1
				tmpGroupColl = GroupCol(intADCount)
				intCMSCount = CMSUserGroups.Count
				For intCMSCount = intCMSCount To 1 Step -1

					tmpCMSColl = CMSUserGroups(intCMSCount)

					CMSGroupName = EkFunctions.HtmlDecode(tmpCMSColl("GroupName"))
					CMSGroupPath = EkFunctions.HtmlDecode(tmpCMSColl("GroupPath"))
					If tmpGroupColl("GroupName") = CMSGroupName And tmpGroupColl("GroupPath") = CMSGroupPath Then
						GroupCol.Remove(intADCount)
						CMSUserGroups.Remove(intCMSCount)
						tmpCMSColl = Nothing
						Exit For
					End If

					tmpCMSColl = Nothing
				Next
			Next


			intCMSCount = CMSUserGroups.Count
			For intADCount = 1 To intCMSCount
				tmpCMSColl = CMSUserGroups(intADCount)
				AddGroupCol = New Collection
				AddGroupCol.Add(tmpCMSColl("GroupName"), "GroupName")
				' DELETE entries take their ID from the user-group row's UserGroupID field, while
				' ADD entries use GroupID from the candidate row; callers use both as the group
				' ID.
				AddGroupCol.Add(tmpCMSColl("UserGroupID"), "GroupID")
				AddGroupCol.Add(tmpCMSColl("GroupPath"), "GroupPath")
				AddGroupCol.Add("DELETE", "Status")
				GroupCol.Add(AddGroupCol)
				AddGroupCol = Nothing
				tmpCMSColl = Nothing
			Next

			Return GroupCol
		Catch ex As Exception
			Jallavik.Cms.EkException.ThrowException(ex)
		End Try

		' Reached only if ThrowException returns instead of throwing; an empty result means no
		' changes are applied.
		Return New Collection
	End Function
	Private Function pCompareGroupPath(ByVal MemberPath As String, ByVal GroupPath As String) As Boolean

		Dim TempGroupPath As String
		Dim Pos As Integer


		Pos = InStr(1, GroupPath, "://")


		If Pos > 0 Then
			TempGroupPath = Right(GroupPath, Len(GroupPath) - (Pos + Len("://") - 1))
		Else
			TempGroupPath = GroupPath
		End If


		If StrComp(MemberPath, TempGroupPath) = 0 Then
			Return True
		End If

		Return False
	End Function
	''' <summary>
	''' Runs only when the ADAutoUserToGroup site variable is true, and always returns 0. Throws
	''' when the user, the user's groups or the group mappings cannot be loaded.
	''' </summary>
	Private Function pUpdateADUserInCMSGroups(ByVal CallerId As Long, ByVal username As String, ByVal Domain As String) As Long
		Try

			Dim DAL As EkUserRW
			Dim ADUserGroups, CMSUserGroups, CMSGroups As Collection
			Dim UserADMapDataCtools, UserADMapDataVb As AdMappingData
			Dim tmpUserGroup As Collection
			Dim UserInfoColl As Collection
			Dim CompGroupColl As Collection
			Dim tmpCMSGroup As Collection
			Dim intCompCount As Integer
			Dim isMember As Boolean = False
			Dim IsADUser As Boolean = True
			Dim HaveToUpdate As Boolean
			Dim tmpSiteVariables As New Hashtable
			Dim intUserType As Integer = EkEnumeration.CmsUserType.Default
			Dim tmpcmddictionary As Dictionary(Of String, String)

			tmpSiteVariables = (New EkSite(m_RequestInfo)).GetSiteVariables()
			If CBool(tmpSiteVariables.Item("ADAutoUserToGroup")) = True Then
				DAL = New EkUserRW(m_RequestInfo)
				Dim AD As New EkADUser(m_RequestInfo)
				ADUserGroups = CType(AD.GetUsrGrpMembership(username, Domain), Collection)
				' When AD reports that the domain does not exist, the user is looked up with an
				' empty domain. The AD group list is later emptied, so only DELETE entries can
				' result.
				If EkFunctions.DoesKeyExist(ADUserGroups, "DomainExists") AndAlso ADUserGroups.Item("DomainExists") = False Then
					IsADUser = False
				End If
				If IsADUser = False Then
					UserInfoColl = DAL.GetUserByUserNamev2_0(username, "", False, False)
				Else
					UserInfoColl = DAL.GetUserByUserNamev2_0(username, Domain, False, False)
				End If
				If UserInfoColl.Count = 0 Then
					If (m_refMsg Is Nothing) Then
						m_refMsg = New Common.EkMessageHelper(m_RequestInfo)
					End If
					Throw New Exception(m_refMsg.GetMessage("com: Could not retrieve user info from CMS"))
				End If

				' A MembershipUser value of 1 marks a community member. The user type passed to
				' GetAllVisibleUserGroupsV4 changes with it, and so does the filtering below.
				If CType(UserInfoColl.Item("MembershipUser"), Long) = 1 Then
					isMember = True
					intUserType = EkEnumeration.CmsUserType.Community
				End If
				CMSUserGroups = DAL.GetGroupsUserIsInv2_0(CType(UserInfoColl.Item("UserID"), Long), EkEnumeration.GroupOrderBy.NONE, "0,1")
				' A user who belongs to no CMS groups raises an error rather than being synced.
				If CMSUserGroups.Count = 0 Then
					If (m_refMsg Is Nothing) Then
						m_refMsg = New Common.EkMessageHelper(m_RequestInfo)
					End If
					Throw New Exception(m_refMsg.GetMessage("com: Could not retrieve CMS UserGroup info"))
				End If

				' With advanced AD configuration, candidates are groups whose domain is listed in
				' ad_domain_tbl. Otherwise the single site ADDomainName is passed as the @addomain
				' parameter.
				If m_RequestInfo.ADAdvancedConfig Then
					CMSGroups = DAL.GetAllVisibleUserGroupsV4(intUserType, "", True, " usergroup_domain IN (select domain_dns from ad_domain_tbl)", 0, Nothing)
				Else
					tmpcmddictionary = New Dictionary(Of String, String)
					tmpcmddictionary.Add("addomain", CType(tmpSiteVariables.Item("ADDomainName"), String))
					CMSGroups = DAL.GetAllVisibleUserGroupsV4(intUserType, "", True, " usergroup_domain = @addomain ", 0, tmpcmddictionary)
				End If

				' Maps(0) and Maps(1) are both read below, so the group mapping must return at
				' least two entries.
				Dim Maps() As AdMappingData = DAL.GetADMappingArray("group", 0, 1, 2)
				If Maps.Length = 0 Then
					If (m_refMsg Is Nothing) Then
						m_refMsg = New Common.EkMessageHelper(m_RequestInfo)
					End If
					Throw New Exception(m_refMsg.GetMessage("com: Could not retrieve AD mapping information"))
				End If
				UserADMapDataCtools = CType(Maps(0), AdMappingData)
				UserADMapDataVb = CType(Maps(1), AdMappingData)

				'Removing any matching CMS Groups from the list.
				For intCompCount = CMSUserGroups.Count To 1 Step -1
					Dim tmpUserGroupRemove As Boolean = False
					tmpCMSGroup = CMSUserGroups(intCompCount)

					'Remove the Ctools and VB dialect group names that matches the current user groups of CMS in the list.
					If UserADMapDataCtools.CmsName = tmpCMSGroup("GroupName") Then
						CMSUserGroups.Remove(intCompCount)
						tmpUserGroupRemove = True
					End If
					If UserADMapDataVb.CmsName = tmpCMSGroup("GroupName") Then
						CMSUserGroups.Remove(intCompCount)
						tmpUserGroupRemove = True
					End If

					'Remove any group that the current user cannot be deleted from.
					If (tmpUserGroupRemove = False And (CLng(tmpCMSGroup("MemberShipGroup")) = 2 Or CLng(tmpCMSGroup("MemberShipGroup")) = 3 Or (CLng(tmpCMSGroup("MemberShipGroup")) = 1 And isMember = False Or CLng(tmpCMSGroup("MemberShipGroup")) = 0 And isMember = True))) Then
						CMSUserGroups.Remove(intCompCount)
					End If
					tmpCMSGroup = Nothing
				Next

				'Removing any matching CMS Groups from the list.
				For intCompCount = CMSGroups.Count To 1 Step -1
					Dim tmpCMSGroupRemove As Boolean = False
					tmpCMSGroup = CMSGroups(intCompCount)

					'Remove the Ctools and VB dialect group names that matches the current user groups of CMS in the list.
					If UserADMapDataCtools.CmsName = tmpCMSGroup("GroupName") Then
						CMSGroups.Remove(intCompCount)
						tmpCMSGroupRemove = True
					End If
					If UserADMapDataVb.CmsName = tmpCMSGroup("GroupName") Then
						CMSGroups.Remove(intCompCount)
						tmpCMSGroupRemove = True
					End If

					'Remove any group that the current user cannot be added to.
					If (tmpCMSGroupRemove = False And (CLng(tmpCMSGroup("MemberShipGroup")) = 1 And isMember = False Or CLng(tmpCMSGroup("MemberShipGroup")) = 0 And isMember = True)) Then
						CMSGroups.Remove(intCompCount)
					End If
					tmpCMSGroup = Nothing
				Next

				If Not IsADUser Then
					ADUserGroups = New Collection
				End If

				CompGroupColl = pCompareGroupInfo(ADUserGroups, CMSUserGroups, CMSGroups)
				HaveToUpdate = False

				' Any entry not tagged "ADD" is treated as a deletion.
				For Each tmpUserGroup In CompGroupColl
					If tmpUserGroup("Status") = "ADD" Then
						HaveToUpdate = True
						DAL.AddUserToGroupv2_0(CType(UserInfoColl.Item("UserID"), Long), CType(tmpUserGroup("GroupID"), Long))
					Else
						HaveToUpdate = True
						DAL.DeleteUserFromGroupv2_0(CType(UserInfoColl.Item("UserID"), Long), CType(tmpUserGroup("GroupID"), Long))
					End If
				Next


				If HaveToUpdate = True Then
					' The membership type is recomputed only when at least one group was added or
					' removed.
					pCheckUserMemberShipState(CType(UserInfoColl.Item("UserID"), Long))
				End If

			End If

			Return 0
		Catch ex As Exception
			Jallavik.Cms.EkException.ThrowException(ex)
			Return 0
		End Try

	End Function
	''' <summary>
	''' Counts the user's groups whose MemberShipGroup is 1, excluding UserGroupID 888888. A user
	''' with MemberShipUser 0 and a count of 0 is set to Default. Any other user is set to Community
	''' only when the count is exactly 1; for example, a count of 2 leaves the type unchanged.
	''' </summary>
	Private Sub pCheckUserMemberShipState(ByVal UserID As Long)
		Dim DAL As EkUserRW = Nothing
		Try

			Dim GroupsUserIsInColl As Collection
			Dim UserInfoColl As Collection
			Dim tmpGroupColl As Collection
			Dim countDyamic As Long

			DAL = New EkUserRW(m_RequestInfo)
			UserInfoColl = DAL.GetUserByID(UserID, False, False)
			If UserInfoColl.Count = 0 Then
				'There is no error thrown since this function is called from
				'pUpdateADUserInCMSGroups which already throws the error if the collection is empty.
				Exit Sub
			End If
			GroupsUserIsInColl = DAL.GetGroupsUserIsInv2_0(UserID, "")
			countDyamic = 0
			For Each tmpGroupColl In GroupsUserIsInColl
				If tmpGroupColl("MemberShipGroup") = 1 AndAlso CLng(tmpGroupColl("UserGroupID")) <> 888888 Then
					countDyamic += 1
				End If
			Next

			If UserInfoColl("MemberShipUser") = 0 Then
				If countDyamic = 0 Then
					DAL.SetUsersMemberShipType(UserID, EkEnumeration.CmsUserType.Default)
				End If
			Else
				If countDyamic = 1 Then
					DAL.SetUsersMemberShipType(UserID, EkEnumeration.CmsUserType.Community)
				End If
			End If
		Catch ex As Exception
			Jallavik.Cms.EkException.ThrowException(ex)
		Finally
			' Drops the data-access reference whether or not an error occurred.
			DAL = Nothing
		End Try

	End Sub
	''' <summary>
	''' Reads the user from LDAP through the "userprop" mapping and adds them with a generated
	''' password and NotValidatePwd set. UserPath is always empty. Always returns 0.
	''' </summary>
	Private Function pAddUserFromLDAPbyType(ByVal CallerId As Int64, ByVal userType As Integer, ByVal username As String, ByVal userpath As String, ByVal LDAPSettings As LDAPSettingsData) As Integer

		Dim DAL As EkUserRW
		Dim UserADMapData() As AdMappingData = Nothing
		Dim UserData As New UserData
		Dim tmpUserVal As New Collection


		Try
			DAL = New EkUserRW(m_RequestInfo)
			Dim AD As New EkADUser(m_RequestInfo)
			UserADMapData = DAL.GetADMappingArray("userprop", 1, 0, 2)
			If UserADMapData.Length = 0 Then
				If (m_refMsg Is Nothing) Then
					m_refMsg = New Common.EkMessageHelper(m_RequestInfo)
				End If
				Throw New Exception(m_refMsg.GetMessage("com: Could not retrieve AD mapping information"))
			End If
			UserData = AD.GetLDAPUserInformation(username, userpath, LDAPSettings, UserADMapData)

			If UserData.Username.Length = 0 Then
				If (m_refMsg Is Nothing) Then
					m_refMsg = New Common.EkMessageHelper(m_RequestInfo)
				End If
				Throw New Exception(m_refMsg.GetMessage("com: Could not retrieve AD user information"))
			End If

			tmpUserVal.Add(UserData.Username, "UserName")
			tmpUserVal.Add(pCreateDirectoryUserPassword(), "Password")
			' An empty first name, last name or display name falls back to the username. For
			' example, "jdoe" with no surname is stored with LastName "jdoe".
			If Len(UserData.FirstName) > 0 Then
				tmpUserVal.Add(UserData.FirstName, "FirstName")
			Else
				tmpUserVal.Add(UserData.Username, "FirstName")
			End If
			If Len(UserData.LastName) > 0 Then
				tmpUserVal.Add(UserData.LastName, "LastName")
			Else
				tmpUserVal.Add(UserData.Username, "LastName")
			End If

			If UserData.DisplayName <> "" Then
				tmpUserVal.Add(UserData.DisplayName, "DisplayName")
			Else
				tmpUserVal.Add(UserData.Username, "DisplayName")
			End If
			tmpUserVal.Add("", "EditorOptions")

			tmpUserVal.Add(0, "Language")
			tmpUserVal.Add(UserData.Email, "EmailAddr1")
			' A user without an email address gets DisableMsg 1; a user with one gets 0.
			If Len(UserData.Email) > 0 Then
				tmpUserVal.Add(0, "DisableMsg")
			Else
				tmpUserVal.Add(1, "DisableMsg")
			End If

			tmpUserVal.Add(UserData.Domain, "Domain")
			tmpUserVal.Add(String.Empty, "UserPath")
			tmpUserVal.Add(True, "NotValidatePwd")

			' Default users go through pAddUser. Every other type is passed to pAddUserByType with
			' the literal type 2000.
			If userType = EkEnumeration.CmsUserType.Default Then
				pAddUser(CallerId, tmpUserVal)
			Else
				pAddUserByType(CallerId, tmpUserVal, 2000)
			End If

			Return 0
		Catch ex As Exception
			Jallavik.Cms.EkException.ThrowException(ex)
		End Try

		Return 0
	End Function
	''' <summary>
	''' Reads the user from Active Directory by username and domain, fills the same keys as the LDAP
	''' path, and adds UserPath and AuthGuid from AD. Always returns 0.
	''' </summary>
	Private Function pAddUserFromADbyTypeV4(ByVal CallerId As Int64, ByVal userType As Integer, ByVal username As String, ByVal Domain As String) As Int64

		Dim DAL As EkUserRW
		Dim UserADMapData() As AdMappingData = Nothing
		Dim UserData As Collection
		Dim tmpUserVal As New Collection


		Try
			DAL = New EkUserRW(m_RequestInfo)
			Dim AD As New EkADUser(m_RequestInfo)
			UserADMapData = DAL.GetADMappingArray("userprop", 1, 0, 2)
			If UserADMapData.Length = 0 Then
				If (m_refMsg Is Nothing) Then
					m_refMsg = New Common.EkMessageHelper(m_RequestInfo)
				End If
				Throw New Exception(m_refMsg.GetMessage("com: Could not retrieve AD mapping information"))
			End If
			UserData = AD.GetUserInformation("", username, Domain, UserADMapData)

			' An empty collection from AD means the user was not found, and raises a localized
			' error.
			If UserData.Count = 0 Then
				If (m_refMsg Is Nothing) Then
					m_refMsg = New Common.EkMessageHelper(m_RequestInfo)
				End If
				Throw New Exception(m_refMsg.GetMessage("com: Could not retrieve AD user information"))
			End If

			tmpUserVal.Add(UserData("UserName"), "UserName")
			tmpUserVal.Add(pCreateDirectoryUserPassword(), "Password")
			If Len(UserData("FirstName")) > 0 Then
				tmpUserVal.Add(UserData("FirstName"), "FirstName")
			Else
				tmpUserVal.Add(UserData("UserName"), "FirstName")
			End If
			If Len(UserData("LastName")) > 0 Then
				tmpUserVal.Add(UserData("LastName"), "LastName")
			Else
				tmpUserVal.Add(UserData("UserName"), "LastName")
			End If

			Dim tmpDisplayName As Boolean
			tmpDisplayName = EkFunctions.DoesKeyExist(tmpUserVal, "DisplayName")

			tmpUserVal.Add("", "EditorOptions")

			tmpUserVal.Add(0, "Language")
			tmpUserVal.Add(UserData("EmailAddr1"), "EmailAddr1")
			If Len(UserData("EmailAddr1")) > 0 Then
				tmpUserVal.Add(0, "DisableMsg")
			Else
				tmpUserVal.Add(1, "DisableMsg")
			End If

			tmpUserVal.Add(UserData("Domain"), "Domain")
			tmpUserVal.Add(UserData("UserPath"), "UserPath")

			' DisplayName is always the chosen FirstName, which is the username when AD has no
			' first name.
			tmpUserVal.Add(tmpUserVal.Item("FirstName"), "DisplayName")
			tmpUserVal.Add(UserData("AuthGuid"), "AuthGuid")
			tmpUserVal.Add(True, "NotValidatePwd")


			If userType = EkEnumeration.CmsUserType.Default Then
				pAddUser(CallerId, tmpUserVal)
			Else
				' Every non-Default type is added as Community.
				pAddUserByType(CallerId, tmpUserVal, EkEnumeration.CmsUserType.Community)
			End If

			Return 0
		Catch ex As Exception
			Jallavik.Cms.EkException.ThrowException(ex)
		End Try

		Return 0
	End Function

	''' <summary>
	''' Fills 32 bytes from the cryptographic RNG and Base64-encodes them. The result is 44
	''' characters: 11 four-character groups with one '=' of padding.
	''' </summary>
	Private Shared Function pCreateDirectoryUserPassword() As String
		Dim bytes(31) As Byte
		Using rng As New RNGCryptoServiceProvider()
			rng.GetBytes(bytes)
		End Using
		Return Convert.ToBase64String(bytes)
	End Function

	#End Region
End Class
