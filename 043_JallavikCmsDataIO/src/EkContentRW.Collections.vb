' Extends EkContentRW with the read and write steps for ECM collections. A collection is one
' nav_tbl header row plus nav_to_content_tbl item rows, with a staged copy in nav_stage_tbl and
' nav_to_content_stage_tbl. Most public methods take a VB Collection keyed by names such as
' "CollectionID", "ContentID" and "ApprovalRequired", and send parameterized SQL over a new
' connection built from m_RequestInfo.ConnectionString. When ApprovalRequired is True, writes go
' to the stage tables and the header status becomes 'O'. CheckoutEcmCollection copies published
' rows into stage, SubmitEcmCollection sets 'S', and UndoCheckoutEcmCollection sets 'A' and clears
' stage through DeleteEcmStageCollection.
Imports System.Collections.Generic
Imports Jallavik.Cms.PageBuilder.WidgetHost
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.DataIO.LicenseManager
Imports Jallavik.Cms
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Framework.Settings.Content
Imports Jallavik.Cms.Workarea.Framework
Imports Jallavik.Cms.Extensibility.Content.Events
Imports Jallavik.Cms.Instrumentation
Imports Jallavik.Cms.Content.EkContent
Imports Jallavik.Cms.DataIO.ContentMetadataFactory
Imports Jallavik.Cms.Content.Calendar
Imports Water = Jallavik.Cms.Settings.Water
Imports Jallavik.Cms.Framework.Content
Imports Jallavik.Cms.DataBuilder
Imports Jallavik.Cms.Search.Filter
Imports Jallavik.Cms.Search
Imports System.Linq
Imports Jallavik.Cms.Framework

Partial Public Class EkContentRW
    Inherits EkModuleRW

