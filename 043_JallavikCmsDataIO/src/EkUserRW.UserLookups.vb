' Reads user, user-group and directory-mapping records from the database and returns them as keyed
' Visual Basic Collections or typed arrays. Each lookup opens its own connection, runs one
' parameterized query or stored procedure, and copies the columns of the row or rows it reads
' under fixed string keys. Callers then read those values by key. Any exception is passed to
' EkException.ThrowException instead of being handled here. The GetAllUsers overloads add no logic
' of their own and only forward to the broadest overload, filling in defaults.
Imports Jallavik.Cms.Common
Imports System.Data.SqlClient

Partial Public Class EkUserRW
    Inherits EkDataAccess

#Region " Friend Vars "

#End Region

#Region " Friend Functions "

    ''' <summary>
    ''' Returns an empty Collection when no group has the given id, so callers should check Count
    ''' before reading keys. The member count comes from the database function dbo.UserCount inside
    ''' the same SELECT, not from a second query.
    ''' </summary>
    Public Function GetUserGroupByIDv2_0(ByVal UserGroupID As Int64) As Collection
        Dim userGroupData As New Collection()

        Try
            Dim sql As String = "SELECT usergroups.usergroup_id, usergroups.usergroup_name, usergroup_domain,usergroups.usergroup_path,usergroups.membership_group , last_edit_date, dbo.UserCount(usergroups.usergroup_id) As totalusers  From usergroups WHERE usergroups.usergroup_id = @usergroup_id "
            Using con As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand(sql, con)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.Add("@usergroup_id", SqlDbType.BigInt).Value = UserGroupID
                    con.Open()

                    Using rdr As SqlDataReader = cmd.ExecuteReader()
                        If rdr.Read() Then
                            ' Collection.Add throws on a duplicate key, so each key here may be
                            ' added only once per call.
                            userGroupData.Add(Convert.ToInt64(rdr("usergroup_id")), "UserGroupID")
                            userGroupData.Add(EkFunctions.ReadDbString(rdr("usergroup_name")), "UserGroupName")
                            userGroupData.Add(EkFunctions.ReadDbString(rdr("usergroup_domain")), "UserGroupDomain")
                            userGroupData.Add(EkFunctions.ReadDbString(rdr("usergroup_path")), "UserGroupPath")
                            userGroupData.Add(Convert.ToInt64(rdr("membership_group")), "MembershipGroup")
                            If Not (IsDBNull(rdr("last_edit_date"))) Then
                                userGroupData.Add(EkFunctions.ReadDbDate(rdr("last_edit_date")), "LastEditDate")
                                ' This line reads back the "LastEditDate" entry that was just
                                ' added, so the two Add calls must stay in this order. The display
                                ' text uses the request's content language and the user's time
                                ' zone.
                                userGroupData.Add(EkFunctions.FormatDisplayDate(userGroupData("LastEditDate"), GetValidContentLanguage(), Me.m_RequestInfo.UserTimeZone), "DisplayLastEditDate")
                            Else
                                ' A null date becomes an empty string under both keys, so callers
                                ' can get either a date or a string from these keys.
                                userGroupData.Add("", "LastEditDate")
                                userGroupData.Add("", "DisplayLastEditDate")
                            End If
                            ' The count is stored as the raw reader value, without conversion.
                            userGroupData.Add(rdr("totalusers"), "UserCount")
                        End If
                    End Using
                End Using
            End Using
        Catch e As Exception
            EkException.ThrowException(e)
        End Try
        Return userGroupData
    End Function

    Public Function GetUserNameByAuthGuid(ByVal objectGuid As String) As String
        ' The result is set to an empty string before the query runs. Whatever ExecuteScalar then
        ' returns replaces it through CStr.
        GetUserNameByAuthGuid = ""
        Try
            Using connection As System.Data.Common.DbConnection = GetDBConnection()
                Using command As System.Data.Common.DbCommand = GetDBCommand(
                        connection, "cms_GetUserByAuthGuid")
                    command.Parameters.Add(SqlDbParameter.SqlInParameter(
                        "objectGuid", objectGuid, DbType.String, 255))
                    connection.Open()
                    GetUserNameByAuthGuid = CStr(command.ExecuteScalar())
                End Using
            End Using
        Catch e As Exception
            EkException.ThrowException(e)
        End Try
    End Function

    ''' <summary>
    ''' Looks a user up by name and domain through the stored procedure cms_GetUserByUserName.
    ''' Copies about two dozen columns into a keyed Collection, which stays empty if no row matches.
    ''' Set GetUserPreferences to add a nested "Preferences" Collection. Set IncludeDeleted to let
    ''' deleted users match.
    ''' </summary>
    Public Function GetUserByUserNamev2_0(ByVal username As String, Optional ByVal Domain As String = "", Optional ByVal GetUserPreferences As Boolean = False, Optional ByVal IncludeDeleted As Boolean = False) As Collection
        Dim userData As New Collection()
        Dim userPreferences As New Collection()

        Try
            Dim userId As Int64
            Using con As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand("cms_GetUserByUserName", con)
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.Parameters.Add("@user_name", SqlDbType.NVarChar).Value = username
                    cmd.Parameters.Add("@user_domain", SqlDbType.NVarChar).Value = Domain
                    ' The Boolean goes through EkFunctions.ConvertToInt before it is sent as the
                    ' procedure's @IncludeDeleted value.
                    cmd.Parameters.Add("@IncludeDeleted", SqlDbType.NVarChar).Value = EkFunctions.ConvertToInt(IncludeDeleted)
                    con.Open()

                    Using rdr As SqlDataReader = cmd.ExecuteReader()
                        If rdr.Read Then
                            userData.Add(EkFunctions.ReadDbString(rdr("user_name")), "UserName")
                            userData.Add(EkFunctions.ReadDbString(rdr("first_name")), "FirstName")
                            userData.Add(EkFunctions.ReadDbString(rdr("Last_name")), "LastName")
                            userData.Add(EkFunctions.ReadDbString(rdr("user_pwd")), "Password")
                            ' The id is kept in a local variable because the preferences lookup
                            ' below needs it as well as the Collection.
                            userId = Convert.ToInt64(rdr("user_id"))
                            userData.Add(userId, "UserID")
                            userData.Add(EkFunctions.ReadDbString(rdr("Address")), "Address")
                            userData.Add(EkFunctions.ReadDbString(rdr("editor_options")), "EditorOptions")
                            userData.Add(EkFunctions.ReadDbString(rdr("email_address1")), "EmailAddr1")
                            ' A null in disable_messaging or login_identification is stored as 0,
                            ' so these keys always hold an Integer.
                            If (IsDBNull(rdr("disable_messaging"))) Then
                                userData.Add(0, "DisableMsg")
                            Else
                                userData.Add(CInt(rdr("disable_messaging")), "DisableMsg")
                            End If
                            ' Unlike the columns around it, language and membership_user are cast
                            ' directly with CInt and have no null check.
                            userData.Add(CInt(rdr("language")), "Language")
                            userData.Add(EkFunctions.ReadDbString(rdr("language_name")), "LanguageName")
                            If (IsDBNull(rdr("login_identification"))) Then
                                userData.Add(0, "LoginNumber")
                            Else
                                userData.Add(CInt(rdr("login_identification")), "LoginNumber")
                            End If
                            userData.Add(EkFunctions.ReadDbString(rdr("user_domain")), "Domain")
                            userData.Add(EkFunctions.ReadDbString(rdr("user_path")), "UserPath")
                            userData.Add(CInt(rdr("membership_user")), "MemberShipUser")
                            userData.Add(EkFunctions.ReadDbWholeNumber(rdr("login_attempts")), "LoginAttempts")
                            userData.Add(EkFunctions.ReadDbString(rdr("display_name")), "DisplayName")
                            userData.Add(EkFunctions.ReadDbString(rdr("signature")), "Signature")
                            If Not (IsDBNull(rdr("accepted_terms"))) Then
                                userData.Add(CBool(rdr("accepted_terms")), "AcceptedTerms")
                            Else
                                userData.Add(False, "AcceptedTerms")
                            End If
                            userData.Add(EkFunctions.ReadDbString(rdr("avatar")), "Avatar")

                            ' GetUsersPreferences runs while this reader is still open, and it
                            ' receives the id as a string. The "Preferences" key is added only
                            ' when preferences were requested.
                            If GetUserPreferences Then
                                userPreferences = GetUsersPreferences(CStr(userId))
                                userData.Add(userPreferences, "Preferences")
                            End If

                            If Not (IsDBNull(rdr("last_edit_date"))) Then
                                userData.Add(EkFunctions.ReadDbDate(rdr("last_edit_date")), "LastEditDate")
                                ' Like the group lookup, this reads back "LastEditDate" right
                                ' after adding it, so the order of the two Add calls matters.
                                userData.Add((EkFunctions.FormatDisplayDate(userData("LastEditDate"), GetValidContentLanguage(), Me.m_RequestInfo.UserTimeZone)), "DisplayLastEditDate")
                            Else
                                userData.Add("", "LastEditDate")
                                userData.Add("", "DisplayLastEditDate")
                            End If
                            ' The password-change date goes straight through ReadDbDate with no
                            ' DBNull branch, unlike last_edit_date.
                            userData.Add(
                                EkFunctions.ReadDbDate(rdr("last_password_change")),
                                "LastPasswordChangeDate"
                                )
                            ' The auth_guid column is stored as a string in the form given by
                            ' EkFunctions.ConvertToGuidString.
                            userData.Add(
                                EkFunctions.ConvertToGuidString(rdr("auth_guid")),
                                "AuthGuid"
                                )
                        End If
                    End Using
                End Using
            End Using
        Catch e As Exception
            EkException.ThrowException(e)
        End Try
        Return (userData)
    End Function

    ''' <summary>
    ''' Map, Exclude and Editable each filter only when they are 0 or 1; any other value adds no
    ''' condition for that column. The Exclude, Editable and MapType clauses start with AND, so
    ''' a WHERE is always written before them.
    ''' </summary>
    Public Function GetADMapping(ByVal MapType As String, ByVal Map As Integer, ByVal Exclude As Integer, ByVal Editable As Integer) As Collection
        ' mapEntry is declared outside the loop so the Finally block can clear it.
        Dim mapEntry As Collection
        Dim mapList As New Collection()

        Try
            Dim sql As String = "SELECT cms_name,ad_name,is_editable FROM ad_mapping_tbl"
            If Map = 1 Then
                sql = sql & " WHERE is_map = 1"
            ElseIf Map = 0 Then
                sql = sql & " WHERE is_map = 0"
            Else
                ' WHERE 1 = 1 lets the later AND clauses attach when no is_map filter applies. For
                ' example, Map=2, Exclude=0, Editable=1, MapType="" gives "... WHERE 1 = 1 AND
                ' is_excluded = 0 AND is_editable= 1".
                sql = sql & " WHERE 1 = 1"
            End If
            If Exclude = 1 Then
                sql = sql & " AND is_excluded = 1"
            ElseIf Exclude = 0 Then
                sql = sql & " AND is_excluded = 0"
            End If
            If Editable = 1 Then
                sql = sql & " AND is_editable= 1"
            ElseIf Editable = 0 Then
                sql = sql & " AND is_editable = 0"
            End If
            If MapType <> "" Then
                ' The type value goes into the query through the @type parameter rather than into
                ' the SQL text.
                sql = sql & " AND type= " & "@type" & " "
            End If

            ' Rows are keyed "1", "2", "3" and so on, in reader order, so callers can fetch them
            ' by position as a string.
            Dim index As Integer = 1
            Using con As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand(sql, con)
                    cmd.CommandType = CommandType.Text
                    ' The @type parameter is added on every call, whether or not the SQL text
                    ' refers to it.
                    cmd.Parameters.Add("@type", SqlDbType.NVarChar).Value = MapType
                    con.Open()

                    Using rdr As SqlDataReader = cmd.ExecuteReader()
                        While rdr.Read()
                            mapEntry = New Collection
                            ' Inside each entry, "1" holds cms_name, "2" holds ad_name and "3"
                            ' holds is_editable as text.
                            mapEntry.Add(EkFunctions.ReadDbString(rdr("cms_name")), "1")
                            mapEntry.Add(EkFunctions.ReadDbString(rdr("ad_name")), "2")
                            mapEntry.Add(EkFunctions.ReadDbString(rdr("is_editable")), "3")

                            mapList.Add(mapEntry, CStr(index))
                            index = index + 1
                        End While
                    End Using
                End Using
            End Using
        Catch e As Exception
            EkException.ThrowException(e)
        Finally
            mapEntry = Nothing
        End Try
        Return mapList
    End Function

    ''' <summary>
    ''' Builds the same filtered query as GetADMapping, but returns AdMappingData objects in an
    ''' array instead of nested Collections.
    ''' </summary>
    Public Function GetADMappingArray(ByVal MapType As String, ByVal Map As Integer, ByVal Exclude As Integer, ByVal Editable As Integer) As AdMappingData()
        Dim mapEntry As AdMappingData
        Dim mapList As New ArrayList()
        ' The array starts with one element that is Nothing. With zero rows the method returns
        ' that one-element array, and with three rows it returns an array of length 3.
        Dim mapArray(0) As AdMappingData
        Dim sSql As New System.Text.StringBuilder()

        Try
            sSql.Append("SELECT cms_name,ad_name,is_editable FROM ad_mapping_tbl")

            If Map = 1 Then
                sSql.Append(" WHERE is_map = 1")
            ElseIf Map = 0 Then
                sSql.Append(" WHERE is_map = 0")
            Else
                sSql.Append(" WHERE 1 = 1")
            End If
            If Exclude = 1 Then
                sSql.Append(" AND is_excluded = 1")
            ElseIf Exclude = 0 Then
                sSql.Append(" AND is_excluded = 0")
            End If
            If Editable = 1 Then
                sSql.Append(" AND is_editable= 1")
            ElseIf Editable = 0 Then
                sSql.Append(" AND is_editable = 0")
            End If
            If MapType <> "" Then
                sSql.Append(" AND type = @type ")
            End If

            Using con As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand(sSql.ToString(), con)
                    cmd.CommandType = CommandType.Text
                    ' Here @type is added only when the SQL text contains it.
                    If MapType <> "" Then
                        cmd.Parameters.Add("@type", SqlDbType.NVarChar).Value = MapType
                    End If
                    con.Open()

                    Using rdr As SqlDataReader = cmd.ExecuteReader()
                        While rdr.Read()
                            mapEntry = New AdMappingData()
                            mapEntry.CmsName = EkFunctions.ReadDbString(rdr("cms_name"))
                            mapEntry.AdName = EkFunctions.ReadDbString(rdr("ad_name"))
                            ' is_editable is read as text and then converted with CBool, so
                            ' numeric text converts by its value: "0" gives False and "1" gives
                            ' True.
                            mapEntry.Editable = CBool(EkFunctions.ReadDbString(rdr("is_editable")))
                            mapList.Add(mapEntry)
                        End While
                    End Using
                End Using
            End Using

            If mapList.Count > 0 Then
                ' ArrayList.ToArray with the element type produces a typed array, and the CType
                ' cast turns it into AdMappingData().
                mapArray = CType(mapList.ToArray(GetType(AdMappingData)), AdMappingData())
            End If
        Catch e As Exception
            EkException.ThrowException(e)
        Finally
            mapList = Nothing
        End Try
        Return mapArray
    End Function

    ''' <summary>
    ''' The enum argument is passed on as its integer value, which is 1000 when the caller leaves it
    ''' out.
    ''' </summary>
    Public Function GetAllUsersv2_0(ByVal OrderBy As String, Optional ByVal UserType As EkEnumeration.UserTypes = CType(1000, EkEnumeration.UserTypes)) As Collection
        Dim ret As Collection = Nothing
        Try
            ret = GetAllUsersV4_0(OrderBy, UserType)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return ret
    End Function

    Public Function GetAllUsersV4_0(ByVal OrderBy As String, ByVal uType As Integer) As Collection
        ' Passes an empty where clause, so no extra filter is applied beyond the user type.
        Return GetAllUsersV4_0("", OrderBy, uType)
    End Function

    Public Function GetAllUsersV4_0(ByVal whereClause As String, ByVal OrderBy As String, ByVal uType As Integer) As Collection
        ' Fills in 0 and Nothing for the two trailing arguments of the five-argument overload.
        Return GetAllUsersV4_0(whereClause, OrderBy, uType, 0, Nothing)
    End Function
#End Region


End Class
