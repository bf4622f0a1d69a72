' Converts user and group records between keyed VB Collections and the UserData, UserGroupData and
' CustomAttribute objects, and runs a few direct SQL statements against the users table.
' RePopulateUserDataToCollection writes object fields back under the same keys that
' ConvertUserData reads. That includes custom properties, stored as Id/Type/Language/Value/DataID
' entries that ConvertUserProperties parses. When a collection has a UserID but no
' UserCustomProperty entry, ConvertUserData loads attributes through GetUserCustomProperties
' instead. That method merges rows by name, using the _CustomPropNameToMatch field together with
' _matchCustomPropName as the Find predicate. Each SQL method opens its own connection from
' m_RequestInfo.ConnectionString and disposes it when done.
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.DataIO.EkDataReader
Imports Jallavik.Cms.Instrumentation
Imports Jallavik.Cms.Interfaces.Context

Partial Public Class EkUserRW
	Inherits EkDataAccess
#Region "Decleration"

#End Region

#Region "data conversions"
	''' <summary>
	''' Works by side effect: dataCol is updated in place with the user's fields, and result is
	''' returned without being assigned. Each key is removed before it is added again because
	''' Collection.Add throws on a duplicate key. As a result, every rewritten entry moves to the
	''' end of the collection's order.
	''' </summary>
	Public Function RePopulateUserDataToCollection(ByRef dataCol As Collection, ByRef Data As UserData)
		Dim result As Object
		If Common.EkFunctions.DoesKeyExist(dataCol, "EmailAddr1") Then dataCol.Remove("EmailAddr1")
		dataCol.Add(Data.Email, "EmailAddr1")
		If Common.EkFunctions.DoesKeyExist(dataCol, "UserType") Then dataCol.Remove("UserType")
		' Only two user types are written: Community when IsMemberShip is False, and Membership
		' otherwise.
		If (Data.IsMemberShip = False) Then
			dataCol.Add(EkEnumeration.UserTypes.Community, "UserType")
		Else
			dataCol.Add(EkEnumeration.UserTypes.Membership, "UserType")
		End If
		If Common.EkFunctions.DoesKeyExist(dataCol, "UserName") Then dataCol.Remove("UserName")
		dataCol.Add(Data.Username, "UserName")
		If Common.EkFunctions.DoesKeyExist(dataCol, "FirstName") Then dataCol.Remove("FirstName")
		dataCol.Add(Data.FirstName, "FirstName")
		If Common.EkFunctions.DoesKeyExist(dataCol, "LastName") Then dataCol.Remove("LastName")
		dataCol.Add(Data.LastName, "LastName")
		If Common.EkFunctions.DoesKeyExist(dataCol, "DisplayName") Then dataCol.Remove("DisplayName")
		dataCol.Add(Data.DisplayName, "DisplayName")
		If Common.EkFunctions.DoesKeyExist(dataCol, "Avatar") Then dataCol.Remove("Avatar")
		dataCol.Add(Data.Avatar, "Avatar")
		If Common.EkFunctions.DoesKeyExist(dataCol, "Language") Then dataCol.Remove("Language")
		dataCol.Add(Data.LanguageId, "Language")
		If Common.EkFunctions.DoesKeyExist(dataCol, "DisableMsg") Then dataCol.Remove("DisableMsg")
		dataCol.Add(Data.IsDisableMessage, "DisableMsg")
		If Common.EkFunctions.DoesKeyExist(dataCol, "Address") Then dataCol.Remove("Address")
		dataCol.Add(Data.Address, "Address")
		If Common.EkFunctions.DoesKeyExist(dataCol, "Rank") Then dataCol.Remove("Rank")
		dataCol.Add(Data.Rank, "Rank")
		If Common.EkFunctions.DoesKeyExist(dataCol, "Latitude") Then dataCol.Remove("Latitude")
		dataCol.Add(Data.Latitude, "Latitude")
		If Common.EkFunctions.DoesKeyExist(dataCol, "Longitude") Then dataCol.Remove("Longitude")
		dataCol.Add(Data.Longitude, "Longitude")


		' The existing UserCustomProperty entry is replaced only when there is at least one custom
		' property. A Nothing or empty list leaves any earlier entry in dataCol untouched.
		If Not (Data.CustomProperties Is Nothing) AndAlso Data.CustomProperties.Count > 0 Then
			Dim col, CustColl As Collection
			col = New Collection
			Dim i, j As Integer
			For i = 0 To Data.CustomProperties.Count - 1
				' Multiple-valued properties are flattened into one entry per value. Each entry
				' gets a 1-based DataID; for example, an array of two values yields entries with
				' DataID 1 and 2.
				If (Data.CustomProperties(i).ValueType = Common.EkEnumeration.CustomAttributeValueTypes.Multiple) Then
					'data.Value is array (Hyperlink (image) Multiselect)
					If (Data.CustomProperties(i).Value.GetType().IsArray) Then
						For j = 0 To Data.CustomProperties(i).Value.Length - 1
							CustColl = New Collection
							CustColl.Add(Data.CustomProperties(i).Id, "Id")
							CustColl.Add(Common.EkEnumeration.CustomAttributeValueTypes.Multiple, "type")
							CustColl.Add(Data.CustomProperties(i).Language, "Language")
							CustColl.Add(Data.CustomProperties(i).Value(j), "value")
							CustColl.Add(j + 1, "DataID")
							col.Add(CustColl)
						Next
					Else ' value is a string (Multiline data validation onsubmit should prevent this from happening)
						Dim values As String()
						' DataID comes from the position in the split string, so skipped tokens
						' leave gaps. For example, "5,x,7" keeps 5 with DataID 1 and 7 with DataID
						' 3, and drops "x" because it is not numeric.
						values = Split(Data.CustomProperties(i).Value, ",")
						Dim m As Integer
						For m = 0 To values.Length - 1
							If (Common.EkFunctions.IsNumeric(values(m))) Then
								CustColl = New Collection
								CustColl.Add(Data.CustomProperties(i).Id, "Id")
								CustColl.Add(Common.EkEnumeration.CustomAttributeValueTypes.Multiple, "type")
								CustColl.Add(Data.CustomProperties(i).Language, "Language")
								CustColl.Add(values(m), "value")
								CustColl.Add(m + 1, "DataID")
								col.Add(CustColl)
							End If
						Next
					End If
				Else
					' A single-valued property keeps its own ValueType and always gets DataID 1.
					' The lowercase "type" and "value" keys still match ConvertUserProperties'
					' reads of "Type" and "Value", because Collection keys ignore case.
					CustColl = New Collection
					CustColl.Add(Data.CustomProperties(i).Id, "Id")
					CustColl.Add(Data.CustomProperties(i).ValueType, "type")
					CustColl.Add(Data.CustomProperties(i).Language, "Language")
					CustColl.Add(Data.CustomProperties(i).Value, "value")
					CustColl.Add(1, "DataID")
					col.Add(CustColl)
				End If

			Next
			If Common.EkFunctions.DoesKeyExist(dataCol, "UserCustomProperty") Then dataCol.Remove("UserCustomProperty")
			dataCol.Add(col, "UserCustomProperty")
		End If
		Return result
	End Function
	''' <summary>
	''' Returns Nothing for an empty collection. Otherwise each group field is copied only when its
	''' key exists, so absent keys leave the UserGroupData defaults in place.
	''' </summary>
	Public Function ConvertUserGroupData(ByVal rawdata As Collection) As Jallavik.Cms.UserGroupData

		Dim retData As Jallavik.Cms.UserGroupData = Nothing

		If Not (rawdata.Count() > 0) Then
			Return retData
		End If

		retData = New UserGroupData()

		If Common.EkFunctions.DoesKeyExist(rawdata, "UserGroupID") Then
			retData.Id = rawdata("UserGroupID")
		End If

		If Common.EkFunctions.DoesKeyExist(rawdata, "UserGroupName") Then
			retData.Name = rawdata("UserGroupName")
		End If

		If Common.EkFunctions.DoesKeyExist(rawdata, "UserGroupDomain") Then
			retData.Domain = rawdata("UserGroupDomain")
		End If
		If Common.EkFunctions.DoesKeyExist(rawdata, "UserGroupPath") Then
			retData.GroupPath = rawdata("UserGroupPath")
		End If

		If Common.EkFunctions.DoesKeyExist(rawdata, "Description") Then
			retData.UserGroupDescription = rawdata("Description")
		End If
		If Common.EkFunctions.DoesKeyExist(rawdata, "UserGroupType") Then
			retData.GroupType = rawdata("UserGroupType")
		End If
		Return retData
	End Function
	''' <summary>
	''' Returns Nothing when rawdata is empty. The keys UserName, FirstName, LastName, Password,
	''' EditorOptions, EmailAddr1 and DisableMsg are read without a DoesKeyExist check, so they must
	''' be present or the Collection indexer throws. All other keys are optional.
	''' </summary>
	Public Function ConvertUserData(ByVal rawdata As Collection) As UserData
		Dim retData As UserData = Nothing
		If Not (rawdata.Count() > 0) Then
			Return retData
		End If

		retData = New UserData()

		If (Common.EkFunctions.DoesKeyExist(rawdata, "UserID")) Then
			retData.Id = CType(rawdata("UserID"), System.Int64)
		End If

		retData.Username = CType(rawdata("UserName"), System.String)
		retData.FirstName = CType(rawdata("FirstName"), System.String)
		retData.LastName = CType(rawdata("LastName"), System.String)
		retData.Password = CType(rawdata("Password"), System.String)
		retData.EditorOption = CType(rawdata("EditorOptions"), System.String)
		retData.Email = CType(rawdata("EmailAddr1"), System.String)
		retData.IsDisableMessage = CType(rawdata("DisableMsg"), System.Boolean)
		If (Common.EkFunctions.DoesKeyExist(rawdata, "LanguageName")) Then
			retData.LanguageName = CType(rawdata("LanguageName"), System.String)
		End If

		If (Common.EkFunctions.DoesKeyExist(rawdata, "UserGUID")) Then
			retData.AuthGuid = CType(rawdata("UserGUID"), System.String)
		End If
		If (Common.EkFunctions.DoesKeyExist(rawdata, "Language")) Then
			retData.LanguageId = CType(rawdata("Language"), System.Int32)
		End If

		If (Common.EkFunctions.DoesKeyExist(rawdata, "LoginNumber")) Then
			retData.LoginIdentification = CType(rawdata("LoginNumber"), System.String)
		End If
		If (Common.EkFunctions.DoesKeyExist(rawdata, "Domain")) Then
			retData.Domain = CType(rawdata("Domain"), System.String)
		End If


		' A UserType of 2000 forces membership. Only when no such value is found does the
		' MemberShipUser flag decide, and if neither key exists IsMemberShip keeps its default.
		If (Common.EkFunctions.DoesKeyExist(rawdata, "UserType") AndAlso CType(rawdata("UserType"), Integer) = 2000) Then
			retData.IsMemberShip = True
		ElseIf (Common.EkFunctions.DoesKeyExist(rawdata, "MemberShipUser")) Then
			retData.IsMemberShip = CType(rawdata("MemberShipUser"), System.Boolean)
		End If

		If (Common.EkFunctions.DoesKeyExist(rawdata, "UserPath")) Then
			retData.Path = CType(rawdata("UserPath"), System.String)
		End If

		' A display name that is missing or only whitespace falls back to FirstName.
		If (Common.EkFunctions.DoesKeyExist(rawdata, "DisplayName")) AndAlso rawdata("DisplayName").ToString.Trim.Length > 0 Then
			retData.DisplayName = CType(rawdata("DisplayName"), System.String)
		Else
			retData.DisplayName = retData.FirstName
		End If

		If (Common.EkFunctions.DoesKeyExist(rawdata, "DisplayUserName")) Then
			retData.DisplayUserName = CType(rawdata("DisplayUserName"), System.String)
		Else
			' Without a DisplayUserName key, the first and last names are joined with a space, so
			' "Ann" and "Lee" give "Ann Lee".
			retData.DisplayUserName = retData.FirstName + " " + retData.LastName
		End If
		If (Common.EkFunctions.DoesKeyExist(rawdata, "AcceptedTerms")) Then
			retData.AcceptedTerms = CType(rawdata("AcceptedTerms"), System.Boolean)
		End If
		If (Common.EkFunctions.DoesKeyExist(rawdata, "Avatar")) Then
			retData.Avatar = CType(rawdata("Avatar"), System.String)
		End If

		If (Common.EkFunctions.DoesKeyExist(rawdata, "LoginAttempts")) Then
			retData.LoginAttempts = rawdata("LoginAttempts")
		End If
		' DateCreated may be set twice. A CreatedDate key, read further down, overwrites the value
		' taken from DisplayDateCreated.
		If (Common.EkFunctions.DoesKeyExist(rawdata, "DisplayDateCreated")) Then
			retData.DateCreated = CType(rawdata("DisplayDateCreated"), System.String)
		End If
		If (Common.EkFunctions.DoesKeyExist(rawdata, "DisplayLastLoginDate")) Then
			retData.LastLoginDate = CType(rawdata("DisplayLastLoginDate"), System.String)
		End If
		If (Common.EkFunctions.DoesKeyExist(rawdata, "LastPasswordChangeDate")) Then
			retData.LastPasswordChangeDate = CType(rawdata("LastPasswordChangeDate"), System.DateTime)
		End If
		If (Common.EkFunctions.DoesKeyExist(rawdata, "Address")) Then
			retData.Address = CType(rawdata("Address"), String)
		End If

		If (Common.EkFunctions.DoesKeyExist(rawdata, "Latitude")) Then
			retData.Latitude = CType(rawdata("Latitude"), Double)
		End If

		If (Common.EkFunctions.DoesKeyExist(rawdata, "Longitude")) Then
			retData.Longitude = CType(rawdata("Longitude"), Double)
		End If

		' If the UserCustomProperty key exists but holds Nothing, AttributeList stays unset and no
		' database lookup is made. The GetUserCustomProperties fallback runs only when the key is
		' absent altogether.
		If (Common.EkFunctions.DoesKeyExist(rawdata, "UserCustomProperty")) Then
			If Not rawdata("UserCustomProperty") Is Nothing Then
				retData.AttributeList = ConvertUserProperties(CType((rawdata("UserCustomProperty")), Collection))
			End If
		ElseIf Common.EkFunctions.DoesKeyExist(rawdata, "UserID") Then
			retData.AttributeList = Me.GetUserCustomProperties(CType(rawdata("UserID"), Int64))
		End If
		' A missing IsDeleted key is treated as not deleted. Convert.ToBoolean accepts both
		' numeric and boolean values from the row.
		If (Common.EkFunctions.DoesKeyExist(rawdata, "IsDeleted")) Then
			retData.IsDeleted = Convert.ToBoolean(rawdata("IsDeleted"))
		Else
			retData.IsDeleted = False
		End If
		If (Common.EkFunctions.DoesKeyExist(rawdata, "CreatedDate")) Then
			retData.DateCreated = CType(rawdata("CreatedDate"), System.String)
		End If
		If (Common.EkFunctions.DoesKeyExist(rawdata, "Domain")) Then
			retData.Domain = CType(rawdata("Domain"), System.String)
		End If
		If (Common.EkFunctions.DoesKeyExist(rawdata, "AuthenticationTypeId")) Then
			retData.AuthenticationTypeId = CType(rawdata("AuthenticationTypeId"), System.Int64)
		End If
		If (Common.EkFunctions.DoesKeyExist(rawdata, "AuthenticationUserId")) Then
			retData.AuthenticationUserId = CType(rawdata("AuthenticationUserId"), System.String)
		End If
		If (Common.EkFunctions.DoesKeyExist(rawdata, "Signature")) Then
			retData.Signature = CType(rawdata("Signature"), System.String)
		End If
		' Preferences are mapped only when both the Preferences collection and its UserPreferences
		' entry are non-empty. DefaultPreferences is read without a check and must exist.
		' Template, folder id, size, border, title text and page size keys must be present in the
		' user map.
		If (Common.EkFunctions.DoesKeyExist(rawdata, "Preferences") AndAlso rawdata("Preferences").Count > 0) Then
			Dim userPrefMaps As Collection = rawdata("Preferences")
			If (Common.EkFunctions.DoesKeyExist(userPrefMaps, "UserPreferences") AndAlso userPrefMaps("UserPreferences").count > 0) Then
				Dim userMap As Collection = userPrefMaps("UserPreferences")
				Dim defMap As Collection = userPrefMaps("DefaultPreferences")

				Dim userPrefData As New Jallavik.Cms.UserPreferenceData
				userPrefData.Template = userMap("template")
				userPrefData.FolderId = userMap("folderid")
				userPrefData.Width = userMap("width")
				userPrefData.Height = userMap("height")

				' Folder path and force setting fall back to the default map when the user map
				' lacks them. If neither map has the key, the UserPreferenceData default is kept.
				If Common.EkFunctions.DoesKeyExist(userMap, "folderpath") Then
					userPrefData.FolderPath = userMap("folderpath")
				ElseIf Common.EkFunctions.DoesKeyExist(defMap, "folderpath") Then
					userPrefData.FolderPath = defMap("folderpath")
				End If

				userPrefData.DisplayBorders = userMap("dispborders")
				userPrefData.DisplayTitleText = userMap("disptitletext")

				If Common.EkFunctions.DoesKeyExist(userMap, "forcesetting") Then
					userPrefData.ForceSetting = userMap("forcesetting")
				ElseIf Common.EkFunctions.DoesKeyExist(defMap, "forcesetting") Then
					userPrefData.ForceSetting = defMap("forcesetting")
				End If
				userPrefData.PageSize = userMap("pagesize")

				retData.UserPreference = userPrefData
			End If
		End If


		Return retData
	End Function
	''' <summary>
	''' Turns the Id/Language/Type/Value/DataID entries, as written by
	''' RePopulateUserDataToCollection, back into CustomAttribute objects. A Nothing collection
	''' gives an empty array. Each entry must hold all five keys, and the numeric ones must parse.
	''' </summary>
	Private Function ConvertUserProperties(ByVal attributes As Collection) As CustomAttribute()
		' This method assumes attributes only contains records of the
		' most current version of the content.
		Dim data As New List(Of CustomAttribute)
		Dim tmpData As CustomAttribute
		If Not attributes Is Nothing Then
			For Each attr As Collection In attributes
				tmpData = New CustomAttribute
				tmpData.Id = CLng(attr("Id").ToString())
				tmpData.Language = CInt(attr("Language").ToString())
				tmpData.ValueType = CType(CInt(attr("Type")), Common.EkEnumeration.CustomAttributeValueTypes)
				tmpData.Value = attr("Value").ToString()
				tmpData.PropertyValueId = CLng(attr("DataID").ToString())
				data.Add(tmpData)
			Next
		End If
		Return data.ToArray()
	End Function
	' This field hack is required since we are comparing a local variable in a lamda.
	Private Function _matchCustomPropName(item As CustomAttribute)
		' Find predicate that compares an attribute's Name with _CustomPropNameToMatch. The field
		' must be set before each Find call that uses this predicate.
		Return item.Name = _CustomPropNameToMatch
	End Function
	''' <summary>
	''' Builds the attribute list from GetCustomPropertyData, which returns a collection of
	''' collections of value rows. Rows that share a Name merge into one CustomAttribute whose Value
	''' holds the comma-joined values. A Nothing result gives an empty array.
	''' </summary>
	Public Function GetUserCustomProperties(UserId As Int64) As CustomAttribute()

		Dim data As New List(Of CustomAttribute)
		Dim CustomData As CustomAttribute
		Dim customPropDataColl As Collection = Nothing

		customPropDataColl = Me.GetCustomPropertyData(UserId)

		If (customPropDataColl Is Nothing) Then
			Return data.ToArray()
		End If

		Dim customPropValueColl As Collection
		Dim j As Integer
		Dim CollCount As Integer = 1

		For Each customPropValueColl In customPropDataColl

			For j = 1 To customPropValueColl.Count()
				Dim customPropValueAttrColl As Collection = customPropValueColl(j)


				' custom attributes may have multiple values, which
				' are all placed in the same value node. Therefore,
				' we will concatenate the values for the attribute.
				' check to see if the id is already in the data
				' attributes
				_CustomPropNameToMatch = CType(customPropValueAttrColl("Name").ToString(), String)
				' Matching is by Name, not by DefinitionID. Two different definitions that share a
				' name would therefore be merged into one attribute.
				CustomData = data.Find(AddressOf _matchCustomPropName)
				If Not CustomData Is Nothing Then
					' attribute with same id already exists,
					' therefore incriment the value
					data.Remove(CustomData)
					If CustomData.Value <> "" Then
						CustomData.Value &= "," & customPropValueAttrColl("Value")
					Else
						CustomData.Value = customPropValueAttrColl("Value")
					End If
					data.Add(CustomData)
				Else
					' this attribute is not in the data attributes
					' create and add it.
					CustomData = New CustomAttribute
					' Id, language, required flag, DataID and type are taken from the first row
					' seen for a name. Later rows with the same name only append to Value.
					CustomData.Id = CType(customPropValueAttrColl("DefinitionID"), Long) 'AttributeId for CustomData
					CustomData.Name = CType(customPropValueAttrColl("Name"), String)
					CustomData.Value &= customPropValueAttrColl("Value")
					CustomData.Language = CType(customPropValueAttrColl("ContentLanguage"), Integer)
					CustomData.IsRequired = CType(customPropValueAttrColl("Required"), Boolean)
					CustomData.PropertyValueId = CType(customPropValueAttrColl("DataID"), Long)
					CustomData.ValueType = CType(customPropValueAttrColl("Type"), Integer)
					data.Add(CustomData)
				End If
			Next
			' CollCount is counted here but is not read anywhere else in this method.
			CollCount = CollCount + 1
		Next
		Return data.ToArray()
	End Function
#End Region
	''' <summary>
	''' Writes m_RequestInfo.LoginAttempts + 1 into login_attempts; for example, a request count of
	''' 2 stores 3. The update applies only to rows where user_deleted is 0. A UserId of zero or
	''' less does nothing, and no limit is compared here.
	''' </summary>
	Public Sub LockAccount(ByVal UserId As Int64)
		If (UserId > 0) Then
			Const cUserUpdate As String = "UPDATE users SET login_attempts = @login_attempts WHERE user_id = @user_id and user_deleted = @user_deleted"
			Dim login_attempts As Integer = m_RequestInfo.LoginAttempts + 1
			Dim sql As String = String.Empty
			Dim deleted As Integer = 0

			sql = cUserUpdate
			Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
				Using cmd As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(sql, conn)
					cmd.CommandType = System.Data.CommandType.Text
					conn.Open()
					cmd.Parameters.Add("@login_attempts", System.Data.SqlDbType.Int).Value = login_attempts
					cmd.Parameters.Add("@user_id", System.Data.SqlDbType.BigInt).Value = UserId
					cmd.Parameters.Add("@user_deleted", System.Data.SqlDbType.Int).Value = deleted

					cmd.ExecuteNonQuery()
				End Using
			End Using


		End If
	End Sub
	''' <summary>
	''' Resets login_attempts to 0 for a user whose row is not deleted. A UserId of zero or less
	''' does nothing.
	''' </summary>
	Public Sub UnLockAccount(ByVal UserId As Int64)

		If (UserId > 0) Then

			Dim login_attempts As Integer = 0
			Dim sql As String = String.Empty

			sql = "UPDATE users SET login_attempts = @login_attempts WHERE user_id = @user_id "

			' The deleted-row filter is written as a literal in the SQL here, whereas LockAccount
			' passes it as a parameter; both match only rows where user_deleted is 0.
			sql += " AND user_deleted =0"

			Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
				Using cmd As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(sql, conn)
					cmd.CommandType = System.Data.CommandType.Text
					conn.Open()
					cmd.Parameters.Add("@login_attempts", System.Data.SqlDbType.Int).Value = login_attempts
					cmd.Parameters.Add("@user_id", System.Data.SqlDbType.BigInt).Value = UserId
					cmd.ExecuteNonQuery()
				End Using
			End Using


		End If
	End Sub
	Public Function IsAdmin(ByVal UserId As Int64) As Boolean
		Dim isAdminBool As Boolean = False
		' The three built-in ids return True without touching the database. Because Or is used,
		' all three comparisons are evaluated even after one matches.
		If (UserId = EkConstants.BuiltIn Or UserId = EkConstants.InternalAdmin Or UserId = EkConstants.AdminUser) Then
			Return True
		End If
		Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
			connection.Open()
			Using command As SqlCommand = connection.CreateCommand()
				command.CommandText = "Select dbo.cms_IsAdmin(@UserId)"
				command.Parameters.Add("@UserId", SqlDbType.BigInt).Value = UserId
				' The answer comes from the dbo.cms_IsAdmin scalar function, and ReadDbBool
				' converts the scalar result to a Boolean.
				isAdminBool = Jallavik.Cms.Common.EkFunctions.ReadDbBool(command.ExecuteScalar())
			End Using ' no need to explicitly close/dispose the connection
		End Using
		Return isAdminBool
	End Function

	''' <summary>
	''' Stores the current UTC time in last_edit_date. Unlike the lock methods, this has no check on
	''' userId and no filter on deleted rows.
	''' </summary>
	Public Sub UpdateLastAccessed(userId As Long)
		Using connection As New SqlConnection(m_RequestInfo.ConnectionString)
			connection.Open()
			Using command As SqlCommand = connection.CreateCommand()
				command.CommandText = "UPDATE users set last_edit_date = @lastAccessed where user_id = @userId"
				command.Parameters.Add("lastAccessed", SqlDbType.DateTime).Value = DateTime.UtcNow()
				command.Parameters.Add("userId", SqlDbType.BigInt).Value = userId
				command.ExecuteNonQuery()
			End Using
		End Using
	End Sub

End Class
