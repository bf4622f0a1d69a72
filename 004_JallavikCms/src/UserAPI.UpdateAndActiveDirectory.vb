' The partial UserAPI class looks up users by name, updates user, forum, terms and preference
' data, and reads and writes Active Directory mappings and sync state. Most members make one call
' on EkUserRef and either return its value or copy the rows of the returned Collection into typed
' objects, turning 1-based Collection indexes into 0-based array slots. Errors leave in one of two
' ways: most catches rethrow a plain Exception whose message ends with a bracketed tag, and some
' pass the exception to EkException.ThrowException. Between calls the members share only EkUserRef
' and, for HasAcceptedTerms, the current UserId.
Imports System.Web
Imports System.Security.Principal
Imports System.Security.Permissions
Imports Jallavik.Cms.BusinessObjects
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Framework.Localization
Imports Jallavik.Cms.Common.UserGroupPredefined
Imports Jallavik.Cms.Framework.Security
Imports Jallavik.Cms.Membership.UserGroup
Imports Jallavik.Cms.Framework.Context
Imports Jallavik.Cms.Framework.Settings.Extranet
Imports User = Jallavik.Cms.Framework.User
Imports UserGroup = Jallavik.Cms.Framework.UserGroup
Imports Jallavik.Cms.Framework.Events
Imports Jallavik.Cms.Framework.Events.EventArgs

