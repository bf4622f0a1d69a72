' Reads users, user groups and directory-domain records from the CMS database and maps each row
' into UserData, UserGroupData, ADDomain or Collection objects, and can also delete all stored
' domains. GetAllUsers uses the provider-neutral Provider and shared Command members inherited
' from EkDataAccess and adds an extra output for Oracle. The other methods open their own
' SqlConnection and SqlCommand inside Using blocks. Paged methods report their totals back through
' ByRef arguments. Most failures are passed to EkException.ThrowException; ExecSqlReturnUserData
' is the exception and discards them.
Option Explicit On
Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Text
Imports System.Web
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Instrumentation

Partial Public Class EkUserRW
    Inherits EkDataAccess

#Region "Get All Users"

    ''' <summary>
    ''' Runs cms_LoadUsers with the filter, sort and paging values in userRequest and returns one
    ''' UserData per row, in the order the procedure returns them. userRequest is ByRef so that
    ''' RecordsAffected, the procedure's total row count, can be written back to the caller after
    ''' the rows have been read.
    ''' </summary>
    Public Function GetAllUsers(ByRef userRequest As Jallavik.Cms.UserRequestData) As Jallavik.Cms.UserData()
        Dim cusers As New List(Of Jallavik.Cms.UserData)()

        Dim sql As String = "cms_LoadUsers"
        Dim conn As DbConnection = Nothing
        Try
            conn = Me.Provider.CreateConnection()
            conn.ConnectionString = m_RequestInfo.ConnectionString

            ' Command is an inherited instance member, not a local, so this method replaces
            ' whatever command the object held before and disposes it in the Finally block.
            Me.Command = Provider.CreateCommand()
            Me.Command.Connection = conn
            Me.Command.CommandText = sql
            Me.Command.CommandType = CommandType.StoredProcedure
            Me.Command.Parameters.Clear()

            Command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("TypeId", userRequest.Type, DbType.Int32, 4))
            Command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("GroupId", userRequest.Group, DbType.Int64, 8))
            Command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("Flag", userRequest.RequiredFlag, DbType.Int32, 4))
            Command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("OrderBy", userRequest.OrderBy, DbType.String, 30))
            Command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("SearchText", userRequest.SearchText, DbType.String, 2000))
            Command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("Direction", userRequest.OrderDirection, DbType.String, 30))
            Command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("PageSize", userRequest.PageSize, DbType.Int32, 4))
            Command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("CurrentPage", userRequest.CurrentPage, DbType.Int32, 4))
            ' RecordsAffected is declared as an output here; its value cannot be read until the
            ' reader below is closed.
            Command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlOutParameter("RecordsAffected", userRequest.RecordsAffected, DbType.Int32, 4))

            ' On Oracle the rows come back through an extra cursor output parameter, so it is
            ' added only for that provider.
            If (m_RequestInfo.ProviderInvariantName = Common.EkEnumeration.Database.Oracle) Then
                Me.Command.Parameters.Add(Me.CreateCursorOutParameter("cur_out"))
            End If

            conn.Open()
            ' CloseConnection makes the connection close as soon as the reader is closed, so the
            ' explicit conn.Close below has nothing more to do.
            Using dataReader As DbDataReader = Me.Command.ExecuteReader(CommandBehavior.CloseConnection)
                While dataReader.Read()
                    Dim cuser As New Jallavik.Cms.UserData()
                    cuser.Id = Convert.ToInt64(dataReader("user_id"))
                    cuser.Username = Jallavik.Cms.Common.EkFunctions.ReadDbString(dataReader("user_name"))
                    cuser.Domain = Jallavik.Cms.Common.EkFunctions.ReadDbString(dataReader("user_domain"))
                    ' Username and domain are joined with "@" only when the domain is non-empty
                    ' and the username already contains "@"; otherwise the bare username is used.
                    If Not cuser.Domain = "" AndAlso cuser.Username.IndexOf("@") <> -1 Then
                        cuser.DisplayUserName = String.Concat(cuser.Username, "@", cuser.Domain)
                    Else
                        cuser.DisplayUserName = cuser.Username
                    End If
                    cuser.FirstName = Jallavik.Cms.Common.EkFunctions.ReadDbString(dataReader("first_name"))
                    cuser.LastName = Jallavik.Cms.Common.EkFunctions.ReadDbString(dataReader("last_name"))
                    cuser.EditorOption = Jallavik.Cms.Common.EkFunctions.ReadDbString(dataReader("editor_options"))
                    cuser.Email = Jallavik.Cms.Common.EkFunctions.ReadDbString(dataReader("email_address1"))
                    ' The integer flag becomes a Boolean by Convert.ToBoolean, so any nonzero
                    ' value reads as True.
                    Dim disable_msg_as_int As Integer = Jallavik.Cms.Common.EkFunctions.ReadDbWholeNumber(dataReader("disable_messaging"), 1)
                    cuser.IsDisableMessage = Convert.ToBoolean(disable_msg_as_int)
                    cuser.LanguageId = Convert.ToInt32(dataReader("language"))
                    cuser.LanguageName = Jallavik.Cms.Common.EkFunctions.ReadDbString(dataReader("language_name"))
                    cuser.IsMemberShip = Convert.ToBoolean(dataReader("membership_user"))
                    ' DateCreated is formatted with GetValidContentLanguage, while LastLoginDate
                    ' below uses the raw ContentLanguage; both use the user's time zone.
                    cuser.DateCreated = Jallavik.Cms.Common.EkFunctions.FormatDisplayDate(dataReader("date_created"), Me.GetValidContentLanguage(), m_RequestInfo.UserTimeZone)
                    cuser.LastLoginDate = Jallavik.Cms.Common.EkFunctions.FormatDisplayDate(dataReader("last_login_date"), m_RequestInfo.ContentLanguage, m_RequestInfo.UserTimeZone)
                    cuser.LoginAttempts = CType(Jallavik.Cms.Common.EkFunctions.ReadDbWholeNumber(dataReader("login_attempts")), Int16)
                    cuser.DisplayUserName = cuser.FirstName & " " & cuser.LastName
                    ' When display_name is NULL the display name falls back to DisplayUserName,
                    ' which by this point holds first and last name joined by a space, e.g. "Ann"
                    ' and "Lee" give "Ann Lee".
                    If IsDBNull(dataReader("display_name")) Then
                        cuser.DisplayName = cuser.DisplayUserName
                    Else
                        cuser.DisplayName = Jallavik.Cms.Common.EkFunctions.ReadDbString(dataReader("display_name"))
                    End If
                    ' A NULL accepted_terms is read as False instead of being cast, because
                    ' casting DBNull to Boolean would throw.
                    If (Not IsDBNull(dataReader("accepted_terms"))) Then
                        cuser.AcceptedTerms = CType(dataReader("accepted_terms"), Boolean)
                    Else
                        cuser.AcceptedTerms = False
                    End If
                    cuser.Avatar = Jallavik.Cms.Common.EkFunctions.ReadDbString(dataReader("avatar"))
                    cuser.LastPasswordChangeDate = Jallavik.Cms.Common.EkFunctions.ReadDbDate(dataReader("last_password_change"))
                    cusers.Add(cuser)
                End While
                dataReader.Close()
            End Using
            conn.Close()
            ' Output parameters are only filled in after the data reader is closed, which is why
            ' RecordsAffected is read here rather than inside the loop.
            userRequest.RecordsAffected = CInt(Me.Command.Parameters("RecordsAffected").Value)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            Me.Command.Dispose()
            If conn IsNot Nothing Then conn.Dispose()
        End Try
        Return (cusers.ToArray)
    End Function
