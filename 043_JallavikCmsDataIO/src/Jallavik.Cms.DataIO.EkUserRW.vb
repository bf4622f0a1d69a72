' Reads and writes user-related data in SQL Server for a data-access class derived from
' EkDataAccess. It covers Active Directory domain rows, a user's map coordinates, lookups of user
' and group IDs, the shopper basket and paged user group lists, and it converts a UserData object
' into nested Collections. Each database method opens its own connection from
' m_RequestInfo.ConnectionString or GetDBConnection, runs parameterised commands, and disposes the
' connection before returning. Most failures go to EkException.ThrowException, but the paged group
' list logs and rethrows, and the Collection conversion returns Nothing. UpdateDomainsAdvanced
' depends on a fixed order of statements: delete, then update, then insert.
#Region "Imports"

Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports Jallavik.Cms.Common
Imports Jallavik.Cms

#End Region

Partial Public Class EkUserRW
    Inherits EkDataAccess

#Region "Membervariables"
#End Region

#Region "Domain"

    ''' <summary>
    ''' Updates all the domains in the array
    ''' </summary>
    ''' <param name="DomainList"></param>	
    Public Sub UpdateDomainsAdvanced(ByVal DomainList() As Jallavik.Cms.ADDomain)
        ' Makes ad_domain_tbl match DomainList: entries with ID > 0 are existing rows to keep and
        ' update, and entries with ID 0 are new rows to insert. Each statement runs on its own
        ' connection with no shared transaction, so a failure part way through leaves the earlier
        ' deletes and updates in place.
        Dim strIDList As String = ""
        Dim strSQL As String = ""
        Dim i As Integer = 0
        Dim newID As Long = 0
        Dim sbSql As System.Text.StringBuilder = Nothing

        Try
            ' Builds the comma-separated keep list from positive IDs only. For example, IDs 3, 0
            ' and 7 give "3,7," and the trailing comma is then cut to leave "3,7". Entries with ID
            ' 0 or a negative ID add nothing.
            For i = 0 To DomainList.Length - 1
                If (DomainList(i).ID > 0) Then
                    strIDList = strIDList & DomainList(i).ID.ToString() & ","
                End If
            Next
            ' An empty list, which also results from an empty DomainList, takes the Else branch,
            ' so the split filter never runs with an empty parameter.
            If (strIDList.Length > 0) Then
                If strIDList.EndsWith(",") Then
                    strIDList = strIDList.Substring(0, strIDList.Length - 1)
                End If
                ' Rows whose ID is not in the kept list are deleted before any update or
                ' insert. New rows are inserted only after this, so the NOT IN filter can
                ' never remove them. If every entry has ID 0, every existing row is deleted
                ' in the Else branch below.
                strSQL = "DELETE FROM ad_domain_tbl WHERE NOT (ad_domain_tbl_id IN (select id from dbo.splitid(@ad_domain_tbl_id, ',')))"
                Using cn As SqlClient.SqlConnection = New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                    Using cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, cn)
                        cmd.CommandType = CommandType.Text
                        cn.Open()
                        ' The whole list goes in as one NVarChar parameter and dbo.splitid splits
                        ' it on the server, so the statement text stays the same whatever the
                        ' number of IDs.
                        cmd.Parameters.Add("@ad_domain_tbl_id", SqlDbType.NVarChar).Value = strIDList
                        cmd.ExecuteNonQuery()
                    End Using
                End Using
                For i = 0 To DomainList.Length - 1
                    If (DomainList(i).ID > 0) Then
                        sbSql = New System.Text.StringBuilder()
                        sbSql.Append("UPDATE ad_domain_tbl SET ")
                        sbSql.Append("domain_short_name = @domain_short_name,  ")
                        sbSql.Append("domain_dns = @domain_dns,  ")
                        sbSql.Append("domain_path = @domain_path,  ")
                        sbSql.Append("netbios = @netbios,  ")
                        sbSql.Append("username = @username, ")
                        ' The password column is written only when the entry has a non-blank
                        ' password, so a blank one keeps the stored password. The parameter
                        ' further down is added under the same test, so the command text and its
                        ' parameters stay in step.
                        If (DomainList(i).Password.Trim.Length > 0) Then
                            sbSql.Append("password = @password,  ")
                        End If
                        sbSql.Append("server_ip = @server_ip ")
                        sbSql.Append("WHERE ")
                        sbSql.Append("ad_domain_tbl_id = @ad_domain_tbl_id ")

                        Using cn As SqlClient.SqlConnection = New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                            Using cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sbSql.ToString, cn)
                                cmd.CommandType = CommandType.Text
                                cn.Open()
                                ' Each string value passes through EkFunctions.GetDbString with a
                                ' per-column length: 255 for the short name and NetBIOS, 500 for
                                ' DNS and path, and 50 for username and server IP.
                                cmd.Parameters.Add("@domain_short_name", SqlDbType.NVarChar).Value = Common.EkFunctions.GetDbString(DomainList(i).DomainShortName, 255, False)
                                cmd.Parameters.Add("@domain_dns", SqlDbType.NVarChar).Value = Common.EkFunctions.GetDbString(DomainList(i).DomainDNS, 500, False)
                                cmd.Parameters.Add("@domain_path", SqlDbType.NVarChar).Value = Common.EkFunctions.GetDbString(DomainList(i).DomainPath, 500, False)
                                cmd.Parameters.Add("@netbios", SqlDbType.NVarChar).Value = Common.EkFunctions.GetDbString(DomainList(i).NetBIOS, 255, False)
                                cmd.Parameters.Add("@username", SqlDbType.NVarChar).Value = Common.EkFunctions.GetDbString(DomainList(i).Username, 50, False)
                                cmd.Parameters.Add("@server_ip", SqlDbType.NVarChar).Value = Common.EkFunctions.GetDbString(DomainList(i).ServerIP, 50, False)
                                cmd.Parameters.Add("@ad_domain_tbl_id", SqlDbType.BigInt).Value = DomainList(i).ID
                                If (DomainList(i).Password.Trim.Length > 0) Then
                                    ' The password is stored in the form produced by
                                    ' EkFunctions.EncodeString(True, ...), not as typed.
                                    cmd.Parameters.Add("@password", SqlDbType.NVarChar).Value = Common.EkFunctions.GetDbString(Common.EkFunctions.EncodeString(True, DomainList(i).Password), 50, False)
                                End If
                                cmd.ExecuteNonQuery()
                            End Using
                        End Using
                    End If
                Next
            Else
                strSQL = "DELETE FROM ad_domain_tbl"
                Using cn As SqlClient.SqlConnection = New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                    Using cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, cn)
                        cmd.CommandType = CommandType.Text
                        cn.Open()
                        cmd.ExecuteNonQuery()
                    End Using
                End Using
            End If
            ' Entries with a negative ID reach neither this loop nor the update loop, so they are
            ' neither inserted nor updated.
            For i = 0 To DomainList.Length - 1
                If DomainList(i).ID = 0 Then
                    sbSql = New System.Text.StringBuilder()
                    ' A key is fetched from MyBase.GetTableMaxID for each new row, just before its
                    ' insert and after any earlier row in this loop has been written.
                    newID = MyBase.GetTableMaxID("ad_domain_tbl", 1)
                    sbSql.Append("INSERT INTO ad_domain_tbl (ad_domain_tbl_id, domain_short_name, domain_dns, domain_path, netbios,username ")
                    ' When the password is blank, the column is left out of the insert entirely.
                    ' The column list and the VALUES list use the same test, so they stay aligned.
                    If (DomainList(i).Password.Trim.Length > 0) Then
                        sbSql.Append(",password ")
                    End If
                    sbSql.Append(",server_ip  ) ")
                    sbSql.Append("VALUES (@ad_domain_tbl_id, @domain_short_name, @domain_dns, @domain_path, @netbios, @username ")
                    If (DomainList(i).Password.Trim.Length > 0) Then
                        sbSql.Append(" , @password")
                    End If
                    sbSql.Append(" , @server_ip ")

                    sbSql.Append(") ")
                    Using cn As SqlClient.SqlConnection = New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                        Using cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(sbSql.ToString, cn)
                            cmd.CommandType = CommandType.Text
                            cn.Open()
                            cmd.Parameters.Clear()
                            cmd.Parameters.Add("@domain_short_name", SqlDbType.NVarChar).Value = Common.EkFunctions.GetDbString(DomainList(i).DomainShortName, 255, False)
                            cmd.Parameters.Add("@domain_dns", SqlDbType.NVarChar).Value = Common.EkFunctions.GetDbString(DomainList(i).DomainDNS, 500, False)
                            cmd.Parameters.Add("@domain_path", SqlDbType.NVarChar).Value = Common.EkFunctions.GetDbString(DomainList(i).DomainPath, 500, False)
                            cmd.Parameters.Add("@netbios", SqlDbType.NVarChar).Value = Common.EkFunctions.GetDbString(DomainList(i).NetBIOS, 255, False)
                            cmd.Parameters.Add("@username", SqlDbType.NVarChar).Value = Common.EkFunctions.GetDbString(DomainList(i).Username, 50, False)
                            cmd.Parameters.Add("@server_ip", SqlDbType.NVarChar).Value = Common.EkFunctions.GetDbString(DomainList(i).ServerIP, 50, False)
                            cmd.Parameters.Add("@ad_domain_tbl_id", SqlDbType.BigInt).Value = newID
                            If (DomainList(i).Password.Trim.Length > 0) Then
                                cmd.Parameters.Add("@password", SqlDbType.NVarChar).Value = Common.EkFunctions.GetDbString(Common.EkFunctions.EncodeString(True, DomainList(i).Password), 50, False)
                            End If
                            cmd.ExecuteNonQuery()
                        End Using
                    End Using
                End If

            Next
        Catch ex As Exception
            ' Any error from the loops or statements goes to EkException.ThrowException, and
            ' statements already executed are not undone.
            EkException.ThrowException(ex)
        End Try
    End Sub