Partial Public Class UserAPI
	Inherits CommonApi


       ''' <summary>
       ''' Passes both name strings to EkUserRef.GetUsersByUserName and builds a UserData for each
       ''' row that has a usable UserID. An empty result gives an empty SortedList, not Nothing.
       ''' Because the list is keyed by string, ids sort as text, so "user_10" comes before
       ''' "user_9". Any failure, including a duplicate key, is wrapped in a new Exception.
       ''' </summary>
       Public Function GetUserDataByUserName(ByVal userNames As String, Optional ByVal userNameTypes As String = "") As SortedList
           Dim tdc As Collection
           Dim UserDetails As UserData() = Nothing
           Dim i As Integer
           Dim userSortedList As SortedList
           Dim tData As UserData = Nothing
           userSortedList = New SortedList
           Dim userid As Long
           Try

               tdc = EkUserRef.GetUsersByUserName(userNames, userNameTypes)
               If tdc.Count > 0 Then
                   ReDim UserDetails(tdc.Count - 1)
                   For i = 1 To tdc.Count
                       ' The key is checked before it is read, because indexing a Collection with
                       ' a missing key throws.
                       If (EkFunctions.DoesKeyExist(tdc.Item(i), "UserID")) AndAlso Not (tdc.Item(i).Item("UserID") = Nothing) Then

                           ' Rows whose UserID is not numeric or is not positive (for example
                           ' "abc", "0" or "-3") are skipped without an error, so the list can
                           ' have fewer entries than tdc.
                           If Long.TryParse(tdc.Item(i).Item("UserID").ToString(), userid) AndAlso (userid > 0) Then

                               tData = New UserData()
                               tData.Id = userid


                               ' Each optional column is copied only if it is present and not
                               ' Nothing, so a missing column leaves that UserData property at its
                               ' default instead of failing the row.
                               If (EkFunctions.DoesKeyExist(tdc.Item(i), "Domain")) AndAlso Not (tdc.Item(i).Item("Domain") = Nothing) Then
                                   CType(tData, UserData).Domain = tdc.Item(i).Item("Domain")
                               End If

                               If (EkFunctions.DoesKeyExist(tdc.Item(i), "UserName")) AndAlso Not (tdc.Item(i).Item("UserName") = Nothing) Then
                                   CType(tData, UserData).Username = tdc.Item(i).Item("UserName")
                               End If
                               If (EkFunctions.DoesKeyExist(tdc.Item(i), "DisplayUserName")) AndAlso Not (tdc.Item(i).Item("DisplayUserName") = Nothing) Then
                                   CType(tData, UserData).DisplayUserName = tdc.Item(i).Item("DisplayUserName")
                               End If
                               If (EkFunctions.DoesKeyExist(tdc.Item(i), "EmailAddr1")) AndAlso Not (tdc.Item(i).Item("EmailAddr1") = Nothing) Then
                                   CType(tData, UserData).Email = tdc.Item(i).Item("EmailAddr1")
                               End If
                               If (EkFunctions.DoesKeyExist(tdc.Item(i), "UserLastName")) AndAlso Not (tdc.Item(i).Item("UserLastName") = Nothing) Then
                                   CType(tData, UserData).LastName = tdc.Item(i).Item("UserLastName")
                               End If
                               If (EkFunctions.DoesKeyExist(tdc.Item(i), "UserFirstName")) AndAlso Not (tdc.Item(i).Item("UserFirstName") = Nothing) Then
                                   CType(tData, UserData).FirstName = tdc.Item(i).Item("UserFirstName")
                               End If
                               If (EkFunctions.DoesKeyExist(tdc.Item(i), "MemberShipUser")) AndAlso Not (tdc.Item(i).Item("MemberShipUser") = Nothing) Then
                                   CType(tData, UserData).IsMemberShip = tdc.Item(i).Item("MemberShipUser")
                               End If

                               If (EkFunctions.DoesKeyExist(tdc.Item(i), "DisplayUserGroupName")) AndAlso Not (tdc.Item(i).Item("DisplayUserGroupName") = Nothing) Then
                                   tData.GroupName = tdc.Item(i).Item("DisplayUserGroupName")
                               End If

                               If (EkFunctions.DoesKeyExist(tdc.Item(i), "UserGroupId")) AndAlso Not (tdc.Item(i).Item("UserGroupId") = Nothing) Then
                                   tData.GroupId = tdc.Item(i).Item("UserGroupId")
                               End If
                               ' The key is "user_" plus the id, so user 42 is stored as
                               ' "user_42". If the provider returns the same id twice,
                               ' SortedList.Add throws ArgumentException, and the catch below
                               ' turns that into the tagged Exception.
                               userSortedList.Add("user_" & tData.Id.ToString, tData)
                           End If
                       End If
                   Next

               End If
               Return userSortedList
           Catch ex As Exception
               'throw all exception back
               Throw New Exception(ex.Message & "[UserApi->GetUsersForTask]")
           End Try
       End Function

       ''' <summary>
       ''' Sends the collection to UpDateUserv2_0. The EventCancelledException catch must come
       ''' before the general catch so that a cancelled event goes to EkException.ThrowException
       ''' instead of being wrapped and losing its type.
       ''' </summary>
       Public Sub UpdateUser(ByVal data As Collection)
		Try
               EkUserRef.UpDateUserv2_0(data)
           Catch ec As Exceptions.EventCancelledException
               EkException.ThrowException(ec)
           Catch Exception As Exception
			'throw all exception back
               Throw New Exception(Exception.Message & "[UserApi->UpdateUser]")
		End Try
	End Sub
	''' <summary>
	''' Returns the Boolean from EkUserRef.UpdateForumPropertiesbyID. ret starts as False and is
	''' only changed by that call. Exceptions go to EkException.ThrowException and are not wrapped.
	''' </summary>
	Public Function UpdateForumPropertiesbyID(ByVal userId As Long, ByVal displayname As String, ByVal editoroptions As String, ByVal signature As String, ByVal avatar As String, ByVal pagesize As Integer) As Boolean
		Dim ret As Boolean = False
		Try


               ret = EkUserRef.UpdateForumPropertiesbyID(userId, displayname, editoroptions, signature, avatar, pagesize)
           Catch Exception As Exception
			EkException.ThrowException(Exception)
           End Try
           Return ret
	End Function

	''' <summary>
	''' Unlike the Collection overload, this one has no Try, so any exception from
	''' EkUserRef.UpdateUser reaches the caller unchanged.
	''' </summary>
	Public Sub UpdateUser(ByVal data As UserData)
		EkUserRef.UpdateUser(data)
	End Sub

	''' <summary>
	''' Reads the record of the current user (Me.UserId). It returns False when no row comes back or
	''' the row has no AcceptedTerms key. Otherwise CBool converts the stored value, so 1 or "True"
	''' gives True and 0 gives False.
	''' </summary>
	Public Function HasAcceptedTerms() As Boolean
		Dim Result As Boolean = False
		Dim UserDetail As Collection
		Try
			UserDetail = EkUserRef.GetActiveUserbyID(Me.UserId)
			If UserDetail.Count > 0 Then
				If (EkFunctions.DoesKeyExist(UserDetail, "AcceptedTerms")) Then
					Result = CBool(UserDetail("AcceptedTerms"))
				End If
			End If
		Catch Exception As Exception
			EkException.ThrowException(Exception)
           Finally
               UserDetail = Nothing
           End Try
           Return Result
	End Function

	''' <summary>
	''' This overload has the same name but writes instead of reads: it stores the accepted flag for
	''' any user id passed in, not just the current user.
	''' </summary>
	Public Sub HasAcceptedTerms(ByVal userid As Long, ByVal Accepted As Boolean)
		Try
			EkUserRef.UpdateAcceptedTermsbyID(userid, Accepted)
		Catch Exception As Exception
			EkException.ThrowException(Exception)
		End Try
	End Sub
	''' <summary>
	''' Sends the preference collection for the given id to EkUserRef. Any exception, including one
	''' from the CBool conversion of the provider's result, is rethrown with the
	''' UpdateUserPreferences tag.
	''' </summary>
	Public Sub UpdateUserPreferences(ByVal Id As Long, ByVal data As Collection)
		Try
               Dim updated As Boolean = CBool(EkUserRef.UpdateUserPreferences(Id, data))
           Catch Exception As Exception
			'throw all exception back
               Throw New Exception(Exception.Message & "[UserApi->UpdateUserPreferences]")
		End Try
	End Sub

	''' <summary>
	''' pagedata is passed as Object to EkUserRef.UpdateADMapping unchanged, so its expected shape
	''' is set by that method and not checked here.
	''' </summary>
	Public Sub UpdateADMapping(ByVal UserId As Long, ByVal pagedata As Object)
		Try
               EkUserRef.UpdateADMapping(UserId, pagedata)
           Catch Exception As Exception
			'throw all exception back
			Throw New Exception(Exception.Message & "[UserApi->UpdateAdMapping]")
		End Try
	End Sub

	''' <summary>
	''' Passes the CMS group id together with the AD group name and domain straight to EkUserRef.
	''' Failures are rethrown with the MapCMSUserGroupToAD tag.
	''' </summary>
	Public Sub MapCMSUserGroupToAD(ByVal GroupId As Long, ByVal GroupName As String, ByVal Domain As String)
		Try
               EkUserRef.MapCMSUserGroupToAD(GroupId, GroupName, Domain)
           Catch Exception As Exception
			'throw all exception back
			Throw New Exception(Exception.Message & "[UserApi->MapCMSUserGroupToAD]")
		End Try
       End Sub

       ''' <summary>
       ''' Returns the AdMappingData array from EkUserRef as is, with the caller id, map type and
       ''' three Integer flags passed through unchanged.
       ''' </summary>
       Public Function GetADMapping(ByVal CallerId As Long, ByVal MapType As String, ByVal Map As Integer, ByVal Exclude As Integer, ByVal Editable As Integer) As AdMappingData()
           Dim ReturnArray As AdMappingData() = Nothing
           Try
               ReturnArray = EkUserRef.GetADMapping(CallerId, MapType, Map, Exclude, Editable)
           Catch Exception As Exception
               'throw all exception back
               Throw New Exception(Exception.Message & "[UserApi->MapCMSUserGroupToAD]")
           End Try
           Return ReturnArray
       End Function

       ''' <summary>
       ''' Returns Nothing when the provider gives no row. Otherwise it copies four flags into a new
       ''' AdSyncData.
       ''' </summary>
       Public Function GetADStatus() As AdSyncData
           '
           ' Returned from stored procedure
           '-------------------------------
           ' - NeedToSynchUsers
           ' - NeedToDeSynchUsers
           ' - NeedToSynchGroups
           ' - NeedToSynchRelationships
           '

           Dim tdc As Collection
           Dim tRetData As AdSyncData = Nothing

           Try
               ' get the data from the data provider
               tdc = EkUserRef.GetADStatus()
               If tdc.Count > 0 Then
                   ' initialize the new data object
                   tRetData = New AdSyncData
                   ' These keys are read without DoesKeyExist, so if any column is missing, the
                   ' Collection throws and the catch rethrows it with the GetADStatus tag.
                   tRetData.SyncUsers = tdc("NeedToSynchUsers")
                   tRetData.DeSyncUsers = tdc("NeedToDeSynchUsers")
                   tRetData.SyncGroups = tdc("NeedToSynchGroups")
                   tRetData.SyncRelationships = tdc("NeedToSynchRelationships")
               End If

           Catch Exception As Exception
               'throw all exception back
               Throw New Exception(Exception.Message & "[UserApi->GetADStatus]")
           End Try
           Return tRetData
       End Function
       ''' <summary>
       ''' Copies each domain row into a DomainData, mapping Collection item i to array slot i - 1.
       ''' With no rows it returns Nothing, not an empty array.
       ''' </summary>
       Public Function GetDomains(ByVal ShowAll As Integer, ByVal CheckIntegration As Integer) As DomainData()
           Dim tdc As Collection
           Dim i As Integer
           Dim tArr As DomainData() = Nothing
           Try
               tdc = EkUserRef.GetDomains(ShowAll, CheckIntegration)
               If tdc.Count > 0 Then
                   ReDim tArr(tdc.Count - 1)
                   For i = 1 To tdc.Count
                       tArr(i - 1) = New DomainData
                       tArr(i - 1).ShortName = tdc.Item(i).Item("DomainShortName")
                       tArr(i - 1).Name = tdc.Item(i).Item("Domain")
                       tArr(i - 1).Path = tdc.Item(i).Item("DomainPath")
                       ' When the NETBIOS column is empty, the short name is used instead. For
                       ' example, NETBIOS "" with DomainShortName "CORP" gives NETBIOSName "CORP".
                       If (tdc.Item(i).Item("NETBIOS") <> "") Then
                           tArr(i - 1).NETBIOSName = tdc.Item(i).Item("NETBIOS")
                       Else
                           tArr(i - 1).NETBIOSName = tdc.Item(i).Item("DomainShortName")
                       End If
                   Next
               End If
           Catch Exception As Exception
               'throw all exception back
               Throw New Exception(Exception.Message & "[UserApi->GetDomains]")
           End Try
           'return the summary list array
           Return tArr
       End Function
       ''' <summary>
       ''' Asks EkUserRef for at most MaxReturn users to sync. Each row becomes a UserData with its
       ''' id, user name, AD domain and membership flag. An empty result returns Nothing.
       ''' </summary>
       Public Function GetCMSUsersToSync(ByVal MaxReturn As Integer) As UserData()
           Dim tdc As Collection
           Dim i As Integer = 0
           Dim tArr As UserData() = Nothing

           Try
               ' get the data from the data provider
               tdc = EkUserRef.GetCMSUsersToSynch(MaxReturn)
               If tdc.Count > 0 Then
                   ReDim tArr(tdc.Count - 1)
                   For i = 1 To tdc.Count
                       tArr(i - 1) = New UserData()
                       ' UserId is converted to Long with CType, so a value that is not numeric
                       ' throws and is rethrown with the GetCMSUsersToSync tag.
                       tArr(i - 1).Id = CType(tdc.Item(i).Item("UserId"), Long)
                       CType(tArr(i - 1), UserData).Username = tdc.Item(i).Item("UserName")
                       CType(tArr(i - 1), UserData).Domain = tdc.Item(i).Item("AdDomain")
                       tArr(i - 1).IsMemberShip = tdc.Item(i).Item("Membershipuser")
                   Next
               End If
           Catch Exception As Exception
               'throw all exception back
               Throw New Exception(Exception.Message & "[UserApi->GetCMSUsersToSync]")
           End Try
           'return the summary list array
           Return tArr
       End Function

       ''' <summary>
       ''' Builds one GroupData per row, holding both the CMS group name and domain and the matching
       ''' AD group name and domain. The membership flag is also copied. With no rows it returns
       ''' Nothing.
       ''' </summary>
       Public Function GetCMSGroupsToSync(ByVal MaxReturn As Integer) As GroupData()
           Dim tdc As Collection
           Dim i As Integer = 0
           Dim tArr As GroupData() = Nothing

           Try
               ' get the data from the data provider
               tdc = EkUserRef.GetCMSGroupsToSynch(MaxReturn)
               If tdc.Count > 0 Then
                   ReDim tArr(tdc.Count - 1)
                   For i = 1 To tdc.Count
                       tArr(i - 1) = New GroupData()
                       tArr(i - 1).GroupId = tdc.Item(i).Item("GroupId")
                       tArr(i - 1).GroupName = tdc.Item(i).Item("GroupName")
                       tArr(i - 1).GroupDomain = tdc.Item(i).Item("GroupDomain")
                       tArr(i - 1).AdGroupName = tdc.Item(i).Item("AdGroupName")
                       tArr(i - 1).AdGroupDomain = tdc.Item(i).Item("ADGroupDomain")
                       tArr(i - 1).IsMemberShipGroup = tdc.Item(i).Item("MembershipGroup")
                   Next
               End If
           Catch Exception As Exception
               'throw all exception back
               Throw New Exception(Exception.Message & "[UserApi->GetCMSGroupsToSync]")
           End Try
           'return the summary list array
           Return tArr
       End Function

       ''' <summary>
       ''' Pairs the user and group from each relationship row into a dictionary, with the user
       ''' object as the key. Unlike the methods above, it checks for a Nothing collection before
       ''' reading Count, and returns Nothing when there is nothing to sync.
       ''' </summary>
       Public Function GetCMSRelationshipsToSyncWithActiveDirectory(ByVal MaxReturn As Integer) As Dictionary(Of UserBaseData, UserGroupData)
           Dim tdc As Collection
           Dim i As Integer = 0
           Dim cmsRelationships As Dictionary(Of UserBaseData, UserGroupData) = Nothing

           Try
               ' get the data from the data provider
               tdc = EkUserRef.GetCMSRelationshipsToSynch(MaxReturn)

               If (Not IsNothing(tdc)) AndAlso (tdc.Count > 0) Then

                   cmsRelationships = New Dictionary(Of UserBaseData, UserGroupData)
                   Dim user As UserBaseData
                   Dim userGroup As UserGroupData

                   For i = 1 To tdc.Count
                       user = New UserBaseData()
                       user.Username = tdc.Item(i).Item("UserName")
                       user.Id = tdc.Item(i).Item("UserId")

                       userGroup = New UserGroupData()
                       userGroup.Name = tdc.Item(i).Item("GroupName")
                       userGroup.Id = tdc.Item(i).Item("GroupId")

                       ' A new UserBaseData is created for every row and used as the key. A user
                       ' that appears in several rows is therefore a separate key object each
                       ' time, not one shared key.
                       cmsRelationships.Add(user, userGroup)
                   Next
               End If
           Catch Exception As Exception
               'throw all exception back
               Throw New Exception(Exception.Message & "[UserApi->GetCMSRelationshipsToSync]")
           End Try
           'return the summary list array
           Return cmsRelationships
       End Function

       ''' <summary>
       ''' Uses the same provider call as GetCMSRelationshipsToSyncWithActiveDirectory, but keeps
       ''' only the group id and name of each row and drops the user, so callers cannot tell which
       ''' user a group belongs to.
       ''' </summary>
       <Obsolete("The return of this method is deprecated, use GetCMSRelationshipsToSyncWithActiveDirectory()")>
       Public Function GetCMSRelationshipsToSync(ByVal MaxReturn As Integer) As UserGroupData()
           Dim tdc As Collection
           Dim i As Integer = 0
           Dim tArr As UserGroupData() = Nothing

           Try
               ' get the data from the data provider
               tdc = EkUserRef.GetCMSRelationshipsToSynch(MaxReturn)

               If (Not IsNothing(tdc)) AndAlso (tdc.Count > 0) Then

                   ReDim tArr(tdc.Count - 1)

                   For i = 1 To tdc.Count
                       tArr(i - 1) = New UserGroupData()
                       tArr(i - 1).Id = tdc.Item(i).Item("GroupId")
                       tArr(i - 1).GroupName = tdc.Item(i).Item("GroupName")
                   Next
               End If
           Catch Exception As Exception
               'throw all exception back
               Throw New Exception(Exception.Message & "[UserApi->GetCMSRelationshipsToSync]")
           End Try
           'return the summary list array
           Return tArr
       End Function

       ''' <summary>
       ''' Passes Flag to EkUserRef.DeSynchUsers. Each returned row becomes an AdDeSyncUserData that
       ''' holds the user id, the old user name and domain, the new user name and the membership
       ''' flag. An empty result returns Nothing.
       ''' </summary>
       Public Function DeSynchUsers(ByVal Flag As Boolean) As AdDeSyncUserData()
           Dim tdc As Collection
           Dim i As Integer = 0
           Dim tArr As AdDeSyncUserData() = Nothing
           Try
               ' get the data from the data provider
               tdc = EkUserRef.DeSynchUsers(Flag)
               If tdc.Count > 0 Then
                   ReDim tArr(tdc.Count - 1)
                   For i = 1 To tdc.Count
                       tArr(i - 1) = New AdDeSyncUserData()
                       tArr(i - 1).UserId = tdc.Item(i).Item("UserId")
                       tArr(i - 1).OldUserName = tdc.Item(i).Item("OldUserName")
                       tArr(i - 1).OldUserDomain = tdc.Item(i).Item("OldUserDomain")
                       tArr(i - 1).NewUserName = tdc.Item(i).Item("NewUserName")
                       tArr(i - 1).IsMemberShipUser = tdc.Item(i).Item("MembershipUser")
                   Next
               End If

           Catch Exception As Exception
               'throw all exception back
               Throw New Exception(Exception.Message & "[UserApi->DeSynchUsers]")
           End Try

           'return the summary list array
           Return tArr
       End Function

   End Class