#End Region

#Region "Get All FQDN"

    ''' <summary>
    ''' Returns every non-deleted user as prefix, user name, separator and domain joined into one
    ''' lower-cased string, sorted by user name and then domain. For example a prefix of "" and a
    ''' separator of "@" turn user "Ann" in domain "Corp" into "ann@corp".
    ''' </summary>
    Public Function GetAllFQDN(ByVal sAppend As String, ByVal sConn As String) As String()
        Dim lReturn As String() = Nothing
        Dim alFQDN As New ArrayList
        Dim sFQDN As String = ""
        Dim sSQL As New StringBuilder
        Dim iDeleted As Integer = 0
        ' The SQL concatenation operator depends on the provider: "+" by default and "||" for
        ' Oracle.
        Dim sConcat As String = "+"
        Try
            ' Starts as a zero-length array, so a query with no matching rows returns an empty
            ' array rather than Nothing.
            lReturn = CType(Array.CreateInstance(GetType(String), 0), String())
            sSQL.Append("SELECT ")
            If (m_RequestInfo.ProviderInvariantName = Common.EkEnumeration.Database.Oracle) Then
                sConcat = "||"
            End If
            ' The prefix and separator go in as parameters, not as text, so their contents are
            ' never parsed as SQL.
            sSQL.Append("@prefix ").Append(sConcat).Append(" user_name ").Append(sConcat).Append(" @separator ").Append(sConcat).Append(" user_domain AS fqdn ")
            sSQL.Append("FROM ")
            sSQL.Append("users ")
            sSQL.Append("WHERE ")
            sSQL.Append("users.user_deleted = @user_deleted ")
            sSQL.Append("ORDER BY ")
            sSQL.Append("user_name ASC, user_domain ASC ")
            Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand(sSQL.ToString(), conn)
                    cmd.CommandType = CommandType.Text
                    ' Nothing becomes an empty string because NULL in a concatenation would make
                    ' the whole fqdn value NULL.
                    cmd.Parameters.Add("@prefix", SqlDbType.NVarChar).Value = If(sAppend, "")
                    cmd.Parameters.Add("@separator", SqlDbType.NVarChar).Value = If(sConn, "")
                    ' iDeleted is always 0 here, so only rows with user_deleted = 0 are returned.
                    cmd.Parameters.Add("@user_deleted", SqlDbType.Int).Value = iDeleted
                    conn.Open()
                    Using reader As SqlDataReader = cmd.ExecuteReader()
                        While reader.Read()
                            sFQDN = Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("fqdn")).ToLowerInvariant()
                            alFQDN.Add(sFQDN)
                        End While
                        If alFQDN.Count > 0 Then
                            lReturn = DirectCast(alFQDN.ToArray(GetType(String)), String())
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return lReturn
    End Function

#End Region

#Region "GetAllUserGroups"
    ''' <summary>
    ''' Returns all groups of the given type without paging by handing a PagingInfo built with 0 to
    ''' the paged overload.
    ''' </summary>
    Public Function GetAllUserGroups(ByVal GrpType As Common.EkEnumeration.UserTypes, ByVal OrderBy As String) As UserGroupData()
        Dim paging As Jallavik.Cms.PagingInfo = New Jallavik.Cms.PagingInfo(0)
        Return (Me.GetAllUserGroups(GrpType, OrderBy, paging))
    End Function

    ''' <summary>
    ''' Runs cms_GetAllUserGroups for membership groups, CMS groups or both, and fills
    ''' paging.TotalRecords and paging.TotalPages on the ByRef argument. Returns Nothing, not an
    ''' empty array, when no rows come back.
    ''' </summary>
    Public Function GetAllUserGroups(ByVal GrpType As Common.EkEnumeration.UserTypes, ByVal OrderBy As String, ByRef paging As Jallavik.Cms.PagingInfo) As UserGroupData()
        Dim retList() As Jallavik.Cms.UserGroupData = Nothing
        Dim sDomain As String = ""
        Dim sName As String = ""
        ' -1 is sent for any type other than Membership or CmsUser, and the procedure then returns
        ' groups of both kinds.
        Dim iUserGroup As Integer = -1
        Dim iStartRow As Integer = 0
        ' With no positive RecordsPerPage the row window 0 to 999999999 is sent, which in effect
        ' requests every row.
        Dim iEndRow As Integer = 999999999
        Try

            Select Case GrpType
                Case Common.EkEnumeration.UserTypes.Membership
                    iUserGroup = 0
                Case Common.EkEnumeration.UserTypes.CmsUser
                    iUserGroup = 1
                Case Else
                    'the stored procedures handle the all case - where iUserGroup = -1
            End Select
            If (paging.RecordsPerPage > 0) Then
                iStartRow = paging.StartRow
                iEndRow = paging.EndRow
            End If
            Using conn As New SqlConnection(Me.m_RequestInfo.ConnectionString())
                Using cmd = New SqlCommand("cms_GetAllUserGroups", conn)
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.Parameters.Add("@membership_group", SqlDbType.Int).Value = iUserGroup
                    cmd.Parameters.Add("@startRow", SqlDbType.Int).Value = iStartRow
                    cmd.Parameters.Add("@endRow", SqlDbType.Int).Value = iEndRow
                    ' OrderBy is lower-cased before it is sent; a Nothing value throws here and
                    ' ends up in EkException.ThrowException.
                    cmd.Parameters.Add("@orderby", SqlDbType.NVarChar).Value = OrderBy.ToLowerInvariant()
                    cmd.Parameters.Add("@recordsaffected", SqlDbType.Int).Direction = ParameterDirection.Output
                    conn.Open()
                    Dim i As Integer = 0
                    Using sdr As SqlDataReader = cmd.ExecuteReader()
                        Do While sdr.Read
                            ' The array grows by one element per row, so each row copies the whole
                            ' array; retList stays Nothing if the reader has no rows.
                            ReDim Preserve retList(i)
                            retList(i) = New Jallavik.Cms.UserGroupData()
                            sName = Jallavik.Cms.Common.EkFunctions.ReadDbString(sdr("usergroup_name"))
                            retList(i).GroupName = sName
                            retList(i).Id = CType(sdr("usergroup_id"), Long)
                            sDomain = Jallavik.Cms.Common.EkFunctions.ReadDbString(sdr("usergroup_domain"))
                            retList(i).GroupDomain = sDomain
                            retList(i).GroupPath = Jallavik.Cms.Common.EkFunctions.ReadDbString(sdr("usergroup_path"))
                            retList(i).IsMemberShipGroup = Convert.ToBoolean(sdr("membership_group"))
                            ' The display name gets "@domain" only when a domain is stored, e.g.
                            ' "Editors" in "Corp" gives "Editors@Corp", and "Editors" with no
                            ' domain stays "Editors".
                            If Not sDomain = "" Then
                                retList(i).GroupDisplayName = sName & "@" & sDomain
                            Else
                                retList(i).GroupDisplayName = sName
                            End If
                            retList(i).UserCount = CType(sdr("totalusers"), Integer)
                            i = (i + 1)
                        Loop
                    End Using
                    ' The output count is read after the reader's Using block ends, because
                    ' SqlClient fills output parameters only once the reader is closed.
                    paging.TotalRecords = CType(Jallavik.Cms.Common.EkFunctions.ReadDbLong(cmd.Parameters.Item("@recordsaffected").Value), Integer)
                End Using
            End Using
            If (paging.RecordsPerPage > 0) AndAlso (paging.TotalRecords > 0) Then
                ' Adding 0.999999999 before Fix rounds up: 25 records at 10 per page give 2.5 plus
                ' 0.999999999, truncated to 3 pages, while 20 records give 2.999999999, truncated
                ' to 2.
                paging.TotalPages = CInt(Fix((CType(paging.TotalRecords, Double) / CType(paging.RecordsPerPage, Double)) + 0.999999999))
            Else
                ' One page is reported both when paging is off and when there are no records.
                paging.TotalPages = 1
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return retList
    End Function