#End Region

#Region "User Map"

    ''' <summary>
    ''' Updates the user's latitude and longitude.
    ''' </summary>
    ''' <param name="userId">User ID</param>
    ''' <param name="latitude">New latitude.</param>
    ''' <param name="longitude">New longitude.</param>
    Public Sub UpdateMapCoordinate(ByVal userId As Int64, ByVal latitude As Double, ByVal longitude As Double)
        ' Sets the latitude and longitude of one users row, both as SQL float. If no row has the
        ' given user_id, nothing changes and no error is raised.
        Dim strSql As String = String.Empty

        Try
            strSql = "update users set latitude= @latitude,longitude= @longitude where user_id= @userId"

            Using cn As SqlClient.SqlConnection = New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSql, cn)
                    cmd.CommandType = CommandType.Text
                    cn.Open()

                    cmd.Parameters.Add("@userid", SqlDbType.BigInt).Value = userId
                    cmd.Parameters.Add("@latitude", SqlDbType.Float).Value = latitude
                    cmd.Parameters.Add("@longitude", SqlDbType.Float).Value = longitude

                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    Public Sub AddWorkToService(ByVal userId As Int64, ByVal actionTaken As Integer)
    End Sub

#End Region

#Region "Commerce"


    Public Function GetFolderIdForCommunityUser(ByVal userId As Int64) As Int64
        ' Runs cms_getcommunityfolderid with the user as id and a fixed type of 1, and returns the
        ' first column of the first row. Convert.ToInt64 turns a Nothing result into 0, but a
        ' database NULL makes it throw, and that error then goes to EkException.ThrowException.
        Dim returnValue As Int64 = 0
        Try
            Using connection As DbConnection = Me.GetDBConnection()
                Using dbCommand As DbCommand = GetDBCommand(connection, "cms_getcommunityfolderid")
                    dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("id", userId, DbType.Int64, 8))
                    dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("type", 1, DbType.Int32, 4))
                    connection.Open()
                    returnValue = Convert.ToInt64(dbCommand.ExecuteScalar())
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return returnValue
    End Function

    ''' <summary>
    ''' Return UserID for given UserName. Only Windows AD and Membership users are matched. Matching LDAP user's won't work
    ''' </summary>
    ''' <param name="userName">UserId to find</param>
    ''' <returns>Matching ID.</returns>
    ''' <remarks></remarks>
    Public Function GetIdFromUserName(ByVal userName As String) As Int64
        ' Finds the user_id of a not-deleted user whose user_name equals userName. ExecuteScalar
        ' yields Nothing when no row matches, and EkFunctions.ReadDbLongNumber receives that
        ' result with 0 as its second argument, the same value ret starts at. If several rows
        ' match, only the first is used.
        Dim ret As Int64 = 0

        Try
            Using cn As SqlConnection = DirectCast(GetDBConnection(), SqlConnection)
                Using cmd As New SqlClient.SqlCommand("select user_id from users where user_name=@user_name and user_deleted = 0", cn)
                    cmd.Parameters.Add("@user_name", SqlDbType.NVarChar).Value = userName
                    cn.Open()
                    ret = EkFunctions.ReadDbLongNumber(cmd.ExecuteScalar, 0)
                End Using
            End Using
        Catch ex As Exception
            ' Any failure goes to EkException.ThrowException, so it is not mistaken for no match.
            EkException.ThrowException(ex)
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Checks if a group is part of a subscription product defined for the site.
    ''' </summary>
    ''' <param name="groupId">The Id of the group that will be checked. </param>
    Public Function IsGroupPartOfSubscriptionProduct(ByVal groupId As Int64) As Boolean

        ' Returns True when the first subscriptionId found for the group, as either member group
        ' or author group, reads as a number greater than 0. A single parameter serves both
        ' @groupId references in the filter.
        Dim result As Boolean = False

        Try
            Using connection As DbConnection = Me.GetDBConnection()
                Using dbCommand As DbCommand = GetDBCommand(connection, "Select subscriptionId FROM catalog_entry_member_subscription_tbl WHERE (membergroup_id = @groupId OR authorgroup_id = @groupId)")
                    dbCommand.CommandType = CommandType.Text
                    dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("groupId", groupId, DbType.Int64, 8))
                    connection.Open()

                    ' ExecuteScalar reads only the first row, so the query needs no count or
                    ' ordering of its matches.
                    Dim result_object As Object = dbCommand.ExecuteScalar

                    result = EkFunctions.ReadDbLongNumber(result_object, 0) > 0
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return result

    End Function

    Public Sub PersistBasket(ByVal userId As Int64, ByVal shopperId As String)
        ' Runs ecom_PersistUserBasket with the user ID and the shopper ID, the shopper ID declared
        ' as a string of size 50. No result is read.
        Try
            Using connection As DbConnection = Me.GetDBConnection()
                Using dbCommand As DbCommand = GetDBCommand(connection, "ecom_PersistUserBasket")
                    dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("userId", userId, DbType.Int64, 8))
                    dbCommand.Parameters.Add(SqlDbParameter.SqlInParameter("shopperId", shopperId, DbType.String, 50))
                    connection.Open()
                    dbCommand.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

