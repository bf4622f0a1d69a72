' Reads and writes site-wide CMS settings and related lookups in a SQL Server database. It covers
' user and group identity; item, task and cache permissions; asset type metadata; site variables
' with license state; module licenses; multi-site folder and domain lists; sync conflicts and sync
' logs; and workflow type names. Most methods open their own connection per call and map reader
' rows into Hashtables, lists or data objects under fixed string keys. Reads are cached at three
' levels: per request (identities, asset info), in the application cache (site lists, site ids),
' and in a Shared site-variables Hashtable that the settings and module-license writers clear.
' GetSiteVariables calls CanPublishPdfSupported, which goes through GetAssetMgtInfo, and it also
' calls GetModuleLicenses. Writes to settings and module licenses reset the license manager in a
' Finally block, so license state is reloaded even when the write fails.
#Region "Imports"

Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Linq
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.SessionState
Imports System.Xml


Imports Microsoft.VisualBasic

Imports Jallavik.Cms.Common
Imports Jallavik.Cms.License

#End Region

''' <summary>
''' Builds on EkDataAccess. From the base class it uses Provider, the instance Command, IsStaging,
''' GetSiteId, GetTableMaxID, GetInitializedDBCommand and ExecSQLReturnValue. Each instance is bound
''' to the EkRequestInformation passed to its constructor.
''' </summary>
Public Class EkSiteRW : Inherits EkDataAccess

#Region "members"
    ''' <summary>
    ''' Request context for every call. It supplies the connection string, the request-cache switch,
    ''' the fallback content language and the host URL, and it is what LicenseManager.Reset receives
    ''' after license-affecting writes.
    ''' </summary>
    Private m_RequestInfo As EkRequestInformation = Nothing
    ''' <summary>
    ''' SQL Server defaults: a nolock table hint and no null-function name. The constructor replaces
    ''' both when the provider is Oracle.
    ''' </summary>
    Private m_strTableHint As String = " with(nolock) "
    Private m_strNullFunction As String = ""
#End Region


#Region "constructor"
    ''' <summary>
    ''' The request info goes to the base class first and is then kept locally, because every data
    ''' method here reads its connection string from m_RequestInfo.
    ''' </summary>
    Public Sub New(ByVal RI As EkRequestInformation)
        MyBase.New(RI)
        m_RequestInfo = RI
        ' Only for the Oracle provider, the null function becomes NVL and the table hint is
        ' cleared, since Oracle does not accept the with(nolock) hint.
        If (m_RequestInfo.ProviderInvariantName = EkEnumeration.Database.Oracle) Then
            m_strNullFunction = "NVL"
            m_strTableHint = ""
        End If
    End Sub
#End Region

#Region "Members"
    ''' <summary>
    ''' Returns an unopened connection from the provider factory with the request's connection
    ''' string. The caller opens it and disposes it, which the methods below do through Using
    ''' blocks.
    ''' </summary>
    Protected Function GetDBConnection() As DbConnection
        Dim _Connection As DbConnection = Provider.CreateConnection()
        _Connection.ConnectionString = m_RequestInfo.ConnectionString
        Return (_Connection)
    End Function

    ''' <summary>
    ''' Creates a stored-procedure command bound to the given connection and also stores it in the
    ''' inherited Command member, so each call replaces what Me.Command points at. Callers that need
    ''' plain SQL change CommandType afterwards, as UpdatePaymentOptions and UpdateSiteCurrency do.
    ''' </summary>
    Protected Function GetDBCommand(ByVal connection As DbConnection, ByVal proc As String) As DbCommand
        Me.Command = Provider.CreateCommand()
        Me.Command.CommandType = CommandType.StoredProcedure
        Me.Command.CommandText = proc
        Me.Command.Connection = connection
        Me.Command.Parameters.Clear()
        Return (Me.Command)
    End Function

    ''' <summary>
    ''' Same as GetDBCommand but for ad hoc SQL text. It also replaces Me.Command, and clears any
    ''' parameters before returning.
    ''' </summary>
    Protected Function GetSqlDBCommand(ByVal connection As DbConnection, ByVal sql As String) As DbCommand
        Me.Command = Provider.CreateCommand()
        Me.Command.CommandType = CommandType.Text
        Me.Command.CommandText = sql
        Me.Command.Connection = connection
        Me.Command.Parameters.Clear()
        Return (Me.Command)
    End Function

#End Region