#Region "ECM Collection - Manage"

    ''' <summary>
    ''' Adds an ECM Collection.
    ''' </summary>
    Public Function AddEcmCollectionItem(ByVal NavObj As Collection) As Boolean

        ' Inserts a new header row and, when approval is required, checks the collection out at
        ' once so the staged copy matches the new row. The new ID is written back into NavObj
        ' under "CollectionID"; that key is the only output the caller can read, because the
        ' function sets no return value and so returns False.
        Dim contentId As Long
        Dim strSQL As String
        Dim isCheckedOut As Boolean = False

        ' A missing "ApprovalRequired" key counts as not required, so the row is created published
        ' with status 'A'.
        If (EkFunctions.DoesKeyExist(NavObj, "ApprovalRequired") = True) Then
            If (NavObj("ApprovalRequired") = True) Then
                isCheckedOut = True
            End If
        End If

        ' The ID comes from GetTableMaxID before any insert and is bound as nav_id, so the same
        ' value is later used for checkout and written back to the caller.
        contentId = GetTableMaxID("nav_tbl", 1)

        ' The guard runs inside the same batch as the insert, so nothing is written for an unknown
        ' folder. A RAISERROR of severity 16 reaches the client as a SqlException, which also
        ' skips the checkout and the CollectionID write-back below.
        strSQL = "if not exists (select * from content_folder_tbl where folder_id = @folder_id) begin RAISERROR ('Invalid Folder Id', 16, 1) return end "
        strSQL &= "INSERT INTO nav_tbl(nav_id, nav_name, nav_template, nav_description, folder_id, recursive, user_id, date_created, last_edit_date, last_edit_lname, last_edit_fname, status, published, approval_method,dynamic_replication_method) "
        strSQL &= "VALUES (@nav_id, @nav_name, @nav_template, @nav_description, @folder_id, @recursive, @user_id, GETUTCDATE(), GETUTCDATE(), @last_edit_lname, @last_edit_fname, @status, @published, @approval_method,@dynamic_replication_method) "
        Using con As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using cmd As New SqlClient.SqlCommand(strSQL, con)
                cmd.Parameters.Add("@nav_id", SqlDbType.BigInt).Value = contentId
                ' SqlClient sends at most 75 characters, and the title is HTML-encoded before that
                ' limit applies. Each "&" becomes "&amp;", adding 4 characters, so a 73-character
                ' title with one "&" is cut to 75.
                cmd.Parameters.Add("@nav_name", SqlDbType.NVarChar, 75).Value = EkFunctions.GetDbString(EkFunctions.HtmlEncode(CStr(NavObj("CollectionTitle"))), -1, True)
                cmd.Parameters.Add("@nav_template", SqlDbType.NVarChar, 255).Value = EkFunctions.GetDbString(EkFunctions.HtmlEncode(CStr(NavObj("CollectionTemplate"))), -1, False)
                cmd.Parameters.Add("@nav_description", SqlDbType.NVarChar, 255).Value = EkFunctions.GetDbString(EkFunctions.HtmlEncode(CStr(NavObj("CollectionDescription"))), -1, False)
                ' CLng and CInt throw on missing or non-numeric entries, so every key used here
                ' must be present in NavObj.
                cmd.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = CLng(NavObj("FolderID"))
                cmd.Parameters.Add("@recursive", SqlDbType.Int).Value = CInt(NavObj("Recursive"))
                cmd.Parameters.Add("@user_id", SqlDbType.BigInt).Value = CLng(NavObj("UserID"))
                cmd.Parameters.Add("@last_edit_lname", SqlDbType.NVarChar, 50).Value = EkFunctions.GetDbString(CStr(NavObj("EditorLName")), -1, True)
                cmd.Parameters.Add("@last_edit_fname", SqlDbType.NVarChar, 50).Value = EkFunctions.GetDbString(CStr(NavObj("EditorFName")), -1, True)
                ' With approval the row is created as 'O' and unpublished with approval_method 1.
                ' Without approval it is 'A', published 1 and approval_method 0, the same pair
                ' that UpdateEcmCollectionItem writes on its non-approval path.
                If (isCheckedOut) Then
                    cmd.Parameters.Add("@status", SqlDbType.NVarChar, 1).Value = "O"
                    cmd.Parameters.Add("@published", SqlDbType.Int).Value = 0
                    cmd.Parameters.Add("@approval_method", SqlDbType.Int).Value = 1
                Else
                    cmd.Parameters.Add("@status", SqlDbType.NVarChar, 1).Value = "A"
                    cmd.Parameters.Add("@published", SqlDbType.Int).Value = 1
                    cmd.Parameters.Add("@approval_method", SqlDbType.Int).Value = 0
                End If
                cmd.Parameters.Add("@dynamic_replication_method", SqlDbType.Int).Value = CInt(NavObj("EnableReplication"))
                con.Open()
                cmd.ExecuteNonQuery()
            End Using
        End Using

        ' Checkout runs on a separate connection only after the insert has committed, because it
        ' reads the new nav_tbl row back to build the nav_stage_tbl copy.
        If (isCheckedOut) Then
            CheckoutEcmCollection(contentId)
        End If

        ' VB Collection.Add throws on a duplicate key, so any existing "CollectionID" must be
        ' removed before the new ID is stored.
        If EkFunctions.DoesKeyExist(NavObj, "CollectionID") Then
            NavObj.Remove("CollectionID")
        End If

        NavObj.Add(contentId, "CollectionID")

    End Function

    Public Function AddItemToEcmCollection(ByVal NavObj As Collection) As Boolean

        Dim isCheckedOut As Boolean = False

        If (EkFunctions.DoesKeyExist(NavObj, "ApprovalRequired") = True) Then
            If (NavObj("ApprovalRequired") = True) Then
                isCheckedOut = True
            End If
        End If

        Using con As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using cmd As New SqlClient.SqlCommand("cms_AddItemToEcmCollection", con)
                cmd.CommandType = CommandType.StoredProcedure
                cmd.Parameters.Add("@nav_id", SqlDbType.BigInt).Value = CLng(NavObj("CollectionID"))
                cmd.Parameters.Add("@content_id", SqlDbType.BigInt).Value = CLng(NavObj("ContentID"))
                cmd.Parameters.Add("@order_loc", SqlDbType.Int).Value = CInt(NavObj("Order"))
                ' The caller's language number passes through GetValidLanguage before it is bound,
                ' and this same step is used in the delete and reorder methods so all of them
                ' match rows the same way.
                cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = GetValidLanguage(CInt(NavObj("ContentLanguage")))
                ' In VB, CInt(True) is -1 and CInt(False) is 0, and the Bit parameter takes any
                ' nonzero value as 1.
                cmd.Parameters.Add("@approvalrequired", SqlDbType.Bit).Value = CInt(isCheckedOut)
                con.Open()
                cmd.ExecuteNonQuery()
            End Using
        End Using

    End Function

    ''' <summary>
    ''' Removes one item from a single table only. With approval it is removed from the staged item
    ''' list and the published item list is left as it is until the stage is applied elsewhere.
    ''' </summary>
    Public Function DeleteItemFromEcmCollection(ByVal newObj As Collection) As Boolean

        Dim sql As String

        ' AndAlso makes sure the "ApprovalRequired" lookup runs only when the key exists, so a
        ' collection without that key does not throw here.
        If (EkFunctions.DoesKeyExist(newObj, "ApprovalRequired") = True) AndAlso (newObj("ApprovalRequired") = True) Then
            sql = "DELETE FROM nav_to_content_stage_tbl "
        Else
            sql = "DELETE FROM nav_to_content_tbl "
        End If
        ' The leading space keeps the table name apart from WHERE. Matching on nav_id, content_id
        ' and language deletes only that language's row, so another language version of the same
        ' content stays in the collection.
        sql &= " WHERE nav_id = @nav_id AND content_id = @content_id AND content_language= @content_language"

        Using conn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)

            Using cmd As New SqlClient.SqlCommand(sql, conn)

                cmd.Parameters.Add("@nav_id", SqlDbType.BigInt).Value = CLng(newObj("CollectionID"))
                cmd.Parameters.Add("@content_id", SqlDbType.BigInt).Value = CLng(newObj("ContentID"))
                cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = GetValidLanguage(CInt(newObj("ContentLanguage")))

                conn.Open()

                cmd.ExecuteNonQuery()

            End Using

        End Using

    End Function

    ''' <summary>
    ''' Updates an ECM Collection.
    ''' </summary>
    Public Function UpdateEcmCollectionItem(ByVal NavObj As Collection) As Boolean
        ' Saves the header fields. With approval, the fields go to nav_stage_tbl and nav_tbl only
        ' has its status and approval method changed. Without approval, any staged copy is dropped
        ' and nav_tbl is updated and published directly. After the writes, OnAfterUpdateCollection
        ' receives the data built from NavObj, and the function always returns False.
        Dim strSqlStage As String = ""
        Dim strSqlPublished As String

        ' In the approval case the field update targets nav_stage_tbl, so it needs a staged row
        ' from an earlier checkout. If none exists, the UPDATE matches no rows.
        If (EkFunctions.DoesKeyExist(NavObj, "ApprovalRequired") = True) AndAlso (NavObj("ApprovalRequired") = True) Then
            strSqlStage = "update nav_tbl set status = 'O', approval_method = 1 where nav_id = @nav_id "
            strSqlPublished = "UPDATE nav_stage_tbl SET status = 'O', approval_method = 1,"
        Else
            ' The staged copy is deleted before nav_tbl is overwritten, so an unapproved stage
            ' cannot later replace the values saved here.
            DeleteEcmStageCollection(CLng(NavObj("CollectionID")))
            strSqlPublished = "UPDATE nav_tbl SET status = 'A', approval_method = 0, published = 1,"
        End If

        ' Both branch prefixes end with a comma, so this shared SET list completes either
        ' statement. The WHERE on nav_id is the only filter.
        strSqlPublished = strSqlPublished & "nav_name = @nav_name, nav_template = @nav_template, nav_description = @nav_description, folder_id = @folder_id, recursive = @recursive, user_id = @user_id, last_edit_date = GETUTCDATE(), last_edit_fname = @last_edit_fname, last_edit_lname = @last_edit_lname, dynamic_replication_method = @dynamic_replication_method WHERE nav_id = @nav_id"

        Using conn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using cmd As New SqlClient.SqlCommand(strSqlPublished, conn)
                cmd.Parameters.Add("@nav_id", SqlDbType.BigInt).Value = CLng(NavObj("CollectionID"))
                cmd.Parameters.Add("@nav_name", SqlDbType.NVarChar, 75).Value = EkFunctions.GetDbString(EkFunctions.HtmlEncode(CStr(NavObj("CollectionTitle"))), -1, True)
                cmd.Parameters.Add("@nav_template", SqlDbType.NVarChar, 255).Value = EkFunctions.GetDbString(EkFunctions.HtmlEncode(CStr(NavObj("CollectionTemplate"))), -1, False)
                cmd.Parameters.Add("@nav_description", SqlDbType.NVarChar, 255).Value = EkFunctions.GetDbString(EkFunctions.HtmlEncode(CStr(NavObj("CollectionDescription"))), -1, False)
                cmd.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = CLng(NavObj("FolderID"))
                cmd.Parameters.Add("@recursive", SqlDbType.Int).Value = CInt(NavObj("Recursive"))
                cmd.Parameters.Add("@user_id", SqlDbType.BigInt).Value = CLng(NavObj("UserID"))
                cmd.Parameters.Add("@last_edit_lname", SqlDbType.NVarChar, 50).Value = EkFunctions.GetDbString(CStr(NavObj("EditorLName")), -1, True)
                cmd.Parameters.Add("@last_edit_fname", SqlDbType.NVarChar, 50).Value = EkFunctions.GetDbString(CStr(NavObj("EditorFName")), -1, True)
                cmd.Parameters.Add("@dynamic_replication_method", SqlDbType.Int).Value = CInt(NavObj("EnableReplication"))

                conn.Open()

                cmd.ExecuteNonQuery()

                ' strSqlStage is still empty on the non-approval path, so this second statement,
                ' which marks nav_tbl as 'O', runs only when approval is required. Its parameters
                ' are cleared first because it only uses @nav_id.
                If "" <> strSqlStage Then
                    cmd.Parameters.Clear()
                    cmd.CommandText = strSqlStage
                    cmd.Parameters.Add("@nav_id", SqlDbType.BigInt).Value = CLng(NavObj("CollectionID"))
                    cmd.ExecuteNonQuery()
                End If

                ' The event data is built from the caller's raw NavObj values, not from the
                ' HTML-encoded strings that were stored.
                Dim updatedCollection As Organization.ContentCollectionData = TransformEcmCollection(NavObj)
                OnAfterUpdateCollection(updatedCollection)
                Return False
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Copies the NavObj keys into a ContentCollectionData for the after-update event. Title,
    ''' description and editor names use ToString, and template uses CStr.
    ''' </summary>
    Private Function TransformEcmCollection(ByVal NavObj As Collection) As Organization.ContentCollectionData

        ' Recursive is stored as a number and turned into a flag here: 0 becomes False and any
        ' other value, for example 2, becomes True.
        Return New Organization.ContentCollectionData With
            {
            .Id = CLng(NavObj("CollectionID")),
            .Title = NavObj("CollectionTitle").ToString(),
            .Template = CStr(NavObj("CollectionTemplate")),
            .Description = NavObj("CollectionDescription").ToString(),
            .FolderId = CLng(NavObj("FolderID")),
            .Recursive = CLng(NavObj("Recursive")) <> 0,
            .UserId = CLng(NavObj("UserID")),
            .EditorLName = NavObj("EditorLName").ToString(),
            .EditorFName = NavObj("EditorFName").ToString(),
            .EnableReplication = CInt(NavObj("EnableReplication"))
            }

    End Function

    ''' <summary>
    ''' Rewrites order_loc for each item listed in NavObj. The collection must hold "CollectionID",
    ''' may hold "ApprovalRequired", and every other entry must be a nested collection with
    ''' "CollectionOrder", "ContentID" and "ContentLanguage". The caller's collection is changed,
    ''' because both control keys are removed from it.
    ''' </summary>
    Public Function UpdateEcmCollectionOrder(ByVal NavObj As Collection) As Boolean
        Dim strSQL As String
        Dim collectionID As Long
        Dim i As Integer

        Dim isRequestApproval As Boolean = False

        ' The header keys are removed so that NavObj.Count and the indexes 1..Count cover only
        ' item entries. For example, {CollectionID=5, ApprovalRequired=True, item, item} leaves
        ' Count=2 and gives two UPDATEs on the stage table.
        collectionID = CLng(NavObj("CollectionID"))
        NavObj.Remove("CollectionID")

        If (EkFunctions.DoesKeyExist(NavObj, "ApprovalRequired") = True) Then
            If (NavObj("ApprovalRequired") = True) Then
                isRequestApproval = True
            End If
            ' The key is removed even when its value is False, because a leftover Boolean entry
            ' would break the nested lookups NavObj(i)(...) in the loop.
            NavObj.Remove("ApprovalRequired")
        End If

        If (isRequestApproval = True) Then
            strSQL = "UPDATE nav_to_content_stage_tbl "
        Else
            strSQL = "UPDATE nav_to_content_tbl "
        End If

        strSQL &= " SET order_loc = @order_loc WHERE nav_id = @nav_id AND content_id = @content_id AND content_language= @content_language"

        Using con As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using cmd As New SqlClient.SqlCommand(strSQL, con)
                con.Open()

                ' One open connection and one command are reused. Parameters are cleared on each
                ' pass because Add would otherwise throw on duplicate names. An item with no
                ' matching row changes nothing and raises no error.
                For i = 1 To NavObj.Count
                    cmd.Parameters.Clear()
                    cmd.Parameters.Add("@order_loc", SqlDbType.Int).Value = CInt(NavObj(i)("CollectionOrder"))
                    cmd.Parameters.Add("@nav_id", SqlDbType.BigInt).Value = collectionID
                    cmd.Parameters.Add("@content_id", SqlDbType.BigInt).Value = CLng(NavObj(i)("ContentID"))
                    cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = GetValidLanguage(CInt(NavObj(i)("ContentLanguage")))
                    cmd.ExecuteNonQuery()
                Next

            End Using
        End Using
        ' The event data is rebuilt from the collection as reloaded by GetCollectionWithItem,
        ' rather than from NavObj, because NavObj now holds only order entries.
        Dim updatedList As Organization.ContentCollectionData = TransformEcmCollection(GetCollectionWithItem(collectionID, False, True, False, New PageRequestData(), "", ""))
        OnAfterUpdateCollection(updatedList)
        Return False

    End Function

    ''' <summary>
    ''' Removes one content item from every collection, from both the staged and the published item
    ''' tables. When the current request language is -1, every language's row is removed. Otherwise
    ''' only that language's row goes, so with language 2 a version in language 3 stays.
    ''' </summary>
    Public Function DeleteContentItemFromAllCollections(ByVal cId As Long) As Boolean

        Dim strSQL As String

        ' If EnsureValidLanguage fails, nothing is deleted and Nothing is returned, which for a
        ' Boolean is False.
        If Not (EnsureValidLanguage()) Then
            Return Nothing
        End If

        ' The SQL string is built before the language check, and the command text is set again
        ' after the optional AND is added, so the command runs the final text.
        strSQL = "DELETE FROM nav_to_content_stage_tbl WHERE content_id = @content_id "
        Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using command As New SqlClient.SqlCommand(strSQL, connection)
                command.Parameters.Add("@content_id", SqlDbType.BigInt).Value = cId
                If (m_RequestInfo.ContentLanguage <> -1) Then
                    strSQL &= " AND content_language= @content_language"
                    command.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                End If
                command.CommandText = strSQL
                connection.Open()
                command.ExecuteNonQuery()
                command.Parameters.Clear()
                ' The parameters are cleared and bound again because the second DELETE is a new
                ' statement on the same command. The same language rule is applied so both tables
                ' lose the same rows.
                strSQL = "DELETE FROM nav_to_content_tbl WHERE content_id = @content_id "
                If (m_RequestInfo.ContentLanguage <> -1) Then
                    strSQL &= " AND content_language= @content_language"
                    command.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                End If
                command.Parameters.Add("@content_id", SqlDbType.BigInt).Value = cId
                command.CommandText = strSQL
                command.ExecuteNonQuery()
                Return False
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Deletes a whole collection by removing the published items, then the nav_tbl header, then
    ''' the staged copy, then metadata linked to the EcmCollection object type.
    ''' OnAfterDeleteCollection is raised last, once the data is gone.
    ''' </summary>
    Public Function DeleteCollectionItem(ByVal nId As Long) As Boolean
        Dim strSQL As String

        ' Item rows are removed before the header row, so no nav_to_content_tbl rows still point
        ' at a nav_id that has already been deleted.
        strSQL = "DELETE FROM nav_to_content_tbl WHERE nav_id = @nav_id"
        Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using command As New SqlClient.SqlCommand(strSQL, connection)
                command.Parameters.Add("@nav_id", SqlDbType.BigInt).Value = nId
                connection.Open()
                command.ExecuteNonQuery()
                ' The command keeps its @nav_id parameter, so only the text needs to change for
                ' the second DELETE.
                strSQL = "DELETE FROM nav_tbl WHERE nav_id = @nav_id"
                command.CommandText = strSQL
                command.ExecuteNonQuery()
            End Using
        End Using
        ' Stage cleanup and metadata cleanup run after the first connection has been disposed,
        ' each through its own helper.
        DeleteEcmStageCollection(nId)
        ClearRelatedMetadata(Jallavik.Cms.Common.EkEnumeration.ObjectTypes.EcmCollection, nId, 0)
        OnAfterDeleteCollection(nId)
        Return False
    End Function


    ''' <summary>
    ''' Checks out the collection and its items.
    ''' </summary>
    ''' <remarks>Copies collection items from nav_to_content_tbl to nav_to_content_stage_tbl with no change.
    ''' </remarks>
    ''' <param name="collectionId">ID of the collection</param>
    ''' <returns>Nothing</returns>
    Public Function CheckoutEcmCollection(ByVal collectionId As Long) As Boolean
        ' Reads the nav_tbl row first and keeps its values in a Hashtable, so the reader and its
        ' connection are closed before any writes on a second connection. If the row is missing,
        ' only the nav_tbl status UPDATE runs and it matches nothing. The builders start empty,
        ' and their Length later shows which path was taken.
        Dim newNavToContentStageSqlStmt As New System.Text.StringBuilder
        Dim newNavStageSqlStmt As New System.Text.StringBuilder
        ' The nav_tbl status change to 'O' runs in every case. When the row is in status 'S', an
        ' update of the stage status is appended to the same batch.
        Dim updateNavStageSqlStmt As New System.Text.StringBuilder("update nav_tbl set status = 'O' where nav_id = @nav_id")
        Dim readStmt As New System.Text.StringBuilder
        Dim insertValues As Hashtable = Nothing

        readStmt.Append("select nav_id, nav_name, nav_template, nav_description, folder_id, recursive,user_id,  ")
        readStmt.Append("date_created,last_edit_date, last_edit_lname, last_edit_fname,status, published, approval_method,dynamic_replication_method ")
        readStmt.Append("from nav_tbl where nav_id = @nav_id")

        Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using readCommand As New SqlClient.SqlCommand(readStmt.ToString, connection)

                readCommand.Parameters.Add("@nav_id", SqlDbType.BigInt).Value = collectionId
                connection.Open()

                ' The reader must be closed before other commands run on its connection, which is
                ' why the writes happen in the second Using block.
                Using reader As SqlClient.SqlDataReader = readCommand.ExecuteReader
                    If (reader.Read()) Then
                        ' The status check ignores case. Any status other than 's' means no staged
                        ' copy is assumed, so the header is copied into stage. Status 's' means a
                        ' submitted stage already exists and is only reopened.
                        If (reader("status").ToString.ToLowerInvariant() <> "s") Then
                            newNavStageSqlStmt = New System.Text.StringBuilder("insert into nav_stage_tbl (nav_id, nav_name, nav_template, nav_description, folder_id, recursive, user_id, date_created, last_edit_date, last_edit_lname, last_edit_fname, status, approval_method, dynamic_replication_method) ")
                            newNavStageSqlStmt.Append("values (@nav_id, @nav_name, @nav_template, @nav_description, @folder_id, @recursive, @user_id, @date_created, @last_edit_date, @last_edit_lname, @last_edit_fname, @status, @approval_method, @dynamic_replication_method) ")
                            ' The values are buffered here because they cannot be bound after the
                            ' reader closes. The GetDbString and ReadDb helpers turn database
                            ' values into the types that the Parameters.Add calls below expect.
                            insertValues = New Hashtable
                            insertValues.Add("nav_name", EkFunctions.GetDbString(CStr(reader("nav_name")), -1, False))
                            insertValues.Add("nav_template", EkFunctions.GetDbString(CStr(reader("nav_template")), -1, False))
                            insertValues.Add("nav_description", EkFunctions.GetDbString(CStr(reader("nav_description")), -1, False))
                            insertValues.Add("folder_id", EkFunctions.ReadDbLongNumber(reader("folder_id"), 0))
                            insertValues.Add("recursive", EkFunctions.ReadDbWholeNumber(reader("recursive")))
                            insertValues.Add("user_id", EkFunctions.ReadDbLongNumber(reader("user_id"), 0))
                            insertValues.Add("date_created", reader("date_created"))
                            insertValues.Add("last_edit_date", reader("last_edit_date"))
                            insertValues.Add("last_edit_lname", EkFunctions.ReadDbString(reader("last_edit_lname")))
                            insertValues.Add("last_edit_fname", EkFunctions.ReadDbString(reader("last_edit_fname")))
                            ' The staged copy always starts at status 'O', whatever the published
                            ' row held, and its date_created and last_edit_date are carried over
                            ' unchanged.
                            insertValues.Add("status", "O")
                            insertValues.Add("approval_method", EkFunctions.ReadDbWholeNumber(reader("approval_method"), 1))
                            insertValues.Add("dynamic_replication_method", EkFunctions.ReadDbWholeNumber(reader("dynamic_replication_method")))
                        ElseIf (reader("status").ToString.ToLowerInvariant() = "s") Then
                            updateNavStageSqlStmt.Append("; update nav_stage_tbl set status = 'O' where nav_id = @nav_id")
                        End If

                    End If
                End Using
            End Using
        End Using

        ' The command is created even when newNavStageSqlStmt is empty. It only runs that text
        ' under the guard below, and is reused after that for the status update.
        Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using command As New SqlClient.SqlCommand(newNavStageSqlStmt.ToString, connection)
                command.Parameters.Add("@nav_id", SqlDbType.BigInt).Value = collectionId
                connection.Open()

                ' Both the builder length and insertValues are checked, so the INSERT runs only
                ' when the read found a row in a status other than 's'.
                If (newNavStageSqlStmt.Length > 0 AndAlso Not insertValues Is Nothing) Then
                    command.Parameters.Add("@nav_name", SqlDbType.NVarChar, 75).Value = insertValues("nav_name").ToString()
                    command.Parameters.Add("@nav_template", SqlDbType.NVarChar, 255).Value = insertValues("nav_template").ToString()
                    command.Parameters.Add("@nav_description", SqlDbType.NVarChar, 255).Value = insertValues("nav_description").ToString()
                    command.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = CLng(insertValues("folder_id"))
                    command.Parameters.Add("@recursive", SqlDbType.Int).Value = CInt(insertValues("recursive"))
                    command.Parameters.Add("@user_id", SqlDbType.BigInt).Value = CLng(insertValues("user_id"))
                    command.Parameters.Add("@date_created", SqlDbType.DateTime).Value = Convert.ToDateTime(insertValues("date_created"))
                    command.Parameters.Add("@last_edit_date", SqlDbType.DateTime).Value = Convert.ToDateTime(insertValues("last_edit_date"))
                    command.Parameters.Add("@last_edit_lname", SqlDbType.NVarChar, 50).Value = insertValues("last_edit_lname").ToString()
                    command.Parameters.Add("@last_edit_fname", SqlDbType.NVarChar, 50).Value = insertValues("last_edit_fname").ToString()
                    command.Parameters.Add("@status", SqlDbType.NVarChar, 1).Value = insertValues("status").ToString()
                    command.Parameters.Add("@approval_method", SqlDbType.Int).Value = CInt(insertValues("approval_method"))
                    command.Parameters.Add("@dynamic_replication_method", SqlDbType.Int).Value = CInt(insertValues("dynamic_replication_method"))

                    command.ExecuteNonQuery()
                End If

                ' Parameters are cleared and @nav_id is bound again because the status batch only
                ' uses that one parameter.
                command.Parameters.Clear()
                command.CommandText = updateNavStageSqlStmt.ToString
                command.Parameters.Add("@nav_id", SqlDbType.BigInt).Value = collectionId
                command.ExecuteNonQuery()

                ' Items are copied with their current order_loc only when a new stage row was
                ' inserted. A submitted collection keeps its existing staged items.
                If (newNavStageSqlStmt.Length > 0) Then
                    newNavToContentStageSqlStmt.Append("insert into nav_to_content_stage_tbl ")
                    newNavToContentStageSqlStmt.Append("select nav_id, content_id, content_language, order_loc from nav_to_content_tbl where nav_id = @nav_id")
                    command.Parameters.Clear()
                    command.CommandText = newNavToContentStageSqlStmt.ToString
                    command.Parameters.Add("@nav_id", SqlDbType.BigInt).Value = collectionId
                    command.ExecuteNonQuery()
                End If

            End Using
        End Using
    End Function

    ''' <summary>
    ''' Undos the check out.
    ''' </summary>
    ''' <remarks>Deletes the collection and its items from nav_stage_tbl and nav_to_content_stage_tbl.
    '''  it does not touch the data in nav_tbl and nav_to_content_tbl.
    ''' </remarks>
    ''' <param name="collectionId">ID of the collection</param>
    ''' <returns>Nothing</returns>
    Public Function UndoCheckoutEcmCollection(ByVal collectionId As Long) As Boolean
        ' Sets the published header back to status 'A' and then drops the staged header and items
        ' with DeleteEcmStageCollection. The item rows in nav_to_content_tbl are not touched.
        Dim updateSqlStmt As New System.Text.StringBuilder("update nav_tbl set status = 'A' where nav_id = @nav_id")

        Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using command As New SqlClient.SqlCommand(updateSqlStmt.ToString, connection)
                command.Parameters.Add("@nav_id", SqlDbType.BigInt).Value = collectionId
                connection.Open()
                command.ExecuteNonQuery()
            End Using
        End Using

        ' The staged data is deleted after the status change, on its own connection inside the
        ' helper. The function sets no return value and so returns False.
        DeleteEcmStageCollection(collectionId)

    End Function

    ''' <summary>
    ''' Submits an ECM Collection.
    ''' </summary>
    Public Function SubmitEcmCollection(ByVal collectionId As Long) As Boolean
        ' Marks both the staged row and the published row as 'S' with two UPDATEs on one command.
        ' That status is what CheckoutEcmCollection checks later to reopen the stage instead of
        ' copying it again.
        Dim stageSqlStmt As New System.Text.StringBuilder("update nav_stage_tbl set status = 'S' where nav_id = @nav_id")
        Dim publicSqlStmt As New System.Text.StringBuilder

        Using connection As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using command As New SqlClient.SqlCommand(stageSqlStmt.ToString, connection)
                command.Parameters.Add("@nav_id", SqlDbType.BigInt).Value = collectionId
                connection.Open()
                command.ExecuteNonQuery()

                ' Only CommandText changes, so the @nav_id parameter bound above is reused for the
                ' nav_tbl update.
                publicSqlStmt = New System.Text.StringBuilder("update nav_tbl set status = 'S' where nav_id = @nav_id")
                command.CommandText = publicSqlStmt.ToString
                command.ExecuteNonQuery()

                Return False
            End Using
        End Using
    End Function

#End Region 'ECM Collection - Manage

End Class