#End Region

#Region "User Groups"

    Public Function GetUserGroupList(ByVal criteria As Criteria(Of UserGroupProperty)) As List(Of UserGroupData)
        ' Supplies the standard column map and the name "UserGroupList" to the private overload.
        ' That overload fills both the returned list and criteria.PagingInfo.TotalRecords.
        Dim columnMap = Me.GetUserGroupColumnMap()
        GetUserGroupList = GetUserGroupList(criteria, "UserGroupList", columnMap)
    End Function

    Private Function GetUserGroupList(ByVal criteria As Criteria(Of UserGroupProperty), ByVal tableName As String, ByVal columnMap As Dictionary(Of UserGroupProperty, String)) As List(Of UserGroupData)
        ' criteria.PopulateCommand builds the command from the column map and table name. The
        ' reader then expects two result sets: first the group rows, then a single row whose first
        ' column is the total record count used for paging.
        Try
            Dim returnList As New List(Of UserGroupData)

            Using connection As DbConnection = Me.GetDBConnection()
                Using dbCommand As DbCommand = GetDBCommand(connection, "")
                    criteria.PopulateCommand(dbCommand, columnMap, tableName)

                    connection.Open()

                    ' CommandBehavior.CloseConnection closes the connection when the reader is
                    ' disposed, on top of the outer Using.
                    Using dr As DbDataReader = dbCommand.ExecuteReader(CommandBehavior.CloseConnection)
                        While dr.Read()
                            Dim groupData As UserGroupData = New UserGroupData()
                            Dim nameString As String = EkFunctions.ReadDbString(dr("usergroup_name"))
                            Dim domainString As String = EkFunctions.ReadDbString(dr("usergroup_domain"))
                            groupData.Id = EkFunctions.ReadDbLong(dr("usergroup_id"))
                            groupData.GroupName = nameString
                            groupData.Id = CLng(dr("usergroup_id"))
                            groupData.GroupDomain = domainString
                            groupData.GroupPath = EkFunctions.ReadDbString(dr("usergroup_path"))
                            groupData.IsMemberShipGroup = Convert.ToBoolean(dr("IsMembershipGroup"))
                            ' Joins name and domain with "@" when a domain is present, so name
                            ' "Editors" and domain "corp" give "Editors@corp". With an empty
                            ' domain the display name is just the name.
                            If domainString <> "" Then
                                groupData.GroupDisplayName = nameString & "@" & domainString
                            Else
                                groupData.GroupDisplayName = nameString
                            End If
                            returnList.Add(groupData)
                        End While
                        ' The total is read only after every row has been consumed. Callers get it
                        ' from criteria.PagingInfo once this returns, because the function result
                        ' holds only the rows.
                        dr.NextResult()
                        dr.Read()
                        criteria.PagingInfo.TotalRecords = dr.GetInt32(0)
                    End Using
                End Using
            End Using

            Return returnList
        Catch ex As Exception
            ' The exception is logged and then rethrown with Throw, which keeps its original stack
            ' trace, unlike the methods here that pass errors to EkException.ThrowException.
            Jallavik.Cms.EkException.LogException(ex)
            Throw
        End Try
    End Function

    Public Function GetUserGroupColumnMap() As Dictionary(Of UserGroupProperty, String)
        ' Maps each UserGroupProperty to a column name for criteria.PopulateCommand. The reader in
        ' GetUserGroupList reads columns by literal names, so renaming a column here does not
        ' change what the reader expects. A new dictionary is built on each call, so a caller may
        ' change its copy freely.
        Return New Dictionary(Of UserGroupProperty, String)() From {
            {UserGroupProperty.Id, "usergroup_id"},
            {UserGroupProperty.Name, "usergroup_name"},
            {UserGroupProperty.CommunityGroupId, "community_group_id"},
            {UserGroupProperty.UserId, "user_id"},
            {UserGroupProperty.Path, "usergroup_path"},
            {UserGroupProperty.Domain, "usergroup_domain"},
            {UserGroupProperty.MembershipGroup, "membership_group"},
            {UserGroupProperty.IsMembershipGroup, "IsMembershipGroup"}
        }
    End Function