#End Region

    ''' <summary>
    ''' Runs the caller's SQL through ExecSQLReturnDR and maps each row to a UserData. The result
    ''' set must have every column named below. Fewer fields are filled than in GetAllUsers: no
    ''' domain, language name, login data or display-user-name.
    ''' </summary>
    Public Function ExecSqlReturnUserData(ByVal sql As String) As UserData()
        Dim cusers As New List(Of Jallavik.Cms.UserData)()
        Try
            Using dataR As DbDataReader = Me.ExecSQLReturnDR(sql)
                While dataR.Read()
                    Dim cuser As New Jallavik.Cms.UserData()
                    cuser.Id = Convert.ToInt64(dataR("user_id"))
                    cuser.Username = Jallavik.Cms.Common.EkFunctions.ReadDbString(dataR("user_name"))
                    cuser.FirstName = Jallavik.Cms.Common.EkFunctions.ReadDbString(dataR("first_name"))
                    cuser.LastName = Jallavik.Cms.Common.EkFunctions.ReadDbString(dataR("last_name"))
                    cuser.EditorOption = Jallavik.Cms.Common.EkFunctions.ReadDbString(dataR("editor_options"))
                    cuser.Email = Jallavik.Cms.Common.EkFunctions.ReadDbString(dataR("email_address1"))
                    cuser.IsDisableMessage = Convert.ToBoolean(dataR("disable_messaging"))
                    cuser.LanguageId = Convert.ToInt32(dataR("language"))
                    cuser.IsMemberShip = Convert.ToBoolean(dataR("membership_user"))
                    cuser.DateCreated = Jallavik.Cms.Common.EkFunctions.FormatDisplayDate(dataR("date_created"), Me.GetValidContentLanguage(), m_RequestInfo.UserTimeZone)
                    cuser.LastLoginDate = Jallavik.Cms.Common.EkFunctions.FormatDisplayDate(dataR("last_login_date"), Me.GetValidContentLanguage(), m_RequestInfo.UserTimeZone)
                    cuser.DisplayName = Jallavik.Cms.Common.EkFunctions.ReadDbString(dataR("display_name"))
                    ' AcceptedTerms is True only when the stored number is exactly 1.
                    cuser.AcceptedTerms = IIf(Jallavik.Cms.Common.EkFunctions.ReadDbWholeNumber(dataR("accepted_terms")) = 1, True, False)
                    cuser.Avatar = Jallavik.Cms.Common.EkFunctions.ReadDbString(dataR("avatar"))
                    cusers.Add(cuser)
                End While
                dataR.Close()
            End Using
        Catch ex As Exception

        End Try
        Return cusers.ToArray
    End Function

#Region "GetDomains SDS"
    ''' <summary>
    ''' Returns a Collection of domains, each itself a Collection keyed by names such as "DomainID"
    ''' and "NetBios". The outer collection is keyed by the domain id. An ID of 0 or less returns
    ''' every row of ad_domain_tbl, and a positive ID returns at most that one.
    ''' </summary>
    Public Function GetDomains(ByVal ID As Long) As Collection
        Dim oDomain As Collection
        Dim oDomains As New Collection
        Dim lDomainID As Long = 0
        Dim sSQL As New StringBuilder

        Try
            sSQL.Append("SELECT ")
            sSQL.Append("ad_domain_tbl_id, domain_short_name, domain_path, domain_dns, netbios, username, password, server_ip ")
            sSQL.Append("FROM ")
            sSQL.Append("ad_domain_tbl ")
            ' The WHERE clause and its parameter are both added only when ID is positive, so the
            ' text and the parameter list always match.
            If ID > 0 Then
                sSQL.Append("WHERE ad_domain_tbl_id = @ad_domain_tbl_id ")
            End If
            Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand(sSQL.ToString(), conn)
                    cmd.CommandType = CommandType.Text
                    If ID > 0 Then
                        cmd.Parameters.Add("@ad_domain_tbl_id", SqlDbType.BigInt).Value = ID
                    End If
                    conn.Open()
                    Using reader As SqlDataReader = cmd.ExecuteReader()
                        While reader.Read()
                            oDomain = New Collection
                            ' The id is read as a string and then converted with CType, so a
                            ' non-numeric value throws and is passed to
                            ' EkException.ThrowException.
                            lDomainID = CType(Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("ad_domain_tbl_id")), Long)
                            oDomain.Add(lDomainID, "DomainID", Nothing, Nothing)
                            oDomain.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("domain_short_name")), "DomainShortName", Nothing, Nothing)
                            oDomain.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("domain_path")), "DomainPath", Nothing, Nothing)
                            oDomain.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("domain_dns")), "Domain", Nothing, Nothing)
                            oDomain.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("netbios")), "NetBios", Nothing, Nothing)
                            oDomain.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("username")), "UserName", Nothing, Nothing)
                            oDomain.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("password")), "Password", Nothing, Nothing)
                            oDomain.Add(Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("server_ip")), "Server_IP", Nothing, Nothing)
                            ' Collection keys are strings, so the Long id is used in its string
                            ' form; an id that appears twice would make Add throw.
                            oDomains.Add(oDomain, lDomainID, Nothing, Nothing)
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            oDomain = Nothing
        End Try
        Return oDomains
    End Function