#Region "PUBLIC METHODS - DATA ACCESS"

    ''' <summary>
    ''' Loads one user's id, login number, membership flag and authentication token into a
    ''' Hashtable, using the per-request cache when it is enabled. An unknown user id gives an empty
    ''' Hashtable rather than Nothing.
    ''' </summary>
    Public Function GetUserIdentity(ByVal UserId As Long) As Hashtable
        Dim hashtable As Hashtable = Nothing
        Dim cacheKey As String = ""

        ' A cached table is returned only when it holds entries, so an empty cached result
        ' (unknown user) falls through and queries the database again.
        If (m_RequestInfo.EnableRequestCache) Then
            cacheKey = "GetUserIdentity" & UserId.ToString()
            Dim temp As Hashtable = Cache.RequestCache(Of Hashtable).Get(cacheKey, "EkSiteRW")
            If (Not (temp) Is Nothing AndAlso temp.Count > 0) Then
                Return temp
            End If
        End If

        ' The left join keeps users that have no authentication-state row; for them the ua columns
        ' come back as DBNull and are handled below.
        Using conn As New SqlConnection(m_RequestInfo.ConnectionString), command As New SqlCommand("select u.user_id, ua.login_identification, u.membership_user, ua.authentication_token, ua.authentication_token_expire from users u left join user_authentication_state_tbl ua on u.user_id = ua.user_id where u.user_id=@user_id", conn)
            command.CommandType = CommandType.Text
            command.Parameters.Add("@user_id", SqlDbType.BigInt).Value = UserId
            conn.Open()
            hashtable = New Hashtable()
            Using dataReader As SqlDataReader = command.ExecuteReader()
                If (dataReader.Read()) Then
                    hashtable.Add("UserID", dataReader("user_id"))
                    ' A user with no authentication-state row gets LoginNumber 0 instead of
                    ' DBNull.
                    If (IsDBNull(dataReader("login_identification")) = True) Then
                        hashtable.Add("LoginNumber", 0)
                    Else
                        hashtable.Add("LoginNumber", dataReader("login_identification"))
                    End If
                    hashtable.Add("MemberShipUser", dataReader("membership_user"))
                    ' The token is returned only while its expiry is later than the current UTC
                    ' time. For example, an expiry one minute in the past yields
                    ' AuthenticationToken = "" but still stores that expiry under
                    ' AuthenticationTokenExpire.
                    Dim expire As DateTime = EkFunctions.ReadDbDate(dataReader("authentication_token_expire"))
                    Dim token As String = String.Empty
                    If (expire > DateTime.UtcNow) Then
                        'not expired.
                        token = dataReader("authentication_token").ToString()
                    End If
                    hashtable.Add("AuthenticationToken", token)
                    hashtable.Add("AuthenticationTokenExpire", expire)
                End If
            End Using
        End Using

        ' cacheKey is non-empty only when caching was enabled at the top of the method, so the
        ' cache is written only for requests that also read it.
        If (cacheKey.Length > 0 AndAlso m_RequestInfo.EnableRequestCache) Then
            If (Not (hashtable) Is Nothing) Then
                Cache.RequestCache(Of Hashtable).Insert(cacheKey, "EkSiteRW", hashtable)
            Else
                Cache.RequestCache(Of Hashtable).Invalidate(cacheKey, "EkSiteRW")
            End If
        End If

        Return hashtable
    End Function

    ''' <summary>
    ''' Loads the groups a user belongs to. Each group becomes a small Hashtable under integer keys
    ''' 0..n-1, and two summary keys are added: IdList (group ids as strings) and InMembership.
    ''' </summary>
    Public Function GetGroupIdentity(ByVal UserId As Long) As Hashtable
        Dim hashtable As Hashtable = Nothing
        Dim element As Hashtable = Nothing
        Dim intIndex As Integer = 0
        Dim idList As New List(Of String)
        Dim InMembership As Boolean = False
        Dim cacheKey As String = ""

        If (m_RequestInfo.EnableRequestCache) Then
            cacheKey = "GetGroupIdentity" & UserId.ToString()
            Dim temp As Hashtable = Cache.RequestCache(Of Hashtable).Get(cacheKey, "EkSiteRW")
            If (Not (temp) Is Nothing AndAlso temp.Count > 0) Then
                Return temp
            End If
        End If

        ' The implicit join lists the user's groups in ascending usergroup_id order, so integer
        ' key 0 is the lowest group id.
        Using conn As New SqlConnection(m_RequestInfo.ConnectionString), command As New SqlCommand("SELECT usergroups.usergroup_id, usergroups.membership_group FROM usergroups, user_to_group_tbl WHERE user_to_group_tbl.user_id = @user_id AND usergroups.usergroup_id = user_to_group_tbl.usergroup_id ORDER BY usergroups.usergroup_id", conn)
            command.CommandType = CommandType.Text
            Dim tmp As SqlParameter = command.Parameters.Add("@user_id", SqlDbType.BigInt)
            tmp.Value = UserId
            conn.Open()

            Using dataReader As SqlDataReader = command.ExecuteReader()
                hashtable = New Hashtable()
                While (dataReader.Read())
                    element = New Hashtable()
                    Dim UserGroupID As Long = Convert.ToInt64(dataReader("usergroup_id"))
                    Dim MemberShipGroup As Integer = Convert.ToInt32(dataReader("membership_group"))
                    element.Add("UserGroupID", UserGroupID)
                    element.Add("MemberShipGroup", MemberShipGroup)
                    ' InMembership is overwritten on every row whose membership_group is 0 or 1,
                    ' so it ends with the value of the last such row (the highest group id). Other
                    ' values leave it unchanged, and a user with no groups gets False.
                    If (MemberShipGroup = 0) Then
                        InMembership = False
                    ElseIf (MemberShipGroup = 1) Then
                        InMembership = True
                    End If
                    ' Integer and string keys share one table. For groups 3 and 7 the result is
                    ' {0: group 3, 1: group 7, "IdList": ["3","7"], "InMembership": ...}, so
                    ' callers walking the integer keys must stop at the count of IdList, not at
                    ' hashtable.Count.
                    hashtable.Add(intIndex, element)
                    idList.Add(UserGroupID.ToString())
                    intIndex += 1
                End While
            End Using

            hashtable.Add("IdList", idList)
            hashtable.Add("InMembership", InMembership)
        End Using

        If (cacheKey.Length > 0 AndAlso m_RequestInfo.EnableRequestCache) Then
            If (Not (hashtable) Is Nothing) Then
                Cache.RequestCache(Of Hashtable).Insert(cacheKey, "EkSiteRW", hashtable)
            Else
                Cache.RequestCache(Of Hashtable).Invalidate(cacheKey, "EkSiteRW")
            End If
        End If

        Return hashtable
    End Function

    ''' <summary>
    ''' Returns permission rows for one item from cms_GetPermissions as a Hashtable of per-row
    ''' Hashtables under keys 0..n-1. A request type of "tasks" is instead answered by
    ''' GetTaskPermissions, which ignores the item id and language.
    ''' </summary>
    Public Function GetItemPermissions(ByVal UserId As Object, ByVal UserGroupIds As String, ByVal ItemId As Long, ByVal ItemLanguage As Integer, ByVal RequestType As String, Optional ByVal GetUserGroup As Boolean = False) As Hashtable
        Dim hashtable As Hashtable = Nothing
        Dim element As Hashtable = Nothing
        Dim intIndex As Integer = 0
        Dim userId64 As Long = 0

        ' TryParse leaves userId64 at 0 when UserId is not a whole number; that value is sent only
        ' when EkFunctions.IsNumeric accepts UserId.
        Long.TryParse(UserId.ToString, userId64)

        ' The request type is compared in lower case, so "Tasks" and "TASKS" also take the task
        ' branch.
        Select Case RequestType.ToLower
            Case "tasks"
                Return (GetTaskPermissions(UserId, UserGroupIds, GetUserGroup:=GetUserGroup))
            Case Else
                Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
                    Using command As New SqlCommand("cms_GetPermissions", conn)
                        command.CommandType = CommandType.StoredProcedure
                        command.Parameters.Add("@itemid", SqlDbType.BigInt).Value = ItemId
                        command.Parameters.Add("@requesttype", SqlDbType.NVarChar, 10).Value = RequestType.ToLowerInvariant()
                        ' Language is sent only for content: ItemLanguage 0 falls back to the
                        ' request's ContentLanguage (e.g. 0 with ContentLanguage 1033 sends 1033,
                        ' while 1036 is sent as is). Every other request type sends -1.
                        If RequestType.ToLower = "content" Then
                            If ItemLanguage = 0 Then
                                command.Parameters.Add("@itemlanguage", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                            Else
                                command.Parameters.Add("@itemlanguage", SqlDbType.Int).Value = ItemLanguage
                            End If
                        Else
                            command.Parameters.Add("@itemlanguage", SqlDbType.Int).Value = -1
                        End If
                        ' Asking the procedure to resolve the user's groups itself blanks
                        ' UserGroupIds, so the explicit @usergroupids parameter is left out below
                        ' and the procedure receives only the flag.
                        If (GetUserGroup) Then
                            UserGroupIds = ""
                            command.Parameters.Add("@getusergroup", SqlDbType.Bit).Value = True
                        Else
                            command.Parameters.Add("@getusergroup", SqlDbType.Bit).Value = False
                        End If
                        ' @usergroupids is added only for a non-empty list; an empty string leaves
                        ' the parameter out of the call entirely.
                        If (UserGroupIds.Length >= 1) Then
                            command.Parameters.Add("@usergroupids", SqlDbType.NVarChar, 500).Value = UserGroupIds
                        End If
                        ' A non-numeric UserId is sent as DBNull rather than 0, letting the
                        ' procedure tell "no user" apart from user id 0.
                        If (EkFunctions.IsNumeric(UserId)) Then
                            command.Parameters.Add("@userid", SqlDbType.BigInt).Value = userId64
                        Else
                            command.Parameters.Add("@userid", SqlDbType.BigInt).Value = DBNull.Value
                        End If
                        conn.Open()

                        ' Each row becomes one element under the next integer key. Ids are read as
                        ' strings through ReadDbString, while the privilege and inheritance
                        ' columns are stored exactly as the reader returns them.
                        Using reader As SqlDataReader = command.ExecuteReader()
                            hashtable = New Hashtable()
                            While (reader.Read())
                                element = New Hashtable()
                                element.Add("FolderId", EkFunctions.ReadDbString(reader("folder_id")))
                                element.Add("ContentId", EkFunctions.ReadDbString(reader("content_id")))
                                element.Add("UserID", EkFunctions.ReadDbString(reader("user_id")))
                                element.Add("UserGroupID", EkFunctions.ReadDbString(reader("usergroup_id")))
                                element.Add("ReadOnly", reader("read_only_pvlg"))
                                element.Add("Add", reader("add_pvlg"))
                                element.Add("Edit", reader("edit_pvlg"))
                                element.Add("Delete", reader("delete_pvlg"))
                                element.Add("Restore", reader("restore_pvlg"))
                                element.Add("PrivateContent", reader("private_content"))
                                element.Add("ReadOnlyLib", reader("lib_read_only"))
                                element.Add("AddToHyperlinkLib", reader("add_lib_hyper"))
                                element.Add("AddToImageLib", reader("add_lib_image"))
                                element.Add("AddToFileLib", reader("add_lib_file"))
                                element.Add("OverwriteLib", reader("extra1_pvlg"))
                                element.Add("AddFolders", reader("add_folders"))
                                element.Add("EditFolders", reader("edit_folders"))
                                element.Add("DeleteFolders", reader("delete_folders"))
                                element.Add("Collections", reader("navigation"))
                                element.Add("EditProperties", reader("edit_properties"))
                                element.Add("EditApprovals", reader("edit_approvals"))
                                element.Add("EditQlinks", reader("edit_qlinks"))
                                element.Add("Inherited", reader("inherit_permissions"))
                                element.Add("InheritedFrom", reader("inherit_permissions_from"))
                                element.Add("TransverseFolder", reader("transverse_folder"))
                                hashtable.Add(intIndex, element)
                                intIndex += 1
                            End While
                        End Using
                    End Using
                End Using
                Return hashtable
        End Select
    End Function

    ''' <summary>
    ''' Reads cms_GetTaskPermissions and maps each row to a one-entry Hashtable under keys 0..n-1.
    ''' permission_id 1, 2 and 3 give the keys CreateTask, RedirectTask and DestructTask.
    ''' </summary>
    Private Function GetTaskPermissions(ByVal userID As Object, ByVal UserGroupIds As String, Optional ByVal GetUserGroup As Boolean = False) As Hashtable
        Dim permissionsHashTable As Hashtable = New Hashtable()
        Dim tempUserData As Hashtable = New Hashtable()
        Dim userID64 As Long = 0

        ' userID64 stays 0 when parsing fails; it is sent only if IsNumeric accepts userID,
        ' otherwise @userid is DBNull.
        Long.TryParse(userID.ToString, userID64)

        Using conn As New SqlConnection(m_RequestInfo.ConnectionString), command As New SqlCommand("cms_GetTaskPermissions", conn)
            command.CommandType = CommandType.StoredProcedure
            ' Same group handling as GetItemPermissions: the procedure-side group lookup replaces
            ' any ids the caller passed.
            If (GetUserGroup) Then
                UserGroupIds = ""
                command.Parameters.Add("@getusergroup", SqlDbType.Bit).Value = True
            Else
                command.Parameters.Add("@getusergroup", SqlDbType.Bit).Value = False
            End If
            If (UserGroupIds.Length >= 1) Then
                command.Parameters.Add("@usergroupids", SqlDbType.NVarChar, 500).Value = UserGroupIds
            End If
            If (EkFunctions.IsNumeric(userID)) Then
                command.Parameters.Add("@userid", SqlDbType.BigInt).Value = userID64
            Else
                command.Parameters.Add("@userid", SqlDbType.BigInt).Value = DBNull.Value
            End If
            conn.Open()

            Using reader As SqlDataReader = command.ExecuteReader()
                Dim intonlyID As Integer = 0
                While (reader.Read())
                    ' allow_access is compared as trimmed text. Any value other than "-1" or "0"
                    ' grants the permission named by permission_id, "-1" denies it for the whole
                    ' group, and "0" adds nothing.
                    If ((Trim(reader("allow_access")) <> "-1") And (Trim(reader("allow_access")) <> "0")) Then
                        'user or usergroup

                        Select Case Trim(reader("permission_id"))
                            Case 1
                                tempUserData.Add("CreateTask", True)
                            Case 2
                                tempUserData.Add("RedirectTask", True)
                            Case 3
                                tempUserData.Add("DestructTask", True)
                        End Select

                    ElseIf Trim(reader("allow_access")) = "-1" Then

                        'entire usergroup deny
                        Select Case Trim(reader("permission_id"))
                            Case 1
                                tempUserData.Add("CreateTask", False)
                            Case 2
                                tempUserData.Add("RedirectTask", False)
                            Case 3
                                tempUserData.Add("DestructTask", False)
                        End Select

                    ElseIf Trim(reader("allow_access")) <> "0" Then

                        Select Case Trim(reader("permission_id"))
                            Case 1
                                tempUserData.Add("CreateTask", True)
                            Case 2
                                tempUserData.Add("RedirectTask", False)
                            Case 3
                                tempUserData.Add("DestructTask", False)
                        End Select

                    End If

                    ' Every row adds an entry, even one whose allow_access is "0" or whose
                    ' permission_id is not 1-3, so the integer keys count rows rather than grants.
                    ' Merging several rows for the same permission is left to the caller.
                    permissionsHashTable.Add(intonlyID, tempUserData)
                    intonlyID += 1
                    tempUserData = Nothing
                    ' A fresh table is needed per row because the previous one is now referenced
                    ' from permissionsHashTable.
                    tempUserData = New Hashtable()

                End While
            End Using
        End Using

        Return permissionsHashTable
    End Function

    ''' <summary>
    ''' Builds one Hashtable with three sections: PermissionsData (rows from cms_GetCachePermissions
    ''' under integer keys), FolderData (inheritance info for every folder, keyed by folder id
    ''' string) and ContentData (the same for every content item, filled only when
    ''' RetrieveContentData is True).
    ''' </summary>
    Public Function GetCachePermissions(ByVal UserId As Object, ByVal UserGroupIds As String, ByVal RetrieveContentData As Boolean, Optional ByVal GetUserGroup As Boolean = False) As Hashtable
        Dim hashtable As New Hashtable()
        Dim dataHash As Hashtable = Nothing
        Dim strSQL As String = ""
        Dim tempTable As Hashtable = Nothing
        Dim userId64 As Long = 0

        Long.TryParse(UserId.ToString, userId64)

        'Get permission data
        Using conn As New SqlConnection(m_RequestInfo.ConnectionString), command As New SqlCommand("cms_GetCachePermissions", conn)
            command.CommandType = CommandType.StoredProcedure
            ' User and group parameters follow the same rules as GetItemPermissions: the group
            ' flag blanks the id list, an empty list is omitted and a non-numeric user id becomes
            ' DBNull.
            If (GetUserGroup) Then
                UserGroupIds = ""
                command.Parameters.Add("@getusergroup", SqlDbType.Bit).Value = True
            Else
                command.Parameters.Add("@getusergroup", SqlDbType.Bit).Value = False
            End If
            If (UserGroupIds.Length >= 1) Then
                command.Parameters.Add("@usergroupids", SqlDbType.NVarChar, 500).Value = UserGroupIds
            End If
            If (EkFunctions.IsNumeric(UserId)) Then
                command.Parameters.Add("@userid", SqlDbType.BigInt).Value = userId64
            Else
                command.Parameters.Add("@userid", SqlDbType.BigInt).Value = DBNull.Value
            End If
            conn.Open()

            ' Permission rows are numbered from 0 in reader order; unlike GetItemPermissions these
            ' rows carry no PrivateContent or inheritance columns, which come from the folder and
            ' content sections instead.
            Dim intIndex As Integer = 0
            tempTable = New Hashtable()
            Using reader As SqlDataReader = command.ExecuteReader()
                While (reader.Read())
                    dataHash = New Hashtable()
                    dataHash.Add("FolderId", EkFunctions.ReadDbString(reader("folder_id")))
                    dataHash.Add("ContentId", EkFunctions.ReadDbString(reader("content_id")))
                    dataHash.Add("UserID", EkFunctions.ReadDbString(reader("user_id")))
                    dataHash.Add("UserGroupID", EkFunctions.ReadDbString(reader("usergroup_id")))
                    dataHash.Add("ReadOnly", reader("read_only_pvlg"))
                    dataHash.Add("Add", reader("add_pvlg"))
                    dataHash.Add("Edit", reader("edit_pvlg"))
                    dataHash.Add("Delete", reader("delete_pvlg"))
                    dataHash.Add("Restore", reader("restore_pvlg"))
                    dataHash.Add("ReadOnlyLib", reader("lib_read_only"))
                    dataHash.Add("AddToHyperlinkLib", reader("add_lib_hyper"))
                    dataHash.Add("AddToImageLib", reader("add_lib_image"))
                    dataHash.Add("AddToFileLib", reader("add_lib_file"))
                    dataHash.Add("OverwriteLib", reader("extra1_pvlg"))
                    dataHash.Add("AddFolders", reader("add_folders"))
                    dataHash.Add("EditFolders", reader("edit_folders"))
                    dataHash.Add("DeleteFolders", reader("delete_folders"))
                    dataHash.Add("Collections", reader("navigation"))
                    dataHash.Add("EditProperties", reader("edit_properties"))
                    dataHash.Add("EditApprovals", reader("edit_approvals"))
                    dataHash.Add("EditQlinks", reader("edit_qlinks"))
                    dataHash.Add("TransverseFolder", reader("transverse_folder"))
                    tempTable.Add(intIndex, dataHash)
                    intIndex += 1
                End While
            End Using
        End Using
        ' Each section is added before tempTable is replaced with a new Hashtable, so the three
        ' sections never share a table.
        hashtable.Add("PermissionsData", tempTable)
        tempTable = New Hashtable()

        ' Get Folder data
        Using conn As New SqlConnection(m_RequestInfo.ConnectionString), command As New SqlCommand("SELECT folder_id, inherit_permissions, inherit_permissions_from FROM content_folder_tbl ", conn)
            ' The folder query has no filter and reads every folder, so the cost of this method
            ' grows with the folder count on each call.
            command.CommandType = CommandType.Text
            conn.Open()

            Using reader As SqlDataReader = command.ExecuteReader()
                While (reader.Read())
                    dataHash = New Hashtable()
                    dataHash.Add("ID", reader("folder_id"))
                    dataHash.Add("Inherited", reader("inherit_permissions"))
                    dataHash.Add("InheritedFrom", reader("inherit_permissions_from"))
                    ' Keys are the folder id converted to string, so lookups must use "42" rather
                    ' than 42L. If a folder id repeats, only its first row is kept.
                    If (Not (tempTable.ContainsKey(CStr(dataHash("ID"))))) Then
                        tempTable.Add(CStr(dataHash("ID")), dataHash)
                    End If
                End While
            End Using
        End Using
        hashtable.Add("FolderData", tempTable)
        tempTable = New Hashtable()

        ' Get Content Data
        If (RetrieveContentData) Then
            ' Without RetrieveContentData this query is skipped, but ContentData is still added
            ' below as an empty table, so callers can always index it.
            strSQL = "SELECT content_id, inherit_permissions, inherit_permissions_from FROM content "
            Using conn As New SqlConnection(m_RequestInfo.ConnectionString), command As New SqlCommand(strSQL, conn)
                command.CommandType = CommandType.Text
                conn.Open()

                Dim contentId As Long = 0
                Using reader As SqlDataReader = command.ExecuteReader()
                    While (reader.Read())
                        dataHash = New Hashtable()
                        contentId = Convert.ToInt64(reader("content_id"))
                        dataHash.Add("ID", contentId)
                        dataHash.Add("Inherited", reader("inherit_permissions"))
                        dataHash.Add("InheritedFrom", reader("inherit_permissions_from"))
                        ' The key is the content id as a string while the stored ID value stays a
                        ' Long; as with folders, the first row for an id wins.
                        If (Not (tempTable.ContainsKey(CStr(contentId)))) Then
                            tempTable.Add(CStr(contentId), dataHash)
                        End If
                    End While
                End Using
            End Using
        End If

        hashtable.Add("ContentData", tempTable)

        Return hashtable
    End Function

    ''' <summary>
    ''' Returns the text of the child element named SubField under a Subfields root. For
    ''' "&lt;Subfields&gt;&lt;ImageUrl&gt;a.png&lt;/ImageUrl&gt;&lt;/Subfields&gt;" and "ImageUrl"
    ''' it returns "a.png"; it returns Nothing when that element is absent.
    ''' </summary>
    Private Function AddAssetTypeSubFields(ByVal SubFieldsData As String, ByVal SubField As String) As String
        Dim xmlDoc As New XmlDocument()
        Try
            xmlDoc.LoadXml(SubFieldsData)
            Dim subFieldsNode As XmlNode = xmlDoc.SelectSingleNode("/Subfields/" & SubField)
            If (Not IsNothing(subFieldsNode)) Then
                Return (subFieldsNode.InnerText)
            End If
        Catch ex As Exception
            ' Malformed XML or an invalid XPath built from SubField ends here and is passed to
            ' EkException.ThrowException.
            EkException.ThrowException(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns asset supertypes, optionally with their asset types, caching the array for the
    ''' current request whenever an HTTP context is available. Both arguments are part of the cache
    ''' key, so each combination is cached separately.
    ''' </summary>
    Public Function GetAssetMgtInfo(Optional ByVal IncludeMimeTypes As Boolean = True, Optional ByVal AssetSupertype As Long = -1) As AssetInfoData()
        Try
            Dim rtnValue As AssetInfoData() = Nothing

            If (Jallavik.Cms.Common.EkFunctions.IsContextValid()) Then
                ' The key embeds both arguments; for the defaults it is
                ' "urn:EkSiteRW:AssetMgtInfo:True:-1".
                rtnValue = Jallavik.Cms.Common.Cache.RequestCache(Of AssetInfoData()).Get("urn:EkSiteRW:AssetMgtInfo:" & IncludeMimeTypes.ToString() & ":" & AssetSupertype.ToString())
            End If
            ' Only Nothing counts as a miss. An empty array from an earlier call is a hit and is
            ' returned without querying again.
            If rtnValue Is Nothing Then
                rtnValue = pGetAssetMgtInfo(IncludeMimeTypes, AssetSupertype)
                If (Jallavik.Cms.Common.EkFunctions.IsContextValid()) Then
                    Jallavik.Cms.Common.Cache.RequestCache(Of AssetInfoData()).Insert("urn:EkSiteRW:AssetMgtInfo:" & IncludeMimeTypes.ToString() & ":" & AssetSupertype.ToString(), rtnValue)
                End If
            End If
            Return rtnValue
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads asset supertypes from asset_supertype_tbl and, when IncludeMimeTypes is set, attaches
    ''' each one's asset types in a second query per supertype.
    ''' </summary>
    Private Function pGetAssetMgtInfo(ByVal IncludeMimeTypes As Boolean, Optional ByVal AssetSupertype As Long = -1) As AssetInfoData()
        Dim strSQL As String = ""
        Dim intAssetSupertypeID As Long = 0
        Dim ListOfAssetInfo As New List(Of AssetInfoData)
        Dim ListOfAssetTypes As List(Of AssetTypeData) = Nothing
        Dim newAssetInfoData As AssetInfoData = Nothing
        Dim newAssetTypeData As AssetTypeData = Nothing

        ' A positive supertype that EkConstants does not recognise as an asset content type yields
        ' an empty array without touching the database.
        If (AssetSupertype > 0 And Not (EkConstants.IsAssetContentType(AssetSupertype, True))) Then
            Return ListOfAssetInfo.ToArray()
        End If

        Using conn As New SqlConnection(m_RequestInfo.ConnectionString), command As New SqlCommand()
            strSQL = "SELECT asset_supertype_id, common_name, plugin_type, connection_info,extra_string"
            strSQL = strSQL & " FROM asset_supertype_tbl  with(nolock) "
            ' A positive supertype is looked up by its non-archive form from
            ' MakeNonArchiveAssetContentType. Zero or a negative value selects every supertype
            ' whose id lies in the inclusive range 100 to 1099.
            If (AssetSupertype > 0) Then
                strSQL = strSQL & " WHERE asset_supertype_id= @asset_supertype_id"
                command.Parameters.Add("@asset_supertype_id", SqlDbType.BigInt).Value = Jallavik.Cms.Common.EkConstants.MakeNonArchiveAssetContentType(AssetSupertype)
            Else
                strSQL = strSQL & " WHERE @asset_supertype_id_min <= asset_supertype_id AND asset_supertype_id <= @asset_supertype_id_max"
                command.Parameters.Add("@asset_supertype_id_min", SqlDbType.BigInt).Value = 100
                command.Parameters.Add("@asset_supertype_id_max", SqlDbType.BigInt).Value = 1099
            End If
            ' The null check on common_name is appended after whichever WHERE was chosen, so both
            ' forms skip unnamed supertypes.
            strSQL = strSQL & " AND common_name is not null "

            command.CommandType = CommandType.Text
            command.CommandText = strSQL
            command.Connection = conn
            conn.Open()

            Using dataReader As SqlDataReader = command.ExecuteReader()
                While (dataReader.Read())
                    newAssetInfoData = New AssetInfoData()
                    newAssetInfoData.TypeId = Convert.ToInt32(dataReader("asset_supertype_id"))
                    newAssetInfoData.CommonName = EkFunctions.ReadDbString(dataReader("common_name"))
                    newAssetInfoData.PluginType = EkFunctions.ReadDbString(dataReader("plugin_type"))
                    newAssetInfoData.ConnectionInfo = EkFunctions.ReadDbString(dataReader("connection_info"))
                    newAssetInfoData.Capabilities = EkFunctions.ReadDbString(dataReader("extra_string"))
                    ListOfAssetInfo.Add(newAssetInfoData)
                End While
            End Using

            If (IncludeMimeTypes AndAlso Not IsNothing(ListOfAssetInfo)) Then
                Dim intIndex As Integer = 0
                For intIndex = 0 To ListOfAssetInfo.Count - 1
                    ListOfAssetTypes = Nothing
                    intAssetSupertypeID = ListOfAssetInfo(intIndex).TypeId

                    ' The same command and open connection are reused for each supertype. Clearing
                    ' the parameters drops the previous query's values, and the earlier reader has
                    ' already been disposed, which the connection requires before it can run the
                    ' next reader.
                    command.Parameters.Clear()
                    strSQL = "SELECT asset_type_id, asset_supertype_id, common_name, mimetype, extra_string, subfields"
                    strSQL = strSQL & " FROM asset_type_tbl"
                    strSQL = strSQL & " WHERE asset_supertype_id= @asset_supertype_id "

                    command.Parameters.Add("@asset_supertype_id", SqlDbType.BigInt).Value = intAssetSupertypeID
                    command.CommandText = strSQL

                    Using dataReader As SqlDataReader = command.ExecuteReader()
                        ListOfAssetTypes = New List(Of AssetTypeData)()
                        While (dataReader.Read())
                            newAssetTypeData = New AssetTypeData()
                            newAssetTypeData.TypeId = CInt(Convert.ToInt64(dataReader("asset_type_id")))
                            newAssetTypeData.SuperTypeId = CInt(Convert.ToInt64(dataReader("asset_supertype_id")))
                            newAssetTypeData.CommonName = EkFunctions.ReadDbString(dataReader("common_name"))
                            newAssetTypeData.MimeType = EkFunctions.ReadDbString(dataReader("mimetype"))
                            newAssetTypeData.FileExtension = EkFunctions.ReadDbString(dataReader("extra_string"))
                            newAssetTypeData.CommonName = EkFunctions.ReadDbString(dataReader("common_name"))
                            ' ImageUrl is taken from the subfields XML through
                            ' AddAssetTypeSubFields and is Nothing when that XML has no ImageUrl
                            ' element.
                            newAssetTypeData.ImageUrl = AddAssetTypeSubFields(EkFunctions.ReadDbString(dataReader("subfields")), "ImageUrl")
                            ListOfAssetTypes.Add(newAssetTypeData)
                        End While
                    End Using
                    ' Each supertype gets an array, which is empty when no asset types reference
                    ' it.
                    ListOfAssetInfo(intIndex).AssetTypeData = ListOfAssetTypes.ToArray()
                Next
            End If
        End Using
        Return ListOfAssetInfo.ToArray()
    End Function

    ''' <summary>
    ''' True when any asset supertype reports the capability "pubpdf" (case-insensitive). It reads
    ''' through GetAssetMgtInfo without MIME types, so the request cache usually answers it.
    ''' </summary>
    Public Function CanPublishPdfSupported() As Boolean
        Dim rtnVal As Boolean = False
        Try
            Dim assetmgmtinfo As AssetInfoData() = GetAssetMgtInfo(False, -1)
            Dim i As Integer
            For i = 0 To assetmgmtinfo.Length - 1
                If (assetmgmtinfo(i).Capabilities.ToLower() = "pubpdf") Then
                    rtnVal = True
                    Exit For
                End If
            Next
        Catch ex As Exception
            rtnVal = False
        End Try
        Return rtnVal
    End Function
    ''' <summary>
    ''' Shared across all instances in the process: the site variables built by the first successful
    ''' GetSiteVariables call, cleared by FlushSiteVariablesCache and by every settings or
    ''' module-license write.
    ''' </summary>
    Shared m_Shared_SiteVariables As Hashtable = Nothing

    ''' <summary>
    ''' Clearing the Shared field affects every instance, so the next GetSiteVariables call anywhere
    ''' rebuilds from the database.
    ''' </summary>
    Public Sub FlushSiteVariablesCache()
        m_Shared_SiteVariables = Nothing
    End Sub

    ''' <summary>
    ''' Returns the server license status string, or an empty string if EkServerlicense throws.
    ''' </summary>
    Private Function CMSGetStatus() As String
        Dim objEkServerLicense As New EkServerlicense

        Try
            Return objEkServerLicense.CMSGetStatus()
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Reads the three password-rule columns from the reader's current row; the reader must already
    ''' be positioned on a row, as it is inside GetSiteVariables.
    ''' </summary>
    Private Function GetPasswordRegexSettings(ByVal objReader As SqlClient.SqlDataReader) As PasswordRegexSettingsData
        Return New PasswordRegexSettingsData With
            {
                .PasswordRegex = EkFunctions.ReadDbString(objReader("pass_regex")),
                .IsCustom = EkFunctions.ReadDbBool(objReader("pass_regex_iscustom")),
                .PasswordRegexErrorMsg = EkFunctions.ReadDbString(objReader("pass_regex_errormsg"))
            }
    End Function

    ''' <summary>
    ''' Builds the site-wide settings Hashtable from the settings row joined to ecom settings, adds
    ''' module licenses, license limits and the site id, and keeps the first result in the Shared
    ''' cache. Later calls return a copy of that cache for as long as it holds a non-empty LicKey.
    ''' </summary>
    Public Function GetSiteVariables() As Hashtable
        Dim hashtable As Hashtable = Nothing
        Dim strSQL As String = ""
        Dim strLicenseKey As String = ""
        Dim strConfigDefault As String = ""
        Dim arrValues As String()
        Dim strMaxValues As String = ""
        Dim license As New EkLicenses
        Dim validMembershipEditLicense As Boolean = False

        ' The Shared field is copied to a local first so that a flush from another thread between
        ' the checks cannot turn it into Nothing halfway through the test.
        Dim sharedSiteVariables As Hashtable = m_Shared_SiteVariables
        ' A cache hit needs a populated table with a non-empty LicKey. Hashtable.Clone is shallow,
        ' so callers can add or remove keys on their copy, but objects stored as values are still
        ' shared with the cache.
        If (Not (sharedSiteVariables Is Nothing) AndAlso sharedSiteVariables.Count > 0 AndAlso sharedSiteVariables.ContainsKey("LicKey") AndAlso Len(sharedSiteVariables("LicKey")) > 0) Then
            'return this instance of the class its already run this sproc once before or was initialized
            Return (CType(sharedSiteVariables.Clone(), Hashtable))
        End If

        ' The settings row is joined to the ecom_settings row with id 1; if that row does not
        ' exist the join returns nothing and none of the settings keys are added.
        strSQL = "select lic_key, pass_regex,pass_regex_iscustom,pass_regex_errormsg, app_language, app_currency, system_email, enable_messaging, style_sheet,"
        strSQL = strSQL & "enable_adauthentication, enable_adintegration, enable_adautouseradd, adautouseraddtype, enable_adautousertogroup,"
        strSQL = strSQL & "ad_domainname, default_font, preapproval_group,config_default,enable_verify_user_on_add, asynch_location, asynch_staging, accessibility, e.payment_options "
        strSQL = strSQL & "FROM settings inner join ecom_settings e on e.id = 1 "

        Using conn As New SqlConnection(m_RequestInfo.ConnectionString), command As New SqlCommand(strSQL, conn)
            command.CommandType = CommandType.Text
            conn.Open()
            Using dataReader As SqlDataReader = command.ExecuteReader()
                ' Only the first joined row is read.
                If dataReader.Read Then

                    hashtable = New Hashtable()
                    ' PublishPdfSupported is computed first because PublishPdfEnabled below starts
                    ' from it and the style_sheet toggle checks it.
                    hashtable.Add("PublishPdfSupported", CanPublishPdfSupported())
                    strLicenseKey = EkFunctions.ReadDbString(dataReader("lic_key"))

                    hashtable.Add("LicKey", strLicenseKey)
                    hashtable.Add("PasswordRegexSettings", GetPasswordRegexSettings(dataReader))
                    hashtable.Add("Language", dataReader("app_language"))
                    hashtable.Add("Currency", dataReader("app_currency"))
                    hashtable.Add("SystemEmail", EkFunctions.ReadDbString(dataReader("system_email")))
                    hashtable.Add("EnableMessaging", EkFunctions.ReadDbString(dataReader("enable_messaging")))
                    hashtable.Add("ADAuthentication", EkFunctions.ReadDbWholeNumber(dataReader("enable_adauthentication")))
                    hashtable.Add("ADIntegration", EkFunctions.ReadDbBool(dataReader("enable_adintegration")))
                    hashtable.Add("ADAutoUserAdd", EkFunctions.ReadDbBool(dataReader("enable_adautouseradd")))
                    Dim intAdAutoType As Integer = EkFunctions.ReadIntegerValue(dataReader("adautouseraddtype"), 0)
                    ' adautouseraddtype defaults to 0 when unreadable and is then parsed into
                    ' AutoAddUserTypes. Enum.Parse also accepts a numeric string that matches no
                    ' named member.
                    hashtable.Add("ADAutoUserAddType", [Enum].Parse(GetType(Cms.Common.EkEnumeration.AutoAddUserTypes), intAdAutoType.ToString()))
                    hashtable.Add("ADAutoUserToGroup", EkFunctions.ReadDbBool(dataReader("enable_adautousertogroup")))
                    hashtable.Add("ADDomainName", EkFunctions.ReadDbString(dataReader("ad_domainname")))
                    ' An authentication mode of 2 builds LDAP settings from the domain name
                    ' column; any other mode stores an empty LDAPSettingsData, so the LDAPSettings
                    ' key is always present.
                    If (EkFunctions.ReadDbWholeNumber(dataReader("enable_adauthentication")) = 2) Then 'LDAP
                        hashtable.Add("LDAPSettings", EkFunctions.GetLDAPSettings(EkFunctions.ReadDbString(dataReader("ad_domainname"))))
                    Else
                        hashtable.Add("LDAPSettings", New LDAPSettingsData)
                    End If
                    ' Payment options are kept both as the raw string and as parsed
                    ' PaymentSettings built from the same column read as a whole number.
                    hashtable.Add("PaymentOptions", EkFunctions.ReadDbString(dataReader("payment_options")))
                    hashtable.Add("PaymentSettings", EkFunctions.GetPaymentSettings(EkFunctions.ReadDbWholeNumber(dataReader("payment_options"))))
                    hashtable.Add("FileSystemSupport", EkFunctions.ReadDbBool(dataReader("default_font")))
                    hashtable.Add("AsynchLocation", EkFunctions.ReadDbString(dataReader("asynch_location")))
                    Dim intAsynchStaging As Boolean = EkFunctions.ReadDbBool(dataReader("asynch_staging"))
                    hashtable.Add("Accessibility", EkFunctions.ReadDbWholeNumber(dataReader("accessibility"), 0))
                    hashtable.Add("AsynchStaging", intAsynchStaging)
                    ' Besides the Hashtable entry, the inherited IsStaging member is set to 1 or 0
                    ' from asynch_staging as a side effect of this read.
                    If (intAsynchStaging = True) Then
                        IsStaging = 1
                    Else
                        IsStaging = 0
                    End If
                    hashtable.Add("EnablePreApproval", EkFunctions.ReadDbBool(dataReader("preapproval_group")))
                    ' PreApprovalGroup and PreApprovalGroupID always start as "" and 0; only the
                    ' EnablePreApproval flag comes from the database.
                    hashtable.Add("PreApprovalGroup", "")
                    hashtable.Add("PreApprovalGroupID", 0)
                    strConfigDefault = EkFunctions.ReadDbString(dataReader("config_default"))
                    ' An empty config_default passes "" to pGetToolBarValue, so each toolbar key
                    ' still gets a value instead of being absent.
                    If (strConfigDefault.Length = 0) Then
                        hashtable.Add("EnableFontButtons", EkFunctions.pGetToolBarValue("", "EnableFontButtons"))
                        hashtable.Add("RemoveStyles", EkFunctions.pGetToolBarValue("", "RemoveStyles"))
                        hashtable.Add("PreserveWordStyles", EkFunctions.pGetToolBarValue("", "PreserveWordStyles"))
                        hashtable.Add("PreserveWordClasses", EkFunctions.pGetToolBarValue("", "PreserveWordClasses"))
                        hashtable.Add("DisableImageResize", EkFunctions.pGetToolBarValue("", "DisableImageResize"))
                    Else
                        hashtable.Add("EnableFontButtons", EkFunctions.pGetToolBarValue(strConfigDefault, "EnableFontButtons"))
                        hashtable.Add("RemoveStyles", EkFunctions.pGetToolBarValue(strConfigDefault, "RemoveStyles"))
                        hashtable.Add("PreserveWordStyles", EkFunctions.pGetToolBarValue(strConfigDefault, "PreserveWordStyles"))
                        hashtable.Add("PreserveWordClasses", EkFunctions.pGetToolBarValue(strConfigDefault, "PreserveWordClasses"))
                        hashtable.Add("DisableImageResize", EkFunctions.pGetToolBarValue(strConfigDefault, "DisableImageResize"))
                    End If
                    ' PublishPdfEnabled defaults to whatever PublishPdfSupported produced and may
                    ' be overridden by the style_sheet toggle below.
                    hashtable.Add("PublishPdfEnabled", hashtable("PublishPdfSupported"))

                    hashtable.Add("MaxContentSize", 65000)
                    hashtable.Add("MaxSummarySize", 65000)
                    ' style_sheet holds "contentSize,summarySize,toggle", the format
                    ' UpdateSiteVariables writes. When it is empty or its leading fields are not
                    ' numeric, the 65000 defaults above stay in place.
                    strMaxValues = EkFunctions.ReadDbString(dataReader("style_sheet"))
                    If (strMaxValues.Length > 0) Then
                        arrValues = strMaxValues.Split(",")
                        If (EkFunctions.IsNumeric(arrValues(LBound(arrValues)))) Then
                            hashtable.Remove("MaxContentSize")
                            If ((Convert.ToInt32(arrValues(LBound(arrValues))) > 0) And (Convert.ToInt32(arrValues(LBound(arrValues))) <= 1000000)) Then
                                hashtable.Add("MaxContentSize", 1000000)
                            Else
                                hashtable.Add("MaxContentSize", Convert.ToInt32(arrValues(LBound(arrValues))))
                            End If
                        End If
                        If (arrValues.Length > 1 AndAlso EkFunctions.IsNumeric(arrValues(LBound(arrValues) + 1))) Then
                            hashtable.Remove("MaxSummarySize")
                            If ((Convert.ToInt32(arrValues(LBound(arrValues) + 1)) > 0) And (Convert.ToInt32(arrValues(LBound(arrValues) + 1)) <= 65000)) Then
                                hashtable.Add("MaxSummarySize", 65000)
                            Else
                                hashtable.Add("MaxSummarySize", Convert.ToInt32(arrValues(LBound(arrValues) + 1)))
                            End If
                        End If
                        ' The last element is the PDF toggle. "65000,65000,PubPdfOn" enables PDF
                        ' publishing only if it is supported, "65000,65000,PubPdfOff" disables it,
                        ' and "65000,65000" leaves the default because "65000" matches neither
                        ' word.
                        If (arrValues.Length >= 2) Then
                            ' pdf turned on?
                            Dim tmpstr As String = ""
                            tmpstr = arrValues(arrValues.Length - 1).ToLower()
                            If ("pubpdfon" = tmpstr) And hashtable("PublishPdfSupported") Then ' need both
                                hashtable.Remove("PublishPdfEnabled")
                                hashtable.Add("PublishPdfEnabled", True)
                            ElseIf ("pubpdfoff" = tmpstr) Then
                                hashtable.Remove("PublishPdfEnabled")
                                hashtable.Add("PublishPdfEnabled", False)
                            End If
                        End If
                    End If
                    hashtable.Add("VerifyUserOnAdd", EkFunctions.ReadDbBool(dataReader("enable_verify_user_on_add")))
                End If
            End Using
        End Using

        '  Module License Information
        hashtable.Add("ModuleLicenses", GetModuleLicenses())

        ' intMaxUsers falls back to 10 when there is no license key, when GetMaxUsers returns -1,
        ' or when no settings were loaded.
        Dim intMaxUsers As Integer = 0

        If (hashtable.Count <> 0) Then
            If (Len(hashtable("LicKey")) > 0) Then
                ' The license object needs the key, the server name from HostUrl and the status
                ' from CMSGetStatus before GetMaxUsers is asked.
                license.SetLicenses(hashtable("LicKey"), "", "")
                license.ServerName = m_RequestInfo.HostUrl
                license.VarStatus = CMSGetStatus()
                intMaxUsers = license.GetMaxUsers()

                If (intMaxUsers = -1) Then
                    intMaxUsers = 10     ' Error condition, license was altered
                End If
            Else
                intMaxUsers = 10     ' Still in 10 user testing mode
            End If
        Else
            intMaxUsers = 10
        End If
        ' MaxUsersAllowed ends up holding intMaxUsers whether or not the key already existed.
        If hashtable.ContainsKey("MaxUsersAllowed") Then
            If Not (hashtable("MaxUsersAllowed") = intMaxUsers) Then
                hashtable.Remove("MaxUsersAllowed")
                hashtable.Add("MaxUsersAllowed", intMaxUsers)
            End If
        Else
            hashtable.Add("MaxUsersAllowed", intMaxUsers)
        End If

        ' A membership-edit license counts as valid either through ValidMemberShipEditLic or when
        ' GetMaxUsers returns -2.
        validMembershipEditLicense = (license.ValidMemberShipEditLic Or (license.GetMaxUsers() = -2))
        If hashtable.ContainsKey("MembershipEditValid") Then
            If Not (hashtable("MembershipEditValid") = validMembershipEditLicense) Then
                hashtable.Remove("MembershipEditValid")
                hashtable.Add("MembershipEditValid", validMembershipEditLicense)
            End If
        Else
            hashtable.Add("MembershipEditValid", validMembershipEditLicense)
        End If

        ' AdValid mirrors the license object's ValidADLic.
        If (hashtable.ContainsKey("AdValid")) Then
            If Not (hashtable("AdValid") = license.ValidADLic) Then
                hashtable.Remove("AdValid")
                hashtable.Add("AdValid", license.ValidADLic)
            End If
        Else
            hashtable.Add("AdValid", license.ValidADLic)
        End If

        ' ADInstalled is always left as the Long value 1.
        If (hashtable.ContainsKey("ADInstalled")) Then
            If (CLng(hashtable("ADInstalled")) <> 1) Then
                hashtable.Remove("ADInstalled")
                hashtable.Add("ADInstalled", 1L)
            End If
        Else
            hashtable.Add("ADInstalled", 1L)
        End If

        If CLng(hashtable("ADInstalled")) = 0 Then
            hashtable.Remove("ADAuthentication")
            hashtable.Add("ADAuthentication", 0)
            hashtable.Remove("ADIntegration")
            hashtable.Add("ADIntegration", 0)

            hashtable.Remove("ADAutoUserAdd")
            hashtable.Add("ADAutoUserAdd", 0)
            hashtable.Remove("ADAutoUserToGroup")
            hashtable.Add("ADAutoUserToGroup", 0)
        End If

        If (hashtable.ContainsKey("TMLInstalled")) Then
            If Not (hashtable("ADInstalled") = False) Then
                hashtable.Remove("TMLInstalled")
                hashtable.Add("TMLInstalled", False)
            End If
        Else
            hashtable.Add("TMLInstalled", False)
        End If

        ' Add SiteID to any list it's used in currently:
        hashtable.Remove("SiteId")
        ' SiteId is removed and added again on every rebuild so it always reflects the base
        ' class's current GetSiteId.
        hashtable.Add("SiteId", MyBase.GetSiteId())

        ' Only the first builder fills the Shared cache, and it stores the same object it returns
        ' rather than a clone, so changes made by that first caller are visible in the cache.
        ' Later callers receive clones.
        If m_Shared_SiteVariables Is Nothing Then
            m_Shared_SiteVariables = hashtable
        End If

        Return (hashtable)
    End Function

    ''' <summary>
    ''' Returns all module_licenses rows as a VB Collection of Collections. Each inner Collection
    ''' has the keys ID (Long), License (String) and Type (Integer), and the outer Collection is
    ''' keyed by the ID as a string.
    ''' </summary>
    Public Function GetModuleLicenses() As Collection
        Dim strSQL As String = ""
        Dim ColOfCollection As Collection = Nothing
        Dim ColOfLicenses As New Collection
        strSQL = "SELECT mlicense_id, module_license, mlicense_type FROM module_licenses"

        Using conn As New SqlConnection(m_RequestInfo.ConnectionString), command As New SqlCommand(strSQL, conn)
            command.CommandType = CommandType.Text
            conn.Open()

            Using dataReader As SqlDataReader = command.ExecuteReader()
                While (dataReader.Read())
                    ColOfCollection = New Collection
                    ColOfCollection.Add(Convert.ToInt64(dataReader("mlicense_id")), "ID")
                    ColOfCollection.Add(EkFunctions.ReadDbString(dataReader("module_license")).ToString(), "License")
                    ColOfCollection.Add(Convert.ToInt32(dataReader("mlicense_type")), "Type")
                    ' For the row (5, "abc", 1) the outer key is "5". Collection.Add throws when
                    ' the key already exists, so a repeated mlicense_id ends the read with an
                    ' exception.
                    ColOfLicenses.Add(ColOfCollection, ColOfCollection("ID").ToString())
                End While
            End Using
        End Using
        Return (ColOfLicenses)
    End Function

    ''' <summary>
    ''' Counts users that are not deleted, excluding the user id equal to the numeric value of
    ''' UserGroups.Administrators, filtered by CMS versus membership user type.
    ''' </summary>
    Public Function GetUserCount(Optional ByVal UserType As EkEnumeration.UserTypes = EkEnumeration.UserTypes.None) As Integer

        Dim iCount As Integer = 0
        Using conn As New SqlConnection(m_RequestInfo.ConnectionString), command As New SqlCommand("SELECT Count(*) As TotalCount FROM users WHERE user_deleted=0 AND user_id <> @user_id and membership_user = @membership_user", conn)
            command.CommandType = CommandType.Text
            command.Parameters.Add("@user_id", SqlDbType.BigInt).Value = EkEnumeration.UserGroups.Administrators
            ' CmsUser sends membership_user 0 and CMembershipUser sends 1.
            If (UserType = EkEnumeration.UserTypes.CmsUser) Then
                command.Parameters.Add("@membership_user", SqlDbType.Bit).Value = 0
            ElseIf UserType = EkEnumeration.UserTypes.CMembershipUser Then
                command.Parameters.Add("@membership_user", SqlDbType.Bit).Value = 1
            End If
            conn.Open()

            ' ExecuteScalar returns the single COUNT(*) value, converted to Integer.
            iCount = Convert.ToInt32(command.ExecuteScalar())
        End Using

        Return (iCount)
    End Function

    ''' <summary>
    ''' Writes the editable site variables from Items back to the settings table, then optionally
    ''' the payment options and the pre-approval cleanup. Afterwards it updates IsStaging, drops the
    ''' cached request info from an in-process session and resets the license manager.
    ''' </summary>
    Public Sub UpdateSiteVariables(ByVal Items As Hashtable)
        Dim strSQL As New StringBuilder()
        Dim intAsynchStaging As Integer = 0
        Dim disablePreApproval As Boolean

        Try
            ' The Shared cache is cleared before any write, so the next GetSiteVariables rebuilds
            ' even if the update below fails partway.
            m_Shared_SiteVariables = Nothing 'flush this instance of shared

            Using conn As New SqlConnection(m_RequestInfo.ConnectionString)
                ' The UPDATE has no WHERE clause, so every row in settings receives these values.
                strSQL.Append("UPDATE settings SET lic_key=@lic_key,pass_regex=@pass_regex,pass_regex_iscustom=@pass_regex_iscustom,pass_regex_errormsg=@pass_regex_errormsg,app_language=@app_language,system_email=@system_email,asynch_location=@asynch_location")
                strSQL.Append(",asynch_staging=@asynch_staging,accessibility=@accessibility, enable_messaging=@enable_messaging")
                strSQL.Append(",style_sheet=@style_sheet,preapproval_group=@preapproval_group,enable_adauthentication=@enable_adauthentication")
                strSQL.Append(",enable_adintegration=@enable_adintegration,enable_adautouseradd=@enable_adautouseradd,adautouseraddtype=@adautouseraddtype,enable_adautousertogroup=@enable_adautousertogroup")
                strSQL.Append(",ad_domainname=@ad_domainname,config_default=@config_default,default_font=@default_font")
                strSQL.Append(",enable_verify_user_on_add=@enable_verify_user_on_add,app_currency=@app_currency")

                Using command As New SqlCommand(strSQL.ToString(), conn)
                    command.CommandType = CommandType.Text
                    ' LicenseKey, SystemEmail and AsynchLocation must be present in Items;
                    ' ToString on a missing entry throws before anything is written.
                    command.Parameters.Add("@lic_key", SqlDbType.NVarChar, 3000).Value = Items("LicenseKey").ToString()
                    command.Parameters.Add("@app_language", SqlDbType.Int).Value = Convert.ToInt32(Items("AppLanguage"))
                    command.Parameters.Add("@system_email", SqlDbType.NVarChar, 255).Value = Items("SystemEmail").ToString()
                    command.Parameters.Add("@asynch_location", SqlDbType.NVarChar, 255).Value = Items("AsynchLocation").ToString()
                    ' A missing AsynchStaging entry leaves intAsynchStaging at 0, so staging is
                    ' turned off.
                    If (Not (Items("AsynchStaging") Is Nothing)) Then
                        If (Convert.ToBoolean(Items("AsynchStaging")) = True) Then
                            intAsynchStaging = 1
                        Else
                            intAsynchStaging = 0
                        End If
                    End If
                    command.Parameters.Add("@asynch_staging", SqlDbType.Int).Value = intAsynchStaging
                    ' The key checked here is lower-case "accessibility", unlike the
                    ' "Accessibility" key GetSiteVariables produces. A missing entry writes 0.
                    If (Items("accessibility") Is Nothing) Then
                        command.Parameters.Add("@accessibility", SqlDbType.Int).Value = 0
                    Else
                        command.Parameters.Add("@accessibility", SqlDbType.Int).Value = Items("accessibility")
                    End If
                    command.Parameters.Add("@enable_messaging", SqlDbType.Int).Value = Convert.ToInt32(Items("EnableMessaging"))
                    ' PublishPdfEnabled is read with Convert.ToInt16, so True becomes -1 and does
                    ' not select PubPdfOn; only a value converting to 1 does.
                    Dim toggle As String = "PubPdfOff"
                    If (Convert.ToInt16(Items("PublishPdfEnabled")) = 1) Then
                        toggle = "PubPdfOn"
                    End If
                    ' With MaxContentSize 1000000, MaxSummarySize 65000 and the toggle on,
                    ' style_sheet is stored as "1000000,65000,PubPdfOn", the string
                    ' GetSiteVariables splits back apart.
                    command.Parameters.Add("@style_sheet", SqlDbType.NVarChar, 255).Value = Items("MaxContentSize").ToString() & "," & Items("MaxSummarySize") & "," & toggle
                    ' preapproval
                    If (Items.ContainsKey("EnablePreApproval")) Then
                        ' The pre-approval flag is written as given; a value that converts to 0 or
                        ' below also marks the pre-approval table for clearing after the update.
                        command.Parameters.Add("@preapproval_group", SqlDbType.Int).Value = Items("EnablePreApproval")
                        If (Convert.ToInt16(Items("EnablePreApproval")) <= 0) Then
                            disablePreApproval = True
                        End If
                    Else
                        command.Parameters.Add("@preapproval_group", SqlDbType.Int).Value = 0
                    End If

                    ' integration
                    command.Parameters.Add("@enable_adauthentication", SqlDbType.Int).Value = Convert.ToInt32(Items("ADAuthentication"))
                    command.Parameters.Add("@enable_adintegration", SqlDbType.Int).Value = Convert.ToInt32(Items("ADIntegration"))
                    command.Parameters.Add("@enable_adautouseradd", SqlDbType.Int).Value = Convert.ToInt32(Items("ADAutoUserAdd"))
                    command.Parameters.Add("@adautouseraddtype", SqlDbType.Int).Value = Convert.ToInt32(Items("ADAutoUserAddType"))
                    command.Parameters.Add("@enable_adautousertogroup", SqlDbType.Int).Value = Convert.ToInt32(Items("ADAutoUserToGroup"))
                    ' A missing or empty ADDomainName is written as ""; IIf evaluates both
                    ' branches before choosing.
                    command.Parameters.Add("@ad_domainname", SqlDbType.NVarChar).Value = IIf(Items("ADDomainName") = Nothing, "", Items("ADDomainName"))

                    'Progid toolbar defaults
                    command.Parameters.Add("@config_default", SqlDbType.NVarChar).Value = EkFunctions.ConvertToolBarValues(Items)

                    'Default Font
                    If (Items.ContainsKey("FileSystemSupport")) Then
                        ' FileSystemSupport is stored in the default_font column, the same column
                        ' GetSiteVariables reads back under that key.
                        command.Parameters.Add("@default_font", SqlDbType.Int).Value = Items("FileSystemSupport")
                    Else
                        command.Parameters.Add("@default_font", SqlDbType.Int).Value = 0
                    End If

                    'enable_verify_user_on_add
                    If (Items.ContainsKey("VerifyUserOnAdd")) Then
                        ' VerifyUserOnAdd defaults to 0 when absent.
                        command.Parameters.Add("@enable_verify_user_on_add", SqlDbType.Int).Value = Convert.ToInt32(Items("VerifyUserOnAdd"))
                    Else
                        command.Parameters.Add("@enable_verify_user_on_add", SqlDbType.Int).Value = 0
                    End If

                    If (Not (Items("Currency") Is Nothing)) Then
                        command.Parameters.Add("@app_currency", SqlDbType.Int).Value = Items("Currency")
                    End If

                    If (Items.ContainsKey("PasswordRegexSettings")) Then
                        ' The password rule object is cast directly, so the entry must be a
                        ' PasswordRegexSettingsData; IsCustom is written as an integer, with 0 as
                        ' the fallback.
                        Dim val As PasswordRegexSettingsData = CType(Items("PasswordRegexSettings"), PasswordRegexSettingsData)
                        command.Parameters.Add("@pass_regex", SqlDbType.NVarChar, 3000).Value = val.PasswordRegex
                        command.Parameters.Add("@pass_regex_iscustom", SqlDbType.Int).Value = EkFunctions.ReadIntegerValue(val.IsCustom, 0)
                        command.Parameters.Add("@pass_regex_errormsg", SqlDbType.NVarChar, 3000).Value = val.PasswordRegexErrorMsg
                    End If
                    ' The connection is opened only after every parameter is built, so a
                    ' conversion error above never opens a connection.
                    conn.Open()

                    command.ExecuteNonQuery()
                End Using
            End Using

            'Update settings hashtable that has ecom settings
            Dim paymentOptions As Int64 = 0
            ' Payment options go to ecom_settings row 1 on a separate connection, after the
            ' settings update has completed; they are skipped when the value is missing or does
            ' not parse as Int64.
            If Items.ContainsKey("PaymentOptions") Then
                If Int64.TryParse(Items("PaymentOptions"), paymentOptions) Then
                    Using conn As New SqlConnection(m_RequestInfo.ConnectionString), command As New SqlCommand("UPDATE ecom_settings SET payment_options = @payment_options WHERE id = 1", conn)
                        command.CommandType = CommandType.Text
                        command.Parameters.Add("@payment_options", SqlDbType.BigInt).Value = paymentOptions
                        conn.Open()

                        command.ExecuteNonQuery()
                    End Using
                End If
            End If

            ' Disabling pre-approval deletes every row in preapproval_tbl, not just rows for one
            ' group.
            If (disablePreApproval) Then
                Using conn As New SqlConnection(m_RequestInfo.ConnectionString), command As New SqlCommand("DELETE FROM preapproval_tbl", conn)
                    command.CommandType = CommandType.Text
                    conn.Open()

                    command.ExecuteNonQuery()
                End Using
            End If

            'set the IsStaging member
            IsStaging = intAsynchStaging

            ' clear the request info
            If (Not (HttpContext.Current Is Nothing) AndAlso Not (HttpContext.Current.Session Is Nothing)) Then
                ' Removing EkRequestInformation from an in-process session makes the next request
                ' rebuild its request info from the new settings.
                If (HttpContext.Current.Session.Mode = SessionStateMode.InProc AndAlso HttpContext.Current.Session IsNot Nothing) Then
                    HttpContext.Current.Session.Remove("EkRequestInformation")
                End If
            End If

        Finally
            ' Runs even when a write throws, so the license manager reloads against whatever state
            ' the database ended in.
            LicenseManager.LicenseManager.Reset(Me.m_RequestInfo)
        End Try
    End Sub

    ''' <summary>
    ''' Stores payment settings as the integer produced by GetIntegerFromPaymentSettings in
    ''' ecom_settings row 1, flushing the Shared site variables first.
    ''' </summary>
    Public Sub UpdatePaymentOptions(paymentOptions As PaymentSettingsData)
        Dim commandText As String = "Update ecom_settings set payment_options = @paymentOptions WHERE id = 1"
        Dim payOptions As Integer = EkFunctions.GetIntegerFromPaymentSettings(paymentOptions)
        FlushSiteVariablesCache()
        ' GetDBCommand sets the command up as a stored procedure and the next line switches it to
        ' Text, so the UPDATE statement runs as SQL text.
        Using connection As DbConnection = GetDBConnection(), command As DbCommand = GetDBCommand(connection, commandText)
            command.CommandType = CommandType.Text

            'Insert parameters
            command.Parameters.Add(SqlDbParameter.SqlInParameter("paymentOptions", payOptions, DbType.Int32, 4))

            connection.Open()
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Sets app_currency on every settings row, since the UPDATE has no WHERE clause, after
    ''' flushing the Shared site variables.
    ''' </summary>
    Public Sub UpdateSiteCurrency(currencyId As Integer)
        FlushSiteVariablesCache()
        Dim commandtext As String = "Update settings set app_currency = @currencyId"

        Using connection As DbConnection = GetDBConnection(), command As DbCommand = GetDBCommand(connection, commandtext)
            command.CommandType = CommandType.Text

            'insert parameters
            command.Parameters.Add(SqlDbParameter.SqlInParameter("currencyId", currencyId, DbType.Int32, 4))

            connection.Open()
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Inserts a module license with the next id obtained from the base class's GetTableMaxID. The
    ''' Shared cache is cleared first and the license manager is reset in Finally.
    ''' </summary>
    Public Sub AddModuleLicense(ByVal LicenseInfo As Hashtable)

        Try
            m_Shared_SiteVariables = Nothing 'flush this instance of shared

            Using conn As New SqlConnection(m_RequestInfo.ConnectionString), Command As New SqlCommand("INSERT INTO module_licenses(mlicense_id, module_license, mlicense_type) VALUES(@mlicense_id, @module_license, @mlicense_type)", conn)
                Command.CommandType = CommandType.Text
                ' The id is computed in a separate call before this insert runs, not inside the
                ' INSERT statement.
                Command.Parameters.Add("@mlicense_id", SqlDbType.Int).Value = MyBase.GetTableMaxID("module_licenses", 1)
                Command.Parameters.Add("@module_license", SqlDbType.NVarChar, 1400).Value = LicenseInfo("License")
                Command.Parameters.Add("@mlicense_type", SqlDbType.Int).Value = LicenseInfo("Type")
                conn.Open()

                Command.ExecuteNonQuery()
            End Using
        Finally
            LicenseManager.LicenseManager.Reset(Me.m_RequestInfo)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes one module license by id; deleting an id that does not exist affects no rows and
    ''' raises no error. Cache flush and license reset work as in AddModuleLicense.
    ''' </summary>
    Public Sub DeleteModuleLicenseByID(ByVal LicenseId As Long)
        Try
            m_Shared_SiteVariables = Nothing 'flush this instance of shared

            Using conn As New SqlConnection(m_RequestInfo.ConnectionString), Command As New SqlCommand("DELETE FROM module_licenses WHERE mlicense_id=@mlicense_id", conn)
                Command.CommandType = CommandType.Text
                Command.Parameters.Add("@mlicense_id", SqlDbType.BigInt).Value = LicenseId

                conn.Open()

                Command.ExecuteNonQuery()
            End Using
        Finally
            LicenseManager.LicenseManager.Reset(Me.m_RequestInfo)
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites the license text and type of the row whose id is LicenseInfo("ID"), with the same
    ''' cache flush and license reset.
    ''' </summary>
    Public Sub UpdateModuleLicense(ByVal LicenseInfo As Hashtable)
        Try
            m_Shared_SiteVariables = Nothing 'flush this instance of shared

            Using conn As New SqlConnection(m_RequestInfo.ConnectionString), Command As New SqlCommand("UPDATE module_licenses SET module_license = @module_license,mlicense_type=@mlicense_type WHERE mlicense_id = @mlicense_id", conn)
                Command.CommandType = CommandType.Text
                ' The license text passes through GetDbString with -1 and True before being
                ' written.
                Command.Parameters.Add("@module_license", SqlDbType.NVarChar, 1400).Value = EkFunctions.GetDbString(CType(LicenseInfo("License"), String), -1, True)
                Command.Parameters.Add("@mlicense_type", SqlDbType.Int).Value = LicenseInfo("Type")
                Command.Parameters.Add("@mlicense_id", SqlDbType.Int).Value = LicenseInfo("ID")
                conn.Open()

                Command.ExecuteNonQuery()
            End Using
        Finally
            LicenseManager.LicenseManager.Reset(Me.m_RequestInfo)
        End Try
    End Sub

#End Region
#Region "Multi Site"
    ''' <summary>
    ''' Maps each site returned by cms_GetSites to its name, keyed by the id in the first column.
    ''' </summary>
    Public Function GetSiteList() As Dictionary(Of Long, String)
        Dim dictionary As New Dictionary(Of Long, String)
        Dim strFolderName As String = String.Empty
        Dim FolderId As Long = 0

        Using conn As DbConnection = GetDBConnection(), command As DbCommand = GetDBCommand(conn, "cms_GetSites")
            command.CommandType = CommandType.StoredProcedure
            conn.Open()

            Using reader As DbDataReader = command.ExecuteReader()
                While (reader.Read())
                    ' Columns are read by position: 0 is the id (0 when unreadable) and 1 is the
                    ' name.
                    FolderId = EkFunctions.ReadDbLongNumber(reader(0), 0)
                    strFolderName = EkFunctions.GetDbString(CStr(reader(1)), -1, True)
                    ' Dictionary.Add throws on a repeated id, so a procedure returning the same
                    ' site twice makes the whole call fail.
                    dictionary.Add(FolderId, strFolderName)
                End While
            End Using
        End Using
        Return (dictionary)
    End Function

    ''' <summary>
    ''' Returns every row of SiteView as FolderData, cached in the application cache under
    ''' JallavikSiteList. The cached list itself is returned, so every caller shares one instance
    ''' until it expires.
    ''' </summary>
    Public Function GetSites() As List(Of FolderData)
        Dim dictionary As New List(Of FolderData)()
        ' 15 * 60 = 900 is the duration handed to ApplicationCache.Insert for this list.
        Dim DataCache As Double = 15 * 60
        Dim data As FolderData = Nothing
        Dim strFolderName As String = String.Empty
        Dim strDomainProduction As String = String.Empty
        Dim strDomainStaging As String = String.Empty

        If (Jallavik.Cms.Common.Cache.ApplicationCache.Get(Of Object)("JallavikSiteList") Is Nothing) Then
            Using conn As DbConnection = GetDBConnection(), command As DbCommand = conn.CreateCommand()
                command.CommandText = "Select SiteId, SiteName, FolderName, DomainStaging from SiteView"
                conn.Open()

                Using reader As DbDataReader = command.ExecuteReader()
                    While (reader.Read())
                        data = New FolderData()
                        data.Id = EkFunctions.ReadDbLongNumber(reader(0), 0)
                        ' SiteName fills DomainProduction and FolderName fills Name; DomainStaging
                        ' is read with ReadDbString because it may be null.
                        strDomainProduction = EkFunctions.GetDbString(CStr(reader(1)), -1, True)
                        strFolderName = EkFunctions.GetDbString(CStr(reader(2)), -1, True)
                        strDomainStaging = EkFunctions.ReadDbString(reader(3))
                        data.DomainProduction = strDomainProduction
                        data.Name = strFolderName
                        data.DomainStaging = strDomainStaging
                        dictionary.Add(data)
                    End While
                End Using
            End Using
            ' The list is cached even when SiteView is empty, so an empty result is also reused
            ' until it expires.
            Jallavik.Cms.Common.Cache.ApplicationCache.Insert("JallavikSiteList", dictionary, DataCache)
        Else
            dictionary = CType(Jallavik.Cms.Common.Cache.ApplicationCache.Get(Of Object)("JallavikSiteList"), List(Of FolderData))
        End If
        Return dictionary
    End Function

    ''' <summary>
    ''' True when SiteView has more than one row. The flag is cached application-wide for the same
    ''' 900 used by GetSites, so a newly added site can take that long to show.
    ''' </summary>
    Public Function IsMultiSite() As Boolean
        Dim blnIsMultiSite As Boolean = False
        Dim intFolders As Integer = 0
        Dim DataCache As Double = 15 * 60

        If (Jallavik.Cms.Common.Cache.ApplicationCache.Get(Of Object)("IsMultiSite") Is Nothing) Then
            Using conn As DbConnection = GetDBConnection(), command As DbCommand = conn.CreateCommand()
                command.CommandText = "Select Count(*) from SiteView"
                conn.Open()

                intFolders = EkFunctions.ReadDbWholeNumber(command.ExecuteScalar())
            End Using

            If (intFolders > 1) Then
                blnIsMultiSite = True
            End If
            Jallavik.Cms.Common.Cache.ApplicationCache.Insert("IsMultiSite", blnIsMultiSite, DataCache)
        Else
            ' A cached value is boxed as Object and converted back with CBool.
            blnIsMultiSite = CBool(Jallavik.Cms.Common.Cache.ApplicationCache.Get(Of Object)("IsMultiSite"))
        End If
        Return (blnIsMultiSite)
    End Function

    ''' <summary>
    ''' Resolves a host name to a site id through the database function cms_GetSiteId, caching each
    ''' host's answer application-wide.
    ''' </summary>
    Public Function GetSiteId(ByVal hostName As String) As Long
        Dim SiteID As Long = 0
        Dim DataCache As Double = 15 * 60

        ' The cache key is built per host from "SiteID::" plus the host name, so every distinct
        ' host has its own entry.
        If (Jallavik.Cms.Common.Cache.ApplicationCache.Get(Of Object)(Jallavik.Cms.Common.Cache.CacheHelper.MakeUniqueKey(("SiteID::" + hostName), "EkSiteRW")) Is Nothing) Then
            Using conn As SqlConnection = New SqlConnection(m_RequestInfo.ConnectionString), Command As SqlCommand = conn.CreateCommand()
                Command.CommandText = "Select dbo.cms_GetSiteId(@Host)"
                Command.CommandType = CommandType.Text
                Command.Parameters.Add("@Host", SqlDbType.NVarChar).Value = hostName
                conn.Open()

                ' A null or unreadable result becomes 0 through the fallback passed to
                ' ReadDbLongNumber.
                SiteID = EkFunctions.ReadDbLongNumber(EkFunctions.ReadDbLong(Command.ExecuteScalar()), 0)
            End Using

            ' A result of 0 is cached too, so an unknown host is not re-queried until its entry
            ' expires.
            Jallavik.Cms.Common.Cache.ApplicationCache.Insert(Jallavik.Cms.Common.Cache.CacheHelper.MakeUniqueKey(("SiteID::" + hostName), "EkSiteRW"), SiteID, DataCache)
        Else
            SiteID = Jallavik.Cms.Common.Cache.ApplicationCache.Get(Of Long)(Jallavik.Cms.Common.Cache.CacheHelper.MakeUniqueKey(("SiteID::" + hostName), "EkSiteRW"))
        End If

        Return SiteID
    End Function

    ''' <summary>
    ''' Lists visible root folders (parent_id 0, folder_id not 0, folder_type 2) that have both a
    ''' production and a staging domain. Each becomes a FolderDomainData with name and both domains.
    ''' </summary>
    Public Function GetMultiSiteList() As List(Of FolderDomainData)
        Dim data As FolderDomainData = Nothing
        Dim strFolderName As String = String.Empty
        Dim strDomainProduction As String = String.Empty
        Dim strDomainStaging As String = String.Empty
        Dim lstFolderDomainData As New List(Of FolderDomainData)

        Using conn As DbConnection = GetDBConnection(), command As DbCommand = conn.CreateCommand()
            'root folders, sites
            command.CommandText = "select folder_name ,staginghost_domain_name,productionhost_domain_name from content_folder_tbl where hidden =0 and folder_id<>0 and parent_id=0 and folder_type=2 and isnull(productionhost_domain_name ,'')<>'' and isnull(staginghost_domain_name ,'')<>''"
            conn.Open()

            Using reader As DbDataReader = command.ExecuteReader()
                While (reader.Read())
                    data = New FolderDomainData()
                    strFolderName = EkFunctions.GetDbString(CStr(reader(0)), -1, True)
                    strDomainStaging = EkFunctions.ReadDbString(reader(1))
                    ' The production domain goes through GetDbString while the staging domain is
                    ' read directly, so the two may be normalised differently.
                    strDomainProduction = EkFunctions.GetDbString(CStr(reader(2)), -1, True)
                    data.Name = strFolderName
                    data.DomainStaging = strDomainStaging
                    data.DomainProduction = strDomainProduction
                    lstFolderDomainData.Add(data)
                End While
            End Using
        End Using
        Return lstFolderDomainData
    End Function

    Public Function GetRegEx(ByVal DomainUrl As String) As Regex
        Dim strPattern As String = String.Empty
        strPattern = "(?<protocol>http[s]?\:\/\/)" + DomainUrl.Replace(".", "\.")
        ' IgnorePatternWhitespace drops unescaped spaces in the domain from the match, and
        ' Compiled builds a new compiled regex on every call.
        Return (New Regex(strPattern, RegexOptions.Compiled Or RegexOptions.CultureInvariant Or RegexOptions.IgnorePatternWhitespace Or RegexOptions.IgnoreCase))
    End Function

    ''' <summary>
    ''' Both branches return the same root-folder domain list: True runs the query inline and False
    ''' delegates to the parameterless overload. Either way the caller gets a new list.
    ''' </summary>
    Public Function GetMultiSiteList(ByVal RevertLinks As Boolean) As List(Of FolderDomainData)
        Dim data As FolderDomainData = Nothing
        Dim strFolderName As String = String.Empty
        Dim strDomainProduction As String = String.Empty
        Dim strDomainStaging As String = String.Empty
        Dim lstFolderDomainData As List(Of FolderDomainData) = Nothing

        If RevertLinks Then
            lstFolderDomainData = New List(Of FolderDomainData)
            Using conn As DbConnection = GetDBConnection(), command As DbCommand = conn.CreateCommand()
                'root folders, sites
                command.CommandText = "select folder_name ,staginghost_domain_name,productionhost_domain_name from content_folder_tbl where hidden =0 and folder_id<>0 and parent_id=0 and folder_type=2 and isnull(productionhost_domain_name ,'')<>'' and isnull(staginghost_domain_name ,'')<>''"
                conn.Open()

                Using reader As DbDataReader = command.ExecuteReader()
                    While (reader.Read())
                        data = New FolderDomainData()
                        strFolderName = EkFunctions.GetDbString(CStr(reader(0)), -1, True)
                        strDomainStaging = EkFunctions.ReadDbString(reader(1))
                        strDomainProduction = EkFunctions.GetDbString(CStr(reader(2)), -1, True)
                        data.Name = strFolderName
                        data.DomainStaging = strDomainStaging
                        data.DomainProduction = strDomainProduction
                        lstFolderDomainData.Add(data)
                    End While
                End Using
            End Using
            Return lstFolderDomainData
        Else
            Return (GetMultiSiteList())
        End If
    End Function
#End Region

#Region "Sync Review/Conflict"

    ''' <summary>
    ''' Convert.ToBoolean turns the unreviewed-row count into True for any non-zero count.
    ''' </summary>
    Public Function IsSyncReviewPending() As Boolean
        Return Convert.ToBoolean(ExecSQLReturnValue("select count(*) from sync_resolve_tbl where reviewed=0", Nothing))
    End Function

    ''' <summary>
    ''' Reads sync conflicts from cms_getsyncconflictdata for one object type and review state;
    ''' objectType -1 is the value the public overload sends for all types.
    ''' </summary>
    Private Function GetSyncConflictList(ByVal objectType As Integer, ByVal reviewed As Boolean) As List(Of SyncResolveData)
        Dim resultList As New List(Of SyncResolveData)
        Dim procName As String = "cms_getsyncconflictdata"
        Using conn As DbConnection = GetDBConnection(), command As DbCommand = GetDBCommand(conn, procName)
            ' objecttype is sent as a 16-bit value, so the integer must fit in Int16.
            command.Parameters.Add(SqlDbParameter.SqlInParameter("objecttype", objectType, DbType.Int16, 2))
            command.Parameters.Add(SqlDbParameter.SqlInParameter("reviewed", reviewed, DbType.Boolean, 1))
            conn.Open()
            Using reader As DbDataReader = command.ExecuteReader()
                While (reader.Read())
                    resultList.Add(New SyncResolveData(EkFunctions.ReadDbLongNumber(reader("objectid"), 0), _
                                                       CType(EkFunctions.ReadDbWholeNumber(reader("objecttype")), EkEnumeration.SyncConflictTypes), _
                                                       EkFunctions.ReadDbString(reader("objectname")), _
                                                       EkFunctions.ReadDbBool(reader("reviewed"))))
                End While
            End Using
        End Using
        Return resultList
    End Function

    ''' <summary>
    ''' Passes -1 as the object type and leaves the matching to the procedure.
    ''' </summary>
    Public Function GetSyncConflictList(ByVal reviewed As Boolean) As List(Of SyncResolveData)
        Return GetSyncConflictList(-1, reviewed)
    End Function

    ''' <summary>
    ''' Converts the enum to its integer value and shares the private overload.
    ''' </summary>
    Public Function GetSyncConflictList(ByVal objectType As EkEnumeration.SyncConflictTypes, ByVal reviewed As Boolean) As List(Of SyncResolveData)
        Return GetSyncConflictList(CInt(objectType), reviewed)
    End Function

    ''' <summary>
    ''' Writes the reviewed flag of each item over one open connection, running one UPDATE per item
    ''' with no enclosing transaction, so a failure partway leaves the earlier items updated. An
    ''' empty list opens no connection.
    ''' </summary>
    Public Sub UpdateConflictReview(ByVal data As List(Of SyncResolveData))
        If (data.Count > 0) Then
            Using conn As DbConnection = GetDBConnection(), command As DbCommand = GetInitializedDBCommand(conn)
                command.CommandText = "update sync_resolve_tbl set reviewed=@reviewed,date_modified=GETUTCDATE() where objectid=@objectid and objecttype=@objecttype"
                command.CommandType = CommandType.Text
                conn.Open()
                For Each item As SyncResolveData In data
                    ' Parameters are rebuilt for every item because the same command object is
                    ' reused across the loop.
                    command.Parameters.Clear()
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("objectid", item.ObjectId, DbType.Int64, 8))
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("objecttype", item.ObjectType, DbType.Int16, 2))
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("reviewed", item.Reviewed, DbType.Boolean, 1))
                    command.ExecuteNonQuery()
                Next
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Runs sync_replicatepostprocess with no parameters and ignores any result.
    ''' </summary>
    Public Sub ResolveSyncConflicts()
        Using conn As DbConnection = GetDBConnection(), command As DbCommand = GetDBCommand(conn, "sync_replicatepostprocess")
            conn.Open()
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Returns the boolean from the database function dbo.DuplicateExists.
    ''' </summary>
    Public Function SyncConflictsExist() As Boolean
        Dim returnVal As Boolean = False
        Using conn As DbConnection = GetDBConnection(), command As DbCommand = GetInitializedDBCommand(conn)
            command.CommandText = "SELECT dbo.DuplicateExists() as ReturnValue"
            command.CommandType = CommandType.Text
            conn.Open()
            returnVal = EkFunctions.ReadDbBool(command.ExecuteScalar())
        End Using
        Return returnVal
    End Function

    Public Function IsValidVersion() As Boolean
        Const validMajor As Integer = 9
        Const validBuild As Integer = 3042

        Dim returnVal As Boolean = False
        Using conn As DbConnection = GetDBConnection(), command As DbCommand = GetInitializedDBCommand(conn)
            command.CommandText = "SELECT  @@microsoftversion/power(2,24),SERVERPROPERTY('productversion'), SERVERPROPERTY ('productlevel'), SERVERPROPERTY ('edition')"
            conn.Open()
            Using dr As DbDataReader = command.ExecuteReader()
                If dr.Read Then
                    Dim major As Integer = EkFunctions.ReadDbWholeNumber(dr(0))
                    Dim version As String() = EkFunctions.ReadDbString(dr(1)).Split(".")
                    ' Traces: major 9 with "9.00.3042.00" gives build 3042 and True;
                    ' "9.00.2047.00" gives False; major 10 is True whatever the build.
                    If (major > validMajor) OrElse (major = validMajor AndAlso Convert.ToInt32(version(2)) >= validBuild) Then
                        returnVal = True
                    End If
                End If
            End Using
        End Using
        Return returnVal
    End Function

    ''' <summary>
    ''' Fills a DataSet from a stored procedure named after the table. "content" calls
    ''' sync_getlastsynchedcontentrows.
    ''' </summary>
    Public Function GetAllSynchedRows(ByVal tableName As String) As DataSet
        Dim returnDS As New DataSet
        Dim cmd As String = "sync_getlastsynched" + tableName + "rows"
        Dim dataAdapter As DbDataAdapter = Provider.CreateDataAdapter()
        Using conn As DbConnection = GetDBConnection(), command As DbCommand = GetDBCommand(conn, cmd)
            conn.Open()
            ' The adapter runs on the connection opened above; it does not close a connection it
            ' did not open, so the Using block closes it.
            dataAdapter.SelectCommand = command
            dataAdapter.Fill(returnDS)
        End Using
        Return returnDS
    End Function

    ''' <summary>
    ''' Returns every sync log entry from cms_getallsynclog, each mapped by GetLogDataFromReader, so
    ''' that procedure must return the columns the mapper reads.
    ''' </summary>
    Public Function GetSyncLog() As List(Of SyncLogData)
        Dim returnList As New List(Of SyncLogData)
        Using conn As DbConnection = GetDBConnection(), command As DbCommand = GetDBCommand(conn, "cms_getallsynclog")
            conn.Open()
            Using reader As DbDataReader = command.ExecuteReader()
                While (reader.Read())
                    returnList.Add(GetLogDataFromReader(reader))
                End While
            End Using
        End Using

        Return returnList
    End Function

    ''' <summary>
    ''' Loads one sync log entry joined to its scheduler row. An unknown id returns a new, unfilled
    ''' SyncLogData rather than Nothing.
    ''' </summary>
    Public Function GetSyncLog(ByVal logId As Integer) As SyncLogData
        Dim returnData As New SyncLogData
        Dim sql As String = "select si.sync_profile_id,si.sync_log_id,si.sync_provider_type,si.sync_changes_applied,si.sync_changes_failed,si.sync_changes_total,si.sync_user_id,si.date_created,"
        sql += "si.sync_start_time,si.sync_end_time,si.sync_scope_position,si.sync_scope_id,si.sync_scope_conflict,si.sync_scope_direction,s.schedulename,s.parentsyncid  from scope_loginfo si "
        ' The left join keeps log rows whose profile has no scheduler entry; their schedule name
        ' and parent id come back null.
        sql += "left join scheduler s on (s.scheduleid=si.sync_profile_id) where si.sync_log_id=@sync_log_id"

        Try
            Using conn As DbConnection = GetDBConnection(), command As DbCommand = GetInitializedDBCommand(conn)
                command.CommandText = sql
                command.CommandType = CommandType.Text
                command.Parameters.Add(SqlDbParameter.SqlInParameter("sync_log_id", logId, DbType.Int32, 4))
                conn.Open()
                Using reader As DbDataReader = command.ExecuteReader()
                    If reader.Read Then
                        returnData = GetLogDataFromReader(reader)
                    End If
                End Using
            End Using
        Catch ex As Exception
            ' Errors go to EkException.ThrowException.
            EkException.ThrowException(ex)
        End Try

        Return returnData
    End Function

    ''' <summary>
    ''' Maps the current reader row to SyncLogData; the reader must supply every column named here,
    ''' including schedulename and parentsyncid.
    ''' </summary>
    Private Function GetLogDataFromReader(ByVal reader As DbDataReader) As SyncLogData
        Dim returnData As New SyncLogData
        returnData.ProfileId = EkFunctions.ReadDbLongNumber(reader("sync_profile_id"), 0)
        ' For a schedule whose parentsyncid is "0", schedulename is treated as a connection string
        ' and only its database name is shown. Other schedules show schedulename unchanged.
        If ((Not reader("parentsyncid") Is Nothing) AndAlso (EkFunctions.ReadDbString(reader("parentsyncid")).ToString.Trim = "0")) Then
            returnData.ProfileName = GetDBNameFromConnectionString(EkFunctions.ReadDbString(reader("schedulename")))
        Else
            returnData.ProfileName = EkFunctions.ReadDbString(reader("schedulename"))
        End If
        returnData.LogId = EkFunctions.ReadDbWholeNumber(reader("sync_log_id"))
        returnData.SyncType = EkFunctions.ReadDbString(reader("sync_provider_type"))
        returnData.TotalChanges = EkFunctions.ReadDbWholeNumber(reader("sync_changes_total"))
        returnData.AppliedChanges = EkFunctions.ReadDbWholeNumber(reader("sync_changes_applied"))
        returnData.SkippedChanges = EkFunctions.ReadDbWholeNumber(reader("sync_changes_failed"))
        returnData.SyncDate = EkFunctions.ReadDbDate(reader("date_created"))
        returnData.UserId = EkFunctions.ReadDbLong(reader("sync_user_id"))
        returnData.SyncStartTime = EkFunctions.ReadDbDate(reader("sync_start_time"))
        returnData.SyncEndTime = EkFunctions.ReadDbDate(reader("sync_end_time"))
        returnData.SyncScopePosition = EkFunctions.ReadDbWholeNumber(reader("sync_scope_position"))
        returnData.SyncScopeId = EkFunctions.ReadDbString(reader("sync_scope_id"))
        ' The sync_scope_conflict bytes are decoded as UTF-8; a NULL gives an empty string.
        Dim scopeConflictBytes As Byte() = TryCast(reader("sync_scope_conflict"), Byte())
        returnData.SyncScopeConflict = If(scopeConflictBytes IsNot Nothing, System.Text.Encoding.UTF8.GetString(scopeConflictBytes), String.Empty)
        returnData.SyncDirection = EkFunctions.ReadDbWholeNumber(reader("sync_scope_direction"))
        Return returnData
    End Function

    ''' <summary>
    ''' Returns the name column of every row from cms_getallcustomentities.
    ''' </summary>
    Public Function GetAllCustomEntities() As List(Of String)
        Dim resultList As New List(Of String)
        Using conn As DbConnection = GetDBConnection(), command As DbCommand = GetDBCommand(conn, "cms_getallcustomentities")
            conn.Open()
            Using reader As DbDataReader = command.ExecuteReader()
                While (reader.Read())
                    resultList.Add(EkFunctions.ReadDbString(reader("name")))
                End While
            End Using
        End Using
        Return resultList
    End Function

    ''' <summary>
    ''' Extracts the database keyword from a connection string and otherwise returns the input
    ''' unchanged. "Data Source=s;Database=cms" gives "cms"; a string with no database key, or one
    ''' that fails to parse, comes back as given.
    ''' </summary>
    Private Function GetDBNameFromConnectionString(ByVal connString As String) As String
        Dim returnVal As String = connString
        Try
            Dim bldr As New DbConnectionStringBuilder
            bldr.ConnectionString = connString
            ' The DbConnectionStringBuilder indexer throws for an absent key, which the Catch
            ' below turns into returning the original string.
            If bldr("database") IsNot Nothing AndAlso bldr("database").ToString.Length > 0 Then
                returnVal = bldr("database").ToString
            Else
                returnVal = connString
            End If
        Catch ex As Exception
            returnVal = connString
        End Try
        Return returnVal
    End Function

#End Region
#Region "Workflow"


    ''' <summary>
    ''' Returns the type_name for a workflow type id; Convert.ToString turns a missing row (Nothing)
    ''' into an empty string.
    ''' </summary>
    Public Function GetWorkflowType(ByVal flowType As EkEnumeration.WorkflowType) As String
        Dim sql As String = String.Empty
        Dim Params As New List(Of SqlParameter)
        ' The enum is sent as a 64-bit parameter named typeId, matching @typeId in the query.
        Params.Add(SqlDbParameter.SqlInParameter("typeId", flowType, DbType.Int64, 8))
        Return (Convert.ToString(ExecSQLReturnValue("select type_name from workflowtypes where type_id=@typeId", Params)))
    End Function

    ''' <summary>
    ''' Renames a workflow type through cms_WorkflowType_Update, building the connection and command
    ''' directly from the provider instead of through GetDBCommand, so Me.Command is left untouched.
    ''' </summary>
    Public Sub UpdateWorkflowType(ByVal typeName As String, ByVal flowType As EkEnumeration.WorkflowType)
        Dim strCommand As String = "cms_WorkflowType_Update"
        Using connection As DbConnection = Provider.CreateConnection()
            Using command As DbCommand = Provider.CreateCommand()
                connection.ConnectionString = m_RequestInfo.ConnectionString
                command.Connection = connection
                command.CommandText = strCommand
                command.CommandType = CommandType.StoredProcedure
                command.Parameters.Clear()
                ' The type_name parameter is sized to the new name's length, so typeName must not
                ' be Nothing.
                command.Parameters.Add(SqlDbParameter.SqlInParameter("type_name", typeName, DbType.String, typeName.Length))
                command.Parameters.Add(SqlDbParameter.SqlInParameter("type_id", flowType, DbType.Int16, flowType))
                connection.Open()
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

#End Region
End Class
