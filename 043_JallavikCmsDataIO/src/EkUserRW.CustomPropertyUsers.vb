' Reads user custom-property data and role membership from the CMS database, returning values as
' VB Collections or arrays of UserData and RoleMemberData. GetCustomPropertyData groups one user's
' property rows by definition id. GetAllUserByCustomProperty finds users holding given values of
' one property type. The RoleId-based role methods share a layout in which slot 0 of each array is
' left empty and members start at index 1. GetAllRoleMembers(RoleId) merges GetAllRoleUsers with
' GetAllRoleGroups, and GetAllNonRoleMembers subtracts that merged set from all selectable users
' and groups. The paged GetAllRoleMembers(RoleRequest) uses the instance's provider-based
' Connection and Command fields instead, and returns a zero-based array.
Imports Jallavik.Cms.Common
Imports System.Collections.Generic
Imports System.Data
#If (Not CMS400v4x = True) Then
Imports Jallavik.Cms.Framework.User
#End If
Imports Jallavik.Cms.Instrumentation
Imports Jallavik.Cms.Interfaces
Imports Jallavik.Cms.ObjectFactory
Imports Jallavik.Cms.BuildObjectsFactory
Imports Jallavik.Cms.SiteConfig

Partial Public Class EkUserRW
    Inherits EkDataAccess

    ''' <summary>
    ''' Returns a Collection keyed by the definition id as a string; each item is an inner
    ''' Collection of attribute Collections with the keys Name, Required, DefinitionID, DataID,
    ''' Type, ContentLanguage and Value.
    ''' </summary>
    Public Function GetCustomPropertyData(ByVal UserID As Long) As Collection
        Dim sKey As String = String.Empty
        Dim oCollection As Collection = Nothing
        Dim key As String
        Dim nDefinitionID As Long
        Dim strValue As String
        Dim nType As Integer
        Dim nContentID As Long
        Dim nContentLanguage As Integer
        Dim oCmsAttrColl As Collection = Nothing

        Try
            oCollection = New Collection()
            ' The stored procedure gets both the current and default content languages, so it can
            ' supply a translated label and fall back to the default language.
            Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlClient.SqlCommand("cms_GetCustomPropertyData", connection)
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.Parameters.Add("@ContentLanguage", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    cmd.Parameters.Add("@DefaultContentLanguage", SqlDbType.Int).Value = m_RequestInfo.DefaultContentLanguage
                    cmd.Parameters.Add("@UserID", SqlDbType.BigInt).Value = UserID
                    cmd.Parameters.Add("@ObjectType", SqlDbType.Int).Value = Common.EkEnumeration.CMSObjectTypes.User
                    connection.Open()
                    Using sdr As SqlClient.SqlDataReader = cmd.ExecuteReader

                        While sdr.Read()
                            ' The key is reset on every row so that a row with a null
                            ' definition_id is skipped below, even though oCmsAttrColl still
                            ' refers to the previous row's collection.
                            key = String.Empty
                            ' A null id gives DataID 0, which tells callers the user has no stored
                            ' value row for this definition.
                            If (IsDBNull(sdr("id"))) Then
                                nContentID = 0
                            Else
                                nContentID = Common.EkFunctions.ReadDbLongNumber(sdr("id"), 0)
                            End If

                            If (Not (IsDBNull(sdr("definition_id")))) Then
                                oCmsAttrColl = New Collection()
                                nDefinitionID = Common.EkFunctions.ReadDbLongNumber(sdr("definition_id"), 0)
                                If IsDBNull(sdr("content_language")) Then
                                    nContentLanguage = 0
                                Else
                                    nContentLanguage = Common.EkFunctions.ReadDbWholeNumber(sdr("content_language"))
                                End If
                                ' value_type picks which value column is read; every branch turns
                                ' it into a string, and a null value becomes "false", "0" or ""
                                ' depending on the type.
                                nType = Common.EkFunctions.ReadDbWholeNumber(sdr("value_type"))

                                Select Case nType
                                    Case 1 ' Bool
                                        If (IsDBNull(sdr("value_bool"))) Then
                                            strValue = "false"
                                        Else
                                            ' CBool of the stored string is assigned back to a
                                            ' String, so a set value comes out as "True" or
                                            ' "False" while a null comes out as lowercase "false".
                                            strValue = CBool(Common.EkFunctions.ReadDbString(sdr("value_bool")))
                                        End If
                                    Case 5 ' Big Int
                                        If (IsDBNull(sdr("value_number"))) Then
                                            strValue = "0"
                                        Else
                                            strValue = Common.EkFunctions.ReadDbLongNumber(sdr("value_number"), 0)
                                        End If
                                    Case 3 ' Date
                                        If (IsDBNull(sdr("value_date_date"))) Then
                                            strValue = ""
                                        Else
                                            strValue = Common.EkFunctions.FormatDBDate(sdr("value_date_date"))
                                        End If
                                    Case 4 ' Int
                                        If (IsDBNull(sdr("value_number"))) Then
                                            strValue = "0"
                                        Else
                                            strValue = Common.EkFunctions.ReadDbWholeNumber(sdr("value_number"))
                                        End If
                                    Case 2 ' FLOAT
                                        If (Not (IsDBNull(sdr("value_number")))) Then
                                            ' The float column is assigned as it comes from the
                                            ' reader and converted to its string form without an
                                            ' Ek helper.
                                            strValue = sdr("value_number")
                                        Else
                                            strValue = "0"
                                        End If

                                    Case Else
                                        If (Not (IsDBNull(sdr("value_string")))) Then
                                            strValue = Common.EkFunctions.ReadDbString(sdr("value_string"))
                                        Else
                                            strValue = ""
                                        End If
                                End Select

                                ' The translated label is used only when the request is in a
                                ' non-default language and the translation is non-empty; otherwise
                                ' the base label is used.
                                If ((m_RequestInfo.ContentLanguage <> m_RequestInfo.DefaultContentLanguage) AndAlso (Common.EkFunctions.ReadDbString(sdr("trans_label")) <> "")) Then
                                    oCmsAttrColl.Add(Common.EkFunctions.ReadDbString(sdr("trans_label")), "Name")
                                Else
                                    oCmsAttrColl.Add(Common.EkFunctions.ReadDbString(sdr("label")), "Name")
                                End If
                                oCmsAttrColl.Add(Common.EkFunctions.ReadDbWholeNumber(sdr("required")), "Required") 'Required
                                oCmsAttrColl.Add(nDefinitionID, "DefinitionID") 'definition_id
                                oCmsAttrColl.Add(nContentID, "DataID") 'id from dynamic_data_tbl
                                oCmsAttrColl.Add(nType, "Type") 'data type
                                oCmsAttrColl.Add(nContentLanguage, "ContentLanguage") 'content language
                                oCmsAttrColl.Add(strValue, "Value") 'value
                                ' Setting the key here marks the row as usable; rows without a
                                ' definition leave it empty.
                                key = nDefinitionID.ToString()
                            End If


                            If (Not (oCmsAttrColl Is Nothing)) Then
                                If (Not (key = String.Empty)) Then
                                    ' VB Collection items cannot be replaced by key, so an
                                    ' existing group is fetched, changed, removed and re-added
                                    ' under the same key. Re-adding moves that key to the end of
                                    ' the enumeration order.
                                    If (Common.EkFunctions.DoesKeyExist(oCollection, key)) Then
                                        Dim oCollection_Temp As Collection = CType(oCollection(key), Collection)
                                        ' For type 8 the rows of one definition are folded into a
                                        ' single entry whose Value joins the new value in front of
                                        ' the earlier one. Example: rows "a", "b", "c" for
                                        ' definition 12 give "a", then "b,a", then "c,b,a". A
                                        ' fresh inner collection means only the merged entry
                                        ' remains.
                                        If (8 = nType) Then
                                            Dim strMultiValue As String = oCmsAttrColl("Value")
                                            oCmsAttrColl.Remove("Value")
                                            ' oCollection_Temp(1) is the first entry, because VB
                                            ' Collections are 1-based.
                                            oCmsAttrColl.Add(strMultiValue & "," & oCollection_Temp(1)("Value"), "Value")
                                            oCollection_Temp = New Collection()
                                        End If
                                        ' For other types each row for the same definition is
                                        ' appended as another attribute collection in the group.
                                        oCollection_Temp.Add(oCmsAttrColl)
                                        oCollection.Remove(key)
                                        oCollection.Add(oCollection_Temp, key)
                                    Else
                                        Dim oCollection_Temp As Collection = New Collection()
                                        oCollection_Temp.Add(oCmsAttrColl)
                                        oCollection.Add(oCollection_Temp, key)
                                    End If
                                End If
                            End If
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' Any failure is passed to ThrowException; the partly filled collection is what
            ' reaches the Return if that call comes back.
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
        Return (oCollection)
    End Function

    ''' <summary>
    ''' Get all users that have a certain custom property value.
    ''' </summary>
    Public Function GetAllUserByCustomProperty(ByVal PropType As Common.EkEnumeration.ObjectPropertyValueTypes, ByVal PropValues As String, Optional ByVal languageid As Integer = -1) As UserData()
        ' Returns Nothing when no user matches. Otherwise it returns one UserData per matching
        ' user, because the subquery uses IN and so each user appears at most once.
        Dim sSqlStmt As String = String.Empty
        Dim result As UserData() = Nothing
        Dim Index As Integer = 0
        Dim PropValuesArray() As String = New String() {}
        Dim sValues As String = String.Empty
        Dim nLanguageID As Integer = 0

        Try
            ' A blank or whitespace PropValues leaves the array empty, so no value filter is added
            ' and any user with a value of this property type matches. Items are split on commas
            ' without trimming, so "3, 7" binds " 7".
            If (PropValues.Trim() <> String.Empty) Then
                PropValuesArray = PropValues.Split(",")
            End If

            sSqlStmt = "SELECT users.user_name, users.first_name, users.last_name, users.user_pwd, users.user_id, users.editor_options, users.language, language_type.language_name, users.email_address1, users.disable_messaging, users.user_domain, users.user_path, users.membership_user, users.login_attempts, users.display_name, users.signature, users.avatar, users.accepted_terms FROM users, language_type WHERE "
            sSqlStmt += "users.language = language_type.language_id "
            sSqlStmt += "AND users.user_deleted = 0 "
            ' The internal admin account is excluded by id, and deleted users are filtered out.
            sSqlStmt += "AND users.user_id <> @user_id AND (user_id IN ("

            sSqlStmt += "SELECT object_id FROM dynamic_data_tbl WHERE definition_object_id = @definition_object_id "
            ' With a positive languageid equal to the default language, rows in language 0 also
            ' match. A different positive languageid turns on the language filter but binds the
            ' request's ContentLanguage. With no languageid (the -1 default), the content_language
            ' column is matched against -1 or the request's language.
            If languageid > 0 Then
                If (languageid = m_RequestInfo.DefaultContentLanguage) Then
                    sSqlStmt += " AND (language = @language OR language = 0) "
                    nLanguageID = languageid
                Else
                    sSqlStmt += " AND language = @language "
                    nLanguageID = m_RequestInfo.ContentLanguage
                End If
            Else
                sSqlStmt += " AND (content_language = -1 OR content_language = @content_language)"
            End If

            ' Only values of definitions whose value_type equals PropType are considered, so the
            ' same enum value is both the definition filter and the column selector below.
            sSqlStmt += " AND definition_id IN ("
            sSqlStmt += "SELECT id FROM dynamic_definition_tbl where value_type = @value_type) "

            ' Each value gets its own placeholder. For example, "3,7" becomes "@value0,@value1",
            ' and with a number type this gives value_number IN (@value0,@value1).
            If PropValuesArray.Length > 0 Then
                sValues = String.Empty
                If PropType = 0 Then
                    For i As Integer = 0 To PropValuesArray.Length - 1
                        sValues = sValues & "@value" & i.ToString() & ","
                    Next
                Else
                    For i As Integer = 0 To PropValuesArray.Length - 1
                        sValues = sValues & "@value" & i.ToString() & ","
                    Next
                End If

                ' Removes the trailing comma left by the loop before the list is put into IN
                ' (...).
                sValues = sValues.TrimEnd(",")

                ' Boolean, number, date and other types each compare against their own column;
                ' every type not listed falls through to value_string.
                Select Case PropType
                    Case Common.EkEnumeration.ObjectPropertyValueTypes.BooleanType
                        sSqlStmt += " AND (value_bool IN (" & sValues & "))"

                    Case Common.EkEnumeration.ObjectPropertyValueTypes.LongNumberType, Common.EkEnumeration.ObjectPropertyValueTypes.WholeNumberType, Common.EkEnumeration.ObjectPropertyValueTypes.DecimalNumberType
                        sSqlStmt += " AND (value_number IN (" & sValues & "))"

                    Case Common.EkEnumeration.ObjectPropertyValueTypes.DateTimeType
                        sSqlStmt += " AND (value_date IN (" & sValues & "))"

                    Case Else
                        sSqlStmt += " AND (value_string IN (" & sValues & "))"

                End Select
            End If
            ' Closes the "user_id IN (" group and the outer parenthesis opened with it.
            sSqlStmt += "))"

            Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlClient.SqlCommand(sSqlStmt, connection)
                    cmd.CommandType = System.Data.CommandType.Text
                    cmd.Parameters.Add("@user_id", SqlDbType.BigInt).Value = Common.EkEnumeration.UserGroups.InternalAdmin
                    cmd.Parameters.Add("@definition_object_id", SqlDbType.BigInt).Value = Common.EkEnumeration.CMSObjectTypes.User
                    If languageid > 0 Then
                        cmd.Parameters.Add("@language", SqlDbType.Int).Value = nLanguageID
                    Else
                        cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    End If

                    cmd.Parameters.Add("@value_type", SqlDbType.Int).Value = PropType
                    ' We are saving them as strings.. 
                    For i As Integer = 0 To PropValuesArray.Length - 1
                        ' Every placeholder is bound as NVarChar, so SQL Server converts the text
                        ' when comparing it with bool, number or date columns.
                        cmd.Parameters.Add("@value" & i.ToString(), SqlDbType.NVarChar).Value = PropValuesArray(i)
                    Next

                    connection.Open()
                    Using sdr As SqlClient.SqlDataReader = cmd.ExecuteReader()
                        While sdr.Read()
                            ' The array grows by one slot per row. It stays Nothing when no row is
                            ' read, and a match at row n lands at index n-1, zero-based.
                            ReDim Preserve result(Index)
                            result(Index) = New UserData()
                            result(Index).Username = Common.EkFunctions.ReadDbString(sdr("user_name"))
                            result(Index).FirstName = Common.EkFunctions.ReadDbString(sdr("first_name"))
                            result(Index).LastName = Common.EkFunctions.ReadDbString(sdr("last_name"))
                            result(Index).Password = Common.EkFunctions.ReadDbString(sdr("user_pwd"))
                            result(Index).Id = Convert.ToInt64(sdr("user_id"))
                            result(Index).EditorOption = Common.EkFunctions.ReadDbString(sdr("editor_options"))
                            result(Index).LanguageId = CInt((sdr("language")))
                            result(Index).LanguageName = Common.EkFunctions.ReadDbString(sdr("language_name"))
                            result(Index).Email = Common.EkFunctions.ReadDbString(sdr("email_address1"))
                            If (Common.EkFunctions.ReadDbWholeNumber(sdr("disable_messaging")) > 0) Then
                                result(Index).IsDisableMessage = True
                            Else
                                result(Index).IsDisableMessage = False
                            End If
                            result(Index).Domain = Common.EkFunctions.ReadDbString(sdr("user_domain"))
                            If (Common.EkFunctions.ReadDbWholeNumber(sdr("membership_user")) > 0) Then
                                result(Index).IsMemberShip = True
                            Else
                                result(Index).IsMemberShip = False
                            End If
                            result(Index).LoginAttempts = Common.EkFunctions.ReadDbWholeNumber(sdr("login_attempts"))
                            If (IsDBNull(sdr("display_name"))) Then
                                ' A null display name falls back to "First Last"; an empty but
                                ' non-null one is kept as it is.
                                result(Index).DisplayUserName = result(Index).FirstName & " " & result(Index).LastName
                            Else
                                result(Index).DisplayUserName = Common.EkFunctions.ReadDbString(sdr("display_name"))
                            End If
                            If (Not (IsDBNull(sdr("accepted_terms")))) Then
                                ' A null accepted_terms is read as False rather than left unset.
                                result(Index).AcceptedTerms = sdr("accepted_terms")
                            Else
                                result(Index).AcceptedTerms = False
                            End If
                            result(Index).Avatar = Common.EkFunctions.ReadDbString(sdr("avatar"))
                            Index = Index + 1
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
        Return (result)
    End Function

    ''' <summary>
    ''' Returns users and groups in one array with slot 0 empty. Users come first, then groups.
    ''' Nothing is returned when neither list has members.
    ''' </summary>
    Public Function GetAllRoleMembers(ByVal RoleId As Long) As RoleMemberData()
        Dim RoleUsers() As RoleMemberData
        Dim RoleGroups() As RoleMemberData
        Dim Results() As RoleMemberData = Nothing
        Dim indxUsers As Integer = 0
        Dim indxGroups As Integer = 0

        Try
            RoleUsers = GetAllRoleUsers(RoleId)
            RoleGroups = GetAllRoleGroups(RoleId)

            ' GetLength(0) - 1 is the member count, because slot 0 is unused; a Nothing array
            ' counts as 0.
            If (Not RoleUsers Is Nothing) Then
                indxUsers = RoleUsers.GetLength(0) - 1
            End If

            If (Not RoleGroups Is Nothing) Then
                indxGroups = RoleGroups.GetLength(0) - 1
            End If

            ' Example: 2 users and 3 groups give Results(5), with users at 1..2, groups at 3..5,
            ' and slot 0 left Nothing.
            If ((indxUsers + indxGroups) > 0) Then
                ReDim Results(indxUsers + indxGroups)
                If (indxUsers > 0) Then
                    Array.Copy(RoleUsers, 1, Results, 1, RoleUsers.GetLength(0) - 1)
                End If

                If indxGroups > 0 Then
                    ' Groups start right after the last user, at index indxUsers + 1.
                    Array.Copy(RoleGroups, 1, Results, indxUsers + 1, indxGroups)
                End If
            End If
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        Finally
            ' Assigning the function name in Finally sets the return value whether or not an
            ' exception was handled.
            GetAllRoleMembers = Results
        End Try
    End Function
    ''' <summary>
    ''' Lists users and groups that are not members of the role, by subtracting the current members
    ''' from the ids RoleUtilities returns. The result keeps the layout with slot 0 empty.
    ''' </summary>
    Public Function GetAllNonRoleMembers(ByVal RoleId As Long, ByVal bIncludeMembership As Boolean) As RoleMemberData()
        Dim RoleMembers() As RoleMemberData
        Dim ht As Hashtable
        Dim htGroups As Hashtable
        Dim x As Integer
        Dim index As Integer = 0
        Dim idx As Integer = 0
        Dim Results() As RoleMemberData = Nothing
        Dim AllUserIds() As Long
        Dim AllGroupIds() As Long
        Dim sName As String = ""
        Dim bOK As Boolean

        Try
            RoleMembers = GetAllRoleMembers(RoleId)
            ht = New Hashtable
            htGroups = New Hashtable
            ' Member ids go into separate user and group tables, so a user and a group with the
            ' same id do not hide each other. Hashtable.Add throws if the same id of one kind
            ' appears twice.
            If (Not RoleMembers Is Nothing) Then
                For x = 1 To RoleMembers.GetLength(0) - 1
                    If (RoleMembers(x).MemberType = RoleMemberData.RoleMemberType.User) Then
                        ht.Add(RoleMembers(x).MemberId, True)
                    ElseIf (RoleMembers(x).MemberType = RoleMemberData.RoleMemberType.Group) Then
                        htGroups.Add(RoleMembers(x).MemberId, True)
                    End If
                Next
            End If

            ' RoleUtilities is handed this object so its id queries run through the same request
            ' context.
            Dim sharedUtility As New RoleUtilities
            sharedUtility.SetUserRWObj(Me)
            AllUserIds = sharedUtility.GetSelectUserIds(bIncludeMembership)
            AllGroupIds = sharedUtility.GetSelectUserGroupIds(bIncludeMembership)
            ' index is the upper bound for Results: the selectable user count plus the group
            ' count, both taken from arrays that start at 1.
            If (Not AllUserIds Is Nothing) Then
                index = AllUserIds.GetLength(0) - 1
            End If
            If (Not AllGroupIds Is Nothing) Then
                index = index + (AllGroupIds.GetLength(0) - 1)
            End If

            ' Example: 4 user ids and 2 group ids give Results(6). If one user is already in the
            ' role, idx ends at 5.
            If (index <> 0) Then
                ReDim Results(index)
                For x = 1 To AllUserIds.GetLength(0) - 1
                    If (Not ht.Contains(AllUserIds(x))) Then
                        ' Ids whose name lookup reports failure through bOK are left out, so idx
                        ' can stay below index.
                        sName = GetUserName(AllUserIds(x), bOK)
                        If bOK Then
                            idx = idx + 1
                            Results(idx) = New RoleMemberData
                            Results(idx).MemberId = AllUserIds(x)
                            Results(idx).MemberType = RoleMemberData.RoleMemberType.User
                            Results(idx).MemberName = sName
                        End If
                    End If
                Next x

                For x = 1 To AllGroupIds.GetLength(0) - 1
                    If (Not htGroups.Contains(AllGroupIds(x))) Then
                        sName = GetUserGroupName(AllGroupIds(x), bOK)
                        If bOK Then
                            idx = idx + 1
                            Results(idx) = New RoleMemberData
                            Results(idx).MemberId = AllGroupIds(x)
                            Results(idx).MemberType = RoleMemberData.RoleMemberType.Group
                            Results(idx).MemberName = sName
                        End If
                    End If
                Next x
                ' Shrinks the array to the entries actually filled. Slot 0 stays Nothing.
                ReDim Preserve Results(idx)
            End If
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        Finally
            ' The Finally block returns whatever Results holds and drops the hashtables.
            GetAllNonRoleMembers = Results
            htGroups = Nothing
            ht = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Paged, searchable listing of the users or groups assigned to a role, or left out of it. It
    ''' uses the provider-independent Connection and Command fields, writes the total back into
    ''' request.RecordsAffected, and returns a zero-based array that is empty rather than Nothing.
    ''' </summary>
    Public Function GetAllRoleMembers(ByRef request As RoleRequest) As RoleMemberData()
        Dim results As New List(Of RoleMemberData)
        Try
            Connection = Provider.CreateConnection()
            Connection.ConnectionString = m_RequestInfo.ConnectionString

            Command = Provider.CreateCommand
            Command.Connection = Connection
            ' Role types 2 and 4 list user groups; every other type lists users.
            If request.RoleType = 2 Or request.RoleType = 4 Then ' Usergroup
                Command.CommandText = "cms_loadgroupbyrole"
            Else
                Command.CommandText = "cms_loaduserbyrole"
            End If
            Command.CommandType = CommandType.StoredProcedure

            Command.Parameters.Clear()
            Command.Parameters.Add(SqlDbParameter.SqlInParameter("roleid", request.RoleId, DbType.Int64, 8))
            Command.Parameters.Add(SqlDbParameter.SqlInParameter("roletype", request.RoleType, DbType.Int32, 4))
            Command.Parameters.Add(SqlDbParameter.SqlInParameter("roleassigned", request.IsAssigned, DbType.Boolean, 1))
            Command.Parameters.Add(SqlDbParameter.SqlInParameter("searchtext", request.SearchText, DbType.String, request.SearchText.Length))
            Command.Parameters.Add(SqlDbParameter.SqlInParameter("sortorder", request.SortDirection, DbType.String, 30))
            Command.Parameters.Add(SqlDbParameter.SqlInParameter("sortdirection", request.SortDirection, DbType.String, 30))
            Command.Parameters.Add(SqlDbParameter.SqlInParameter("pagesize", request.PageSize, DbType.Int32, 4))
            Command.Parameters.Add(SqlDbParameter.SqlInParameter("currentpage", request.CurrentPage, DbType.Int32, 4))
            ' recordsaffected is an output parameter filled by the procedure with the total count,
            ' not just this page.
            Command.Parameters.Add(SqlDbParameter.SqlOutParameter("recordsaffected", request.RecordsAffected, DbType.Int32, 4))

            ' For MySQL the rows come back through an extra cursor output parameter.
            If m_RequestInfo.ProviderInvariantName = EkEnumeration.Database.MySql Then
                Command.Parameters.Add(CreateCursorOutParameter("cur_out"))
            End If

            Connection.Open()
            ' CloseConnection closes the connection as soon as the reader is closed.
            Using reader As System.Data.Common.DbDataReader = Command.ExecuteReader(CommandBehavior.CloseConnection)
                While reader.Read
                    Dim member As New RoleMemberData
                    member.MemberId = Convert.ToInt64(reader("objectid"))
                    ' The member type is cast straight from request.RoleType, so RoleMemberType
                    ' must share its numeric values.
                    member.MemberType = CType(request.RoleType, RoleMemberData.RoleMemberType)
                    member.MemberName = Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("objectname"))
                    results.Add(member)
                End While
                reader.Close()
            End Using

            ' Output parameters are read only after the reader is closed, because the provider
            ' fills them once the result set has been consumed.
            request.RecordsAffected = CInt(Command.Parameters("recordsaffected").Value)
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        Finally
            ' The shared Connection field is closed and disposed even when the query fails.
            Connection.Close()
            Connection.Dispose()
        End Try
        Return (results.ToArray)
    End Function

    ''' <summary>
    ''' Returns the users granted the role, that is rows in user_permission with allow_access = 1.
    ''' Members start at index 1 and slot 0 is Nothing; Nothing is returned when no user qualifies.
    ''' </summary>
    Public Function GetAllRoleUsers(ByVal RoleId As Long) As RoleMemberData()
        Dim sSqlStmt As String
        Dim Results() As RoleMemberData = Nothing
        Dim Member As RoleMemberData
        Dim sUserName As String
        Dim ok As Boolean
        ' Starting at 1 leaves slot 0 empty, which GetAllRoleMembers relies on when it copies from
        ' index 1.
        Dim index As Integer = 1

        Try
            sSqlStmt = "SELECT user_id FROM user_permission "
            sSqlStmt += " WHERE (permission_id = @permission_id)"
            sSqlStmt += " AND (allow_access = 1)"

            Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlClient.SqlCommand(sSqlStmt, connection)
                    cmd.CommandType = System.Data.CommandType.Text
                    cmd.Parameters.Add("@permission_id", SqlDbType.BigInt).Value = RoleId
                    connection.Open()
                    Using sdr As SqlClient.SqlDataReader = cmd.ExecuteReader
                        While sdr.Read
                            ' Null user ids are skipped.
                            If (Not IsDBNull(sdr("user_id"))) Then
                                Member = New RoleMemberData
                                Member.MemberId = Convert.ToInt64(sdr("user_id"))
                                Member.MemberType = RoleMemberData.RoleMemberType.User
                                ' A user whose name lookup fails is dropped and does not take up a
                                ' slot. Example: with 3 rows where the second lookup fails, the
                                ' result is Results(0..2) with the users at 1 and 2.
                                Member.MemberName = Me.GetUserName(Member.MemberId, ok)
                                If (ok) Then
                                    ReDim Preserve Results(index)
                                    Results(index) = Member
                                    index = index + 1
                                Else
                                    Member = Nothing
                                End If
                            End If
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        Finally
            ' Setting the return value in Finally hands back the rows gathered so far if an
            ' exception is handled.
            GetAllRoleUsers = Results
        End Try
    End Function
End Class
