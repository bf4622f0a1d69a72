' Reads the CMS approval-chain tables and returns each row as a VB Collection keyed by field name,
' with database nulls turned into empty strings. Plain SQL queries go through
' m_RequestInfo.ConnectionString, and the stored-procedure calls use GetDBConnection and
' GetDBCommand. Most readers first check EnsureValidLanguage, and m_RequestInfo.ContentLanguage of
' -1 means no language filter is added. GetItemApprovals runs one query per result row to add user
' or group names. For content, it then replaces one approver with the escalation approver taken
' from the advanced-workflow helpers.
Imports Jallavik.Cms.Common
Imports System.Data.SqlClient
Imports System.Data.Common


#Region "partial class EkContentRW"

Partial Public Class EkContentRW
    Inherits EkModuleRW

#Region "Members"
    'Request Information Object
#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Returns one inner Collection per distinct language, each holding a Long under
    ''' "ApprovalLanguage". The outer Collection has no keys, so callers index it by 1-based
    ''' position.
    ''' </summary>
    Public Function GetDistinctApprovalLanguages(Optional ByVal userId As Long = 0) As Collection
        Dim Result As New Collection
        Dim sSql As String

        Try
            ' DISTINCT applies to approval_language alone, so a language used by many approval
            ' rows appears once.
            sSql = "SELECT DISTINCT approval_language FROM approval_tbl"
            Using dbConnection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using dbCommand As New SqlCommand
                    dbCommand.CommandType = CommandType.Text

                    ' A userId of 0 or any negative value adds no WHERE clause, so the result
                    ' covers languages for all users.
                    If (userId > 0) Then
                        dbCommand.Parameters.Add("@userId", SqlDbType.BigInt).Value = userId
                        sSql &= " where user_id=@userId"
                    End If

                    dbCommand.CommandText = sSql
                    dbCommand.Connection = dbConnection
                    dbConnection.Open()

                    Using dbReader As SqlDataReader = dbCommand.ExecuteReader()
                        While dbReader.Read()
                            Dim oCollection As New Collection
                            oCollection.Add(CLng(dbReader.Item("approval_language")), "ApprovalLanguage")
                            Result.Add(oCollection)
                            oCollection = Nothing
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Lists only approval rows assigned to a user group. Each row becomes a Collection keyed
    ''' ApprovalID, FolderID and UserGroupID.
    ''' </summary>
    Public Function GetAllGroupAprListv2_0() As Collection
        Dim Result As New Collection
        Dim sSql As String

        Try
            sSql = "SELECT approval_id, folder_id, usergroup_id FROM approval_tbl WHERE usergroup_id IS NOT NULL"
            Using dbConnection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using myCommand As New SqlCommand(sSql, dbConnection)
                    myCommand.CommandType = CommandType.Text

                    dbConnection.Open()

                    Using myReader As SqlDataReader = myCommand.ExecuteReader()
                        While (myReader.Read())
                            Dim oCollection As New Collection
                            oCollection.Add(Convert.ToInt64(myReader("approval_id")), "ApprovalID")
                            ' A null folder_id is stored as "" rather than a number, so callers
                            ' must check the value's type before treating FolderID as a Long.
                            If IsDBNull(myReader("folder_id")) Then
                                oCollection.Add("", "FolderID")
                            Else
                                oCollection.Add(Convert.ToInt64(myReader("folder_id")), "FolderID")
                            End If
                            oCollection.Add(Convert.ToInt64(myReader("usergroup_id")), "UserGroupID")
                            Result.Add(oCollection)
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return Result
    End Function


    ''' <summary>
    ''' Returns every approval row for the given user, with ApprovalID, FolderID, ContentID and
    ''' ContentLanguage keys. Null columns become "".
    ''' </summary>
    Public Function GetAprListForUserv2_0(ByVal uID As Long) As Collection
        Dim Result As New Collection
        Dim sSql As String

        Try
            ' When EnsureValidLanguage returns False, no query runs and an empty Collection is
            ' returned, not Nothing.
            If EnsureValidLanguage() Then
                sSql = "SELECT approval_id, folder_id, content_id, content_language FROM approval_tbl WHERE user_id = @user_id"
                Using dbConnection As New SqlConnection(m_RequestInfo.ConnectionString)
                    Using myCommand As New SqlCommand(sSql, dbConnection)
                        myCommand.CommandType = CommandType.Text

                        myCommand.Parameters.Add("@user_id", SqlDbType.BigInt).Value = uID

                        dbConnection.Open()
                        Using myReader As SqlDataReader = myCommand.ExecuteReader()

                            While (myReader.Read())
                                Dim oCollection As New Collection
                                oCollection.Add(Convert.ToInt64(myReader("approval_id")), "ApprovalID")
                                If IsDBNull(myReader("folder_id")) Then
                                    oCollection.Add("", "FolderID")
                                Else
                                    oCollection.Add(Convert.ToInt64(myReader("folder_id")), "FolderID")
                                End If

                                If IsDBNull(myReader("content_id")) Then
                                    oCollection.Add("", "ContentID")
                                Else
                                    oCollection.Add(Convert.ToInt64(myReader("content_id")), "ContentID")
                                End If

                                If IsDBNull(myReader("content_language")) Then
                                    oCollection.Add("", "ContentLanguage")
                                Else
                                    ' ContentLanguage is stored as an Integer here, while
                                    ' GetItemApprovals stores the same column as a Long.
                                    oCollection.Add(CInt(myReader("content_language")), "ContentLanguage")
                                End If

                                Result.Add(oCollection)
                            End While
                        End Using
                    End Using
                End Using
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Reads the approval status of one content item. The result holds UserGroupID, UserID,
    ''' ApprovedIDs and ChainIndex, or is empty when no status row exists or the language check
    ''' fails.
    ''' </summary>
    Public Function GetApprovalState(ByVal cId As Long) As Collection
        Dim result As Collection = New Collection
        Dim sSql As String
        Dim dbConnection As SqlConnection
        Dim dbCommand As SqlCommand, dbReader As SqlDataReader

        Try
            If (EnsureValidLanguage()) Then
                sSql = "SELECT user_id, group_id, approved_ids, chain_index FROM approval_status_tbl WHERE content_id = @content_id"
                ' With ContentLanguage -1 the status row is matched on content_id alone. Otherwise
                ' it must also match the request language.
                If (m_RequestInfo.ContentLanguage <> -1) Then
                    sSql = sSql & " AND content_language=@content_language"
                End If

                dbConnection = New SqlConnection(m_RequestInfo.ConnectionString)

                Using (dbConnection)
                    dbCommand = New SqlCommand(sSql, dbConnection)
                    Using (dbCommand)
                        dbCommand.CommandType = CommandType.Text
                        dbCommand.Parameters.Add("@content_id", SqlDbType.BigInt).Value = cId
                        ' The language parameter is added in both cases. When the SQL has no
                        ' @content_language placeholder, the value is simply unused.
                        dbCommand.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                        dbConnection.Open()

                        dbReader = dbCommand.ExecuteReader()
                        Using (dbReader)
                            ' Only the first matching row is read, and any further rows are
                            ' ignored. With no row, nothing is added and callers get an empty
                            ' Collection.
                            If (dbReader.Read()) Then
                                ' A positive group_id makes the step a group step. A null, zero or
                                ' negative group_id makes it a user step. The key not chosen is
                                ' set to "", so both keys are present whenever a row was read.
                                If (IsDBNull(dbReader("group_id")) OrElse EkFunctions.ReadDbLongNumber(dbReader("group_id"), 0) <= 0) Then
                                    result.Add("", "UserGroupID")
                                    result.Add(Convert.ToInt64(dbReader("user_id")), "UserID")
                                Else
                                    result.Add(Convert.ToInt64(dbReader("group_id")), "UserGroupID")
                                    result.Add("", "UserID")
                                End If

                                If (IsDBNull(dbReader("approved_ids"))) Then
                                    result.Add("", "ApprovedIDs")
                                Else
                                    result.Add(EkFunctions.ReadDbString(dbReader("approved_ids")), "ApprovedIDs")
                                End If

                                ' A null chain_index is reported as 0, the same value a stored 0
                                ' would give.
                                If (IsDBNull(dbReader("chain_index"))) Then
                                    result.Add(0, "ChainIndex")
                                Else
                                    result.Add(CInt(dbReader("chain_index")), "ChainIndex")
                                End If

                            End If
                        End Using
                    End Using
                End Using
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Finds the CONTENT IDs whose approval chains are affected by deleting the given group.
    ''' </summary>
    Public Function GetApprovalChainsAffectedByGroupDeletes(ByVal groupId As Long) As Long()
        ' Collects only content IDs. Rows whose status has already moved past the group's position
        ' are adjusted in place and left out of the result.
        Dim results As New List(Of Long)
        Try
            Using con As DbConnection = GetDBConnection()
                Using cmd As DbCommand = GetDBCommand(con, "cms_getapp_affected")
                    ' The group id goes to the procedure as a 64-bit value of size 8, matching the
                    ' Long argument.
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("groupid", groupId, DbType.Int64, 8))
                    con.Open()
                    Using reader As DbDataReader = cmd.ExecuteReader()
                        While (reader.Read)
                            Dim currentChainIndex As Integer = EkFunctions.ReadDbWholeNumber(reader("chain_index"))
                            Dim currentOrder As Integer = EkFunctions.ReadDbWholeNumber(reader("approval_order"))
                            ' Example: chain_index 3 with approval_order 2 takes the update
                            ' branch, and status rows above 2 are shifted down. chain_index 2 with
                            ' approval_order 2, or anything lower, puts the content_id in the
                            ' result instead.
                            If (currentChainIndex > currentOrder) Then
                                'Adjusts the approval_status index.
                                Dim contentId As Long = EkFunctions.ReadDbLongNumber(reader("content_id"), 0)
                                Dim contentLanguage As Integer = EkFunctions.ReadDbWholeNumber(reader("content_language"))
                                ' A separate SqlConnection is opened because the outer connection
                                ' is still busy with the open reader. Without multiple active
                                ' result sets it could not run a second command.
                                Using dbConnection As New SqlConnection(m_RequestInfo.ConnectionString)
                                    ' Each status row for this content and language whose
                                    ' chain_index is above the group's approval_order is
                                    ' decremented by one. For example, 3 becomes 2 when
                                    ' approval_order is 2. The update runs once per qualifying
                                    ' reader row, so two such rows for the same content shift it
                                    ' twice.
                                    Using myCommand As New SqlCommand("UPDATE approval_status_tbl SET chain_index = chain_index - 1 WHERE chain_index > @chain_index AND content_id = @content_id AND content_language = @content_language", dbConnection)
                                        myCommand.CommandType = CommandType.Text
                                        myCommand.Parameters.Add("@chain_index", SqlDbType.Int).Value = currentOrder
                                        myCommand.Parameters.Add("@content_id", SqlDbType.BigInt).Value = contentId
                                        myCommand.Parameters.Add("@content_language", SqlDbType.Int).Value = contentLanguage
                                        dbConnection.Open()
                                        myCommand.ExecuteNonQuery()
                                    End Using
                                End Using
                            Else
                                ' A content_id that cannot be read as a number is recorded as 0.
                                results.Add(EkFunctions.ReadDbLongNumber(reader("content_id"), 0))
                            End If
                        End While
                    End Using
                End Using
            End Using

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return results.ToArray()
    End Function
    ''' <summary>
    ''' Runs the cms_delgrp_fapp stored procedure for the group. Any effect on folder approval
    ''' chains lives in that procedure.
    ''' </summary>
    Public Sub RemoveGroupFromFolderApprovalChains(ByVal groupId As Long)
        Try
            Using con As DbConnection = GetDBConnection()
                Using cmd As DbCommand = GetDBCommand(con, "cms_delgrp_fapp")
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("groupid", groupId, DbType.Int64, 8))
                    con.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            ' The exception is logged, then rethrown with a bare Throw, which keeps the original
            ' stack trace. Other methods here instead hand the exception to
            ' EkException.ThrowException.
            EkException.LogException(ex)
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Same pattern as the folder variant, but runs cms_delgrp_capp.
    ''' </summary>
    Public Sub RemoveGroupFromContentApprovalChains(ByVal groupId As Long)
        Try
            Using con As DbConnection = GetDBConnection()
                Using cmd As DbCommand = GetDBCommand(con, "cms_delgrp_capp")
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("groupid", groupId, DbType.Int64, 8))
                    con.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            EkException.LogException(ex)
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Returns the approval chain of a content item or folder in approval_order. Each entry is
    ''' keyed ContentID, ContentLanguage, FolderID, UserID, UserGroupID, ApprovalOrder and
    ''' ApprovalLanguage, plus name and domain keys added after a second lookup.
    ''' </summary>
    Public Function GetItemApprovals(ByVal ItemId As Long, ByVal RequestType As String) As Collection
        Dim Result As New Collection
        Dim UserTemp As New Collection
        Dim sSql As String
        Dim sTbl As String
        Dim sFld As String

        Try
            ' Unlike the other readers here, a failed language check returns Nothing, so callers
            ' must test for Nothing before reading Count.
            If (Not (EnsureValidLanguage())) Then
                Return Nothing
            End If

            ' The match ignores case. Any value other than "folder", including an empty string, is
            ' treated as content.
            Select Case LCase(RequestType)
                Case "content"
                    sFld = "content_id"
                    sTbl = "content"
                Case "folder"
                    sFld = "folder_id"
                    sTbl = "content_folder_tbl"
                Case Else
                    sFld = "content_id"
                    sTbl = "content"
            End Select

            ' sTbl and sFld are always one of the two literal pairs set above, so only those fixed
            ' names are concatenated into the SQL text.
            sSql = "SELECT distinct approval_tbl.usergroup_id, approval_tbl.user_id, approval_tbl.content_id,approval_tbl.content_language, approval_tbl.folder_id, approval_tbl.approval_order,approval_tbl.approval_language "
            sSql = sSql & " FROM " & sTbl & ", approval_tbl "
            sSql = sSql & " WHERE "
            ' With ContentLanguage -1, approval rows of every language are eligible. Otherwise
            ' only approvals in the request language are kept.
            If Not m_RequestInfo.ContentLanguage = -1 Then
                sSql = sSql + " ( approval_tbl.approval_language=@approval_language) AND "
            End If

            ' The WHERE clause has two OR branches on the same @id. The first matches approvals
            ' stored directly on an item that does not inherit permissions. The second matches
            ' approvals on the folder the item inherits from.
            sSql = sSql & "((" & sTbl & "." & sFld & " = @id "
            If sTbl = "content" Then
                ' For content, the approval language must equal the content row's language in both
                ' branches, so each language version gets only its own chain.
                sSql = sSql + " AND content.content_language= approval_tbl.approval_language "
            End If
            If sTbl = "content" And Not m_RequestInfo.ContentLanguage = -1 Then
                sSql = sSql + " AND content.content_language=@content_language"
            End If
            sSql = sSql & " AND " & sTbl & ".inherit_permissions = 0 AND " & sTbl & "." & sFld & " = approval_tbl." & sFld & " "

            sSql = sSql & ") OR (" & sTbl & "." & sFld & " = @id "

            If sTbl = "content" Then
                sSql = sSql + " AND content.content_language= approval_tbl.approval_language "
            End If
            If sTbl = "content" And Not m_RequestInfo.ContentLanguage = -1 Then
                sSql = sSql + " AND content.content_language=@content_language"
            End If

            ' In the inherited branch, approvals are joined through inherit_permissions_from to
            ' approval_tbl.folder_id rather than through the item's own id.
            sSql = sSql & " AND " & sTbl & ".inherit_permissions = 1 AND " & sTbl & ".inherit_permissions_from = approval_tbl.folder_id)"
            sSql = sSql & ") ORDER BY approval_order"

            Using dbConnection As New SqlConnection(m_RequestInfo.ConnectionString)
                Using myCommand As New SqlCommand(sSql, dbConnection)
                    myCommand.CommandType = CommandType.Text
                    myCommand.Parameters.Add("@id", SqlDbType.BigInt).Value = ItemId
                    ' The same request language is bound to two parameters. Each is referenced
                    ' only when the matching SQL fragment was appended.
                    myCommand.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    myCommand.Parameters.Add("@approval_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    dbConnection.Open()
                    Using myReader As SqlDataReader = myCommand.ExecuteReader()
                        While (myReader.Read())
                            If IsDBNull(myReader("content_id")) Then
                                UserTemp.Add("", "ContentID")
                            Else
                                UserTemp.Add(Convert.ToInt64(myReader("content_id")), "ContentID")
                            End If

                            If IsDBNull(myReader("content_language")) Then
                                UserTemp.Add("", "ContentLanguage")
                            Else
                                UserTemp.Add(CLng(myReader("content_language")), "ContentLanguage")
                            End If

                            If IsDBNull(myReader("folder_id")) Then
                                UserTemp.Add("", "FolderID")
                            Else
                                UserTemp.Add(Convert.ToInt64(myReader("folder_id")), "FolderID")
                            End If

                            If IsDBNull(myReader("user_id")) Then
                                UserTemp.Add("", "UserID")
                            Else
                                UserTemp.Add(Convert.ToInt64(myReader("user_id")), "UserID")
                            End If
                            If IsDBNull(myReader("usergroup_id")) Then
                                UserTemp.Add("", "UserGroupID")
                            Else
                                UserTemp.Add(Convert.ToInt64(myReader("usergroup_id")), "UserGroupID")
                            End If
                            ' approval_order is read without a null check, unlike the other
                            ' columns.
                            UserTemp.Add(CInt(myReader("approval_order")), "ApprovalOrder")
                            If IsDBNull(myReader("approval_language")) Then
                                UserTemp.Add("", "ApprovalLanguage")
                            Else
                                UserTemp.Add(CLng(myReader("approval_language")), "ApprovalLanguage")
                            End If

                            Result.Add(UserTemp)
                            ' A fresh Collection is created after each row, so every entry in
                            ' Result owns its own keyed values.
                            UserTemp = New Collection
                        End While
                    End Using
                End Using
            End Using

            ' Exit Try skips the name lookups when the chain is empty, but the escalation step
            ' below still runs for content.
            If (Result.Count = 0) Then Exit Try

            For i As Integer = 1 To Result.Count
                ' An entry with no user holds "" under UserID, which is not numeric, so it takes
                ' the group branch and is looked up by UserGroupID.
                If EkFunctions.IsNumeric(Result(i).Item("UserID")) Then
                    Try
                        sSql = "SELECT user_name,user_domain " & _
                               "FROM users WHERE user_id = @user_id"
                        Using dbConnection As New SqlConnection(m_RequestInfo.ConnectionString)
                            Using myCommand As New SqlCommand(sSql, dbConnection)
                                myCommand.CommandType = CommandType.Text
                                myCommand.Parameters.Add("@user_id", SqlDbType.BigInt).Value = Result(i).Item("UserID")
                                dbConnection.Open()
                                Using myReader As SqlDataReader = myCommand.ExecuteReader()
                                    While (myReader.Read())
                                        ' The four name keys are added only when the users row
                                        ' exists. An entry whose user is missing has no UserName
                                        ' key, and reading that key later fails.
                                        Result(i).Add(EkFunctions.ReadDbString(myReader("user_name")), "UserName")
                                        Result(i).Add("", "UserGroupName")
                                        Result(i).Add(EkFunctions.ReadDbString(myReader("user_domain")), "Domain")
                                        Result(i).Add("", "UserGroupDomain")
                                    End While
                                End Using
                            End Using
                        End Using
                    Catch ex As Exception
                        EkException.ThrowException(ex)
                    End Try
                Else
                    Try
                        sSql = "SELECT usergroup_name,usergroup_domain " & _
                               "FROM usergroups WHERE usergroup_id = @usergroup_id"
                        Using dbConnection As New SqlConnection(m_RequestInfo.ConnectionString)
                            Using myCommand As New SqlCommand(sSql, dbConnection)
                                myCommand.CommandType = CommandType.Text
                                ' For a group entry UserGroupID is normally a Long. If both ids
                                ' were null it would be "", and the parameter would receive that
                                ' string.
                                myCommand.Parameters.Add("@usergroup_id", SqlDbType.BigInt).Value = Result(i).Item("UserGroupID")
                                dbConnection.Open()
                                Using myReader As SqlDataReader = myCommand.ExecuteReader()
                                    While (myReader.Read())
                                        Result(i).Add("", "UserName")
                                        Result(i).Add(EkFunctions.ReadDbString(myReader("usergroup_name")), "UserGroupName")
                                        Result(i).Add("", "Domain")
                                        Result(i).Add(EkFunctions.ReadDbString(myReader("usergroup_domain")), "UserGroupDomain")
                                    End While
                                End Using
                            End Using
                        End Using
                    Catch ex As Exception
                        EkException.ThrowException(ex)
                    End Try
                End If
            Next
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        ' Escalation is applied only when RequestType is literally "content", ignoring case. Other
        ' strings that fall back to content queries above skip this step.
        If LCase(RequestType) = "content" Then
            Try
                If (IsAdvancedWorkflowInstanceActiveandEscalated(ItemId, m_RequestInfo.ContentLanguage, True)) Then
                    Dim escalationContainer As New Collection
                    Dim escalationUserInfo As New Collection
                    escalationContainer = GetInstanceEscalationUserInfo(ItemId)
                    If escalationContainer.Count <> 0 Then
                        ' Only the first entry returned by GetInstanceEscalationUserInfo is used.
                        escalationUserInfo = CType(escalationContainer.Item(1), Collection)
                        ' ApprovalOrder is used as a 1-based position in Result, which relies on
                        ' Result being sorted by approval_order with no gaps. Example: with 4
                        ' entries and ApprovalOrder 2, entry 2 is replaced. With ApprovalOrder 4,
                        ' the last entry is replaced by appending. A value outside 1 to Count
                        ' makes Remove throw.
                        Dim approvalOrder As Integer = Convert.ToInt32(escalationUserInfo.Item("ApprovalOrder"))
                        Result.Remove(approvalOrder)
                        ' Inserting before the position just removed, or appending when it was the
                        ' last, puts the escalation user at that same position, with no key.
                        If approvalOrder > Result.Count Then
                            Result.Add(escalationUserInfo)
                        Else
                            Result.Add(escalationUserInfo, Nothing, approvalOrder)
                        End If
                    End If
                End If
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try
        End If

        ' For a content request, the escalation entry keeps whatever keys
        ' GetInstanceEscalationUserInfo supplied, which may differ from the keys of the other
        ' entries.
        Return Result
    End Function

#End Region

End Class

#End Region