#End Region

#Region "GetADDomains SDS"
    ''' <summary>
    ''' Looks up the single domain row whose domain_dns matches the argument. It returns a new
    ''' ADDomain either way, and Exists stays at its default unless a row was found.
    ''' </summary>
    Public Function GetADDomain(ByVal domainDNS As String) As ADDomain
        Dim oDomain As New ADDomain
        Dim sSQL As New StringBuilder

        Try
            sSQL.Append("SELECT ")
            sSQL.Append("ad_domain_tbl_id, domain_short_name, domain_path, domain_dns, netbios, username, password, server_ip ")
            sSQL.Append("FROM ")
            sSQL.Append("ad_domain_tbl ")
            sSQL.Append("WHERE domain_dns = @domain_dns ")
            Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand(sSQL.ToString(), conn)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.Add("@domain_dns", SqlDbType.NVarChar).Value = Jallavik.Cms.Common.EkFunctions.GetDbString(domainDNS, -1, False)
                    conn.Open()
                    Using reader As SqlDataReader = cmd.ExecuteReader()
                        ' Only the first matching row is read; any further rows with the same DNS
                        ' name are ignored.
                        If reader.Read() Then
                            oDomain.Exists = True
                            oDomain.ID = Jallavik.Cms.Common.EkFunctions.ReadDbLongNumber(Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("ad_domain_tbl_id")), 0)
                            oDomain.DomainShortName = Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("domain_short_name"))
                            oDomain.DomainPath = Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("domain_path"))
                            oDomain.DomainDNS = Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("domain_dns"))
                            oDomain.NetBIOS = Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("netbios"))
                            oDomain.Username = Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("username"))
                            ' The stored password is passed through EncodeString with False before
                            ' it is assigned, so the object does not hold the raw column text.
                            oDomain.Password = Jallavik.Cms.Common.EkFunctions.EncodeString(False, Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("password")))
                            oDomain.ServerIP = Jallavik.Cms.Common.EkFunctions.ReadDbString(reader("server_ip"))
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return oDomain
    End Function
#End Region

#Region "RemoveDomains SDS"
    ''' <summary>
    ''' Deletes every row of ad_domain_tbl with no filter; failures are passed to
    ''' EkException.ThrowException.
    ''' </summary>
    Public Sub RemoveDomains()
        Dim sSQL As New StringBuilder

        Try
            sSQL.Append("DELETE FROM ad_domain_tbl")
            Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand(sSQL.ToString(), conn)
                    cmd.CommandType = CommandType.Text
                    conn.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
#End Region

End Class