#End Region

#Region "Logging"

    ''' <summary>
    ''' Returns the user information used for logging user based activities.
    ''' </summary>
    ''' <returns>
    ''' A Dictionary consisting of the user information.
    ''' </returns>
    Private Function GetLogProperties() As Dictionary(Of String, Object)
        ' Builds a new dictionary from the current request on each call, with the user ID under
        ' "UserId" and the remote IP under "IPAddress".
        Return New Dictionary(Of String, Object) From {
            {"UserId", m_RequestInfo.UserId},
            {"IPAddress", m_RequestInfo.RemoteIP}
        }
    End Function

#End Region

    Public Function ConvertUserdataToCol(ByVal data As UserData) As Collection

        ' Flattens UserData into a VB Collection keyed by strings. Preferences and custom
        ' properties sit in nested Collections under "Preferences" and "UserCustomProperty".
        Dim userContent As Collection = New Collection
        Dim preference As Collection = New Collection
        Dim count As Integer = 0
        Dim IntTemp As Integer

        Try

            'user members
            userContent.Add(data.Email, "EmailAddr1")
            ' Collection keys must be unique and match without regard to case, so adding a second
            ' item under an existing key throws and the whole result becomes Nothing.
            userContent.Add(data.Username, "UserName")
            userContent.Add(data.Domain, "Domain")
            userContent.Add(data.Password, "Password")
            userContent.Add(data.EditorOption, "EditorOptions")
            userContent.Add(data.FirstName, "FirstName")
            userContent.Add(data.LastName, "LastName")
            userContent.Add(data.LoginAttempts, "LoginAttempts")
            userContent.Add(data.DisplayName, "DisplayName")
            userContent.Add(data.AcceptedTerms, "AcceptedTerms")
            userContent.Add(data.Avatar, "Avatar")
            userContent.Add(data.LanguageId, "Language")
            userContent.Add(data.IsDisableMessage, "DisableMsg")
            ' IsMemberShip is stored after EkFunctions.ConvertToInt, while the other members are
            ' stored as they are.
            userContent.Add(EkFunctions.ConvertToInt(data.IsMemberShip), "MemberShipUser")
            userContent.Add(data.Address, "Address")
            userContent.Add(data.Rank, "Rank")
            userContent.Add(data.Latitude, "Latitude")
            userContent.Add(data.Longitude, "Longitude")
            userContent.Add(data.AuthenticationTypeId, "AuthenticationTypeId")
            userContent.Add(data.AuthenticationUserId, "AuthenticationUserId")

            'Preferences
            If data.UserPreference IsNot Nothing Then
                ' Each text preference is added only when IsValueNullOrEmpty reports a value.
                ' Consumers should treat a missing key as unset rather than expect an empty entry.
                If Not data.UserPreference.DisplayBorders.IsValueNullOrEmpty Then
                    preference.Add(data.UserPreference.DisplayBorders, "dispborders")
                End If
                If Not data.UserPreference.DisplayTitleText.IsValueNullOrEmpty Then
                    preference.Add(data.UserPreference.DisplayTitleText, "disptitletext")
                End If
                If Not data.UserPreference.FolderId.IsValueNullOrEmpty Then
                    preference.Add(data.UserPreference.FolderId, "folderid")
                End If
                If Not data.UserPreference.FolderPath.IsValueNullOrEmpty Then
                    preference.Add(data.UserPreference.FolderPath, "folderpath")
                End If
                IntTemp = data.UserPreference.Height
                If Not IntTemp.ToString().IsValueNullOrEmpty Then
                    preference.Add(data.UserPreference.Height, "height")
                End If
                IntTemp = data.UserPreference.Width
                If Not IntTemp.ToString().IsValueNullOrEmpty Then
                    preference.Add(data.UserPreference.Width, "width")
                End If
                IntTemp = data.UserPreference.PageSize
                If Not IntTemp.ToString().IsValueNullOrEmpty Then
                    preference.Add(data.UserPreference.PageSize, "pagesize")
                End If
                If Not data.UserPreference.Template.IsValueNullOrEmpty Then
                    preference.Add(data.UserPreference.Template, "template")
                End If
                ' ForceSetting is added only when it is True, so a False setting leaves the
                ' "forcesetting" key absent.
                If Not data.UserPreference.ForceSetting.Equals(False) Then
                    preference.Add(data.UserPreference.ForceSetting, "forcesetting")
                End If
                ' The "Preferences" key exists only when UserPreference is not Nothing. The
                ' "UserCustomProperty" key likewise exists only when there is at least one custom
                ' property.
                userContent.Add(preference, "Preferences")
            End If

            'Custom Properties
            If data.CustomProperties IsNot Nothing AndAlso data.CustomProperties.Count > 0 Then

                Dim customProperty As Collection = New Collection
                Dim x As Integer

                For count = 0 To data.CustomProperties.Count - 1
                    ' Each custom property becomes one or more Collections holding Id, type,
                    ' Language, value and DataID. Multi-select values give one Collection per
                    ' selected item, and every other type gives exactly one with DataID 1.
                    If data.CustomProperties(count).ValueType = EkEnumeration.CustomAttributeValueTypes.MultiSelect Then

                        If data.CustomProperties(count).Value.GetType().IsArray = True Then

                            ' For an array value, DataID is the item's 1-based position, so a
                            ' three-element array yields DataIDs 1, 2 and 3.
                            For x = 0 To data.CustomProperties(count).Value.Length - 1
                                Dim multiSelectCustomProperty As Collection = New Collection

                                multiSelectCustomProperty.Add(data.CustomProperties(count).Id, "Id")
                                multiSelectCustomProperty.Add(EkEnumeration.CustomAttributeValueTypes.MultiSelect, "type")
                                multiSelectCustomProperty.Add(data.CustomProperties(count).Language, "Language")
                                multiSelectCustomProperty.Add(data.CustomProperties(count).Value(x), "value")
                                multiSelectCustomProperty.Add(x + 1, "DataID")
                                customProperty.Add(multiSelectCustomProperty)
                            Next
                        Else
                            Dim mSelectData As String()
                            ' A non-array multi-select value is treated as a comma-separated
                            ' string, and only its numeric pieces are kept. DataID comes from the
                            ' piece's position, so "4,x,9" yields value "4" with DataID 1 and
                            ' value "9" with DataID 3.
                            mSelectData = Split(CStr(data.CustomProperties(count).Value), ",")
                            Dim z As Integer
                            For z = 0 To mSelectData.Length - 1
                                If EkFunctions.IsNumeric(mSelectData(z)) Then
                                    Dim multiSelectCustomProperty As Collection = New Collection
                                    multiSelectCustomProperty.Add(data.CustomProperties(count).Id, "Id")
                                    multiSelectCustomProperty.Add(EkEnumeration.CustomAttributeValueTypes.MultiSelect, "type")
                                    multiSelectCustomProperty.Add(data.CustomProperties(count).Language, "Language")
                                    multiSelectCustomProperty.Add(mSelectData(z), "value")
                                    multiSelectCustomProperty.Add(z + 1, "DataID")
                                    customProperty.Add(multiSelectCustomProperty)
                                End If
                            Next
                        End If

                    Else
                        Dim singleCustomProperty As Collection = New Collection
                        singleCustomProperty.Add(data.CustomProperties(count).Id, "Id")
                        singleCustomProperty.Add(data.CustomProperties(count).ValueType, "type")
                        singleCustomProperty.Add(data.CustomProperties(count).Language, "Language")
                        ' A value that parses and fits SqlDateTime is written in the "u" pattern,
                        ' yyyy-MM-dd HH:mm:ssZ. A value that does not parse, or that falls outside
                        ' the SqlDateTime range, becomes an empty string.
                        If (data.CustomProperties(count).ValueType = EkEnumeration.CustomAttributeValueTypes.DateField) Then
                            ' Try to convert string value to a sql supported datetime format
                            Dim valueString As String = String.Empty
                            ' first convert the value to string then check if it is a valid datetime
                            ' then convert the date to sql server datetime format by converting value to string using 'u' format
                            valueString = data.CustomProperties(count).Value.ToString()
                            If Not String.IsNullOrEmpty(valueString) Then
                                Dim valueDate As Date = Date.MinValue
                                If Date.TryParse(valueString, valueDate) Then
                                    Try
                                        ' The SqlDateTime is built only as a range check. Its
                                        ' constructor throws for dates outside the SQL Server
                                        ' datetime range, such as Date.MinValue, and the catch
                                        ' turns that into an empty value.
                                        Dim sqlDateValue As SqlDateTime = New SqlDateTime(valueDate)
                                        valueString = valueDate.ToString("u")
                                    Catch ex As Exception
                                        valueString = String.Empty
                                    End Try
                                Else
                                    valueString = String.Empty
                                End If
                            End If
                            singleCustomProperty.Add(valueString, "value")
                        Else
                            singleCustomProperty.Add(data.CustomProperties(count).Value, "value")
                        End If
                        singleCustomProperty.Add(1, "DataID")
                        customProperty.Add(singleCustomProperty)
                    End If
                Next
                ' The property Collections are added without keys, so they are read by position or
                ' enumeration. They follow the order of data.CustomProperties, with each
                ' property's multi-select items kept together.
                userContent.Add(customProperty, "UserCustomProperty")

            End If

        Catch ex As Exception
            ' Any failure, including one inside a nested Collection, discards the whole result, so
            ' callers must check for Nothing.
            userContent = Nothing
        End Try

        Return userContent

    End Function

End Class
