' Manages the check-out lifecycle of a content item in SQL Server: creating an editable working
' copy, abandoning or resetting it, and listing its history. CreateEditableContent loads the live
' content, stamps it with the editing user and a new status, and writes it through
' InsertIntoEditTbl and then InsertIntoSaveTbl. UnDoCheckContentOut discards the working rows
' outright, while ResetContentEdit rebuilds the edit copy from the newest checked-in save that
' GetMaxSaveCheckinID locates. Both release any external asset checkout and end with
' SetContentState clearing the user and editor fields. Each SQL statement opens its own connection
' from m_RequestInfo.ConnectionString, so the steps are not grouped in one transaction, and
' language filtering is skipped when the request language is -1.
Imports System.Data
Imports System.Data.SqlClient
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkEnumeration
Imports Jallavik.Cms.Instrumentation
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Organization
Imports Jallavik.Cms.Search
Imports Jallavik.Cms.Settings.User
Imports EI = Jallavik.Cms.Instrumentation

Partial Public Class EkContentRW
    Inherits EkModuleRW

    ''' <summary>
    ''' Writes one content item's working copy through the cms_InsertIntoEditTbl stored procedure
    ''' and then writes its metadata. ContObj is a keyed Collection: ContentID, ContentLanguage,
    ''' ContentStatus, ContentTitle, Comment, LastEditDate, FolderID, the editor names, UserID,
    ''' ContentTeaser, Image and ContentMetadata are read unconditionally. GoLive, EndDate,
    ''' EndDateAction, ManualAlias, AssetID, AssetVersion, XmlConfigID and TemplateID become
    ''' parameters only when present or non-empty. The Boolean result is False on every path that
    ''' completes.
    ''' </summary>
    Public Function InsertIntoEditTbl(ByVal ContObj As Collection) As Boolean
        Dim sSql As String
        Dim tmpCollection As New Collection
        Dim bManualAlias As Boolean
        Dim iReturn As Int32 = 0 ' For when update/insert is run to determine whether anything was affected.
        Dim hshParams As Hashtable

        Try
            bManualAlias = EkFunctions.DoesKeyExist(ContObj, "ManualAlias")
            ' For status A or I, earlier save and edit rows for the same content ID and language
            ' are purged first, so the procedure below starts from a clean slate. Each delete that
            ' removed rows is logged as a warning. Other statuses go straight to the insert.
            If ContObj("ContentStatus") = "A" Or ContObj("ContentStatus") = "I" Then
                ' This delete must precede the save_tbl delete, because its subquery finds save_id
                ' values through save_tbl. Reversing the order would leave metadata rows with no
                ' parent left to match.
                sSql = "DELETE FROM save_meta_tbl WHERE save_id in (SELECT save_id FROM save_tbl WHERE content_id = @content_id AND content_language = @content_language) "
                Using connection As New SqlClient.SqlConnection(Me.m_RequestInfo.ConnectionString)
                    Using command As New SqlClient.SqlCommand(sSql, connection)
                        command.CommandType = CommandType.Text
                        command.Parameters.Add("@content_id", SqlDbType.BigInt).Value = CLng(ContObj("ContentID"))
                        command.Parameters.Add("@content_language", SqlDbType.Int).Value = CInt(ContObj("ContentLanguage"))
                        connection.Open()
                        iReturn = command.ExecuteNonQuery()
                    End Using
                End Using
                ' iReturn holds the row count of the last statement only, so each check reflects
                ' just the delete directly above it.
                If iReturn > 0 Then
                    EkException.WriteToEventLog("Removed conflict from save_meta_tbl table.", EventLogEntryType.Warning)
                End If

                sSql = "DELETE FROM save_tbl WHERE content_id = @content_id AND content_language = @content_language"
                Using _connection As New SqlClient.SqlConnection(Me.m_RequestInfo.ConnectionString)
                    Using _command As New SqlClient.SqlCommand(sSql, _connection)
                        _command.CommandType = CommandType.Text
                        _command.Parameters.Add("@content_id", SqlDbType.BigInt).Value = CLng(ContObj("ContentID"))
                        _command.Parameters.Add("@content_language", SqlDbType.Int).Value = CInt(ContObj("ContentLanguage"))
                        _connection.Open()
                        iReturn = _command.ExecuteNonQuery()
                    End Using
                End Using
                If iReturn > 0 Then
                    EkException.WriteToEventLog("Removed conflict from save_tbl table.", EventLogEntryType.Warning)
                End If

                sSql = "DELETE FROM edit_meta_tbl WHERE content_id = @content_id AND content_language = @content_language"
                Using _connection As New SqlClient.SqlConnection(Me.m_RequestInfo.ConnectionString)
                    Using _command As New SqlClient.SqlCommand(sSql, _connection)
                        _command.CommandType = CommandType.Text
                        _command.Parameters.Add("@content_id", SqlDbType.BigInt).Value = CLng(ContObj("ContentID"))
                        _command.Parameters.Add("@content_language", SqlDbType.Int).Value = CInt(ContObj("ContentLanguage"))
                        _connection.Open()
                        iReturn = _command.ExecuteNonQuery()
                    End Using
                End Using
                If iReturn > 0 Then
                    EkException.WriteToEventLog("Removed conflict from edit_meta_tbl table.", EventLogEntryType.Warning)
                End If

                sSql = "DELETE FROM content_edit WHERE content_id = @content_id AND content_language = @content_language"
                Using _connection As New SqlClient.SqlConnection(Me.m_RequestInfo.ConnectionString)
                    Using _command As New SqlClient.SqlCommand(sSql, _connection)
                        _command.CommandType = CommandType.Text
                        _command.Parameters.Add("@content_id", SqlDbType.BigInt).Value = CLng(ContObj("ContentID"))
                        _command.Parameters.Add("@content_language", SqlDbType.Int).Value = CInt(ContObj("ContentLanguage"))
                        _connection.Open()
                        iReturn = _command.ExecuteNonQuery()
                    End Using
                End Using
                If iReturn > 0 Then
                    EkException.WriteToEventLog("Removed conflict from content_edit table.", EventLogEntryType.Warning)
                End If
            End If

            ' The stored procedure runs on a fresh connection after the deletes, and no
            ' transaction spans them, so a failure here leaves the purge in place.
            Using connection As New SqlClient.SqlConnection(Me.m_RequestInfo.ConnectionString)
                Using command As New SqlClient.SqlCommand("cms_InsertIntoEditTbl", connection)
                    command.CommandType = CommandType.StoredProcedure
                    command.Parameters.Add("@content_id", SqlDbType.BigInt).Value = CLng(ContObj("ContentID"))
                    command.Parameters.Add("@content_title", SqlDbType.NVarChar, 200).Value = EkFunctions.GetDbString(CStr(ContObj("ContentTitle")), -1, True)
                    command.Parameters.Add("@content_status", SqlDbType.NVarChar, 1).Value = ContObj("ContentStatus")
                    command.Parameters.Add("@last_edit_date", SqlDbType.DateTime).Value = Convert.ToDateTime(ContObj("LastEditDate"))
                    command.Parameters.Add("@content_language", SqlDbType.Int).Value = CInt(ContObj("ContentLanguage"))
                    command.Parameters.Add("@last_edit_comment", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(CStr(ContObj("Comment")), -1, True)
                    command.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = CLng(ContObj("FolderID"))

                    ' In VB, comparing with Nothing treats an empty string the same as Nothing, so
                    ' either value leaves @go_live off the command. The EndDate test below works
                    ' the same way.
                    If ContObj("GoLive") <> Nothing Then
                        command.Parameters.Add("@go_live", SqlDbType.DateTime).Value = Convert.ToDateTime(ContObj("GoLive"))
                    End If
                    If ContObj("EndDate") <> Nothing Then
                        command.Parameters.Add("@end_date", SqlDbType.DateTime).Value = Convert.ToDateTime(ContObj("EndDate"))
                    End If
                    ' Len converts to a Boolean here: a value of "2" has length 1 and is sent as
                    ' 2, while an empty string has length 0 and omits the parameter.
                    If Len(ContObj("EndDateAction")) Then
                        command.Parameters.Add("@end_date_action", SqlDbType.Int).Value = CInt(ContObj("EndDateAction"))
                    End If
                    command.Parameters.Add("@last_edit_fname", SqlDbType.NVarChar, 50).Value = EkFunctions.GetDbString(CStr(ContObj("EditorFname")), -1, True)
                    command.Parameters.Add("@last_edit_lname", SqlDbType.NVarChar, 50).Value = EkFunctions.GetDbString(CStr(ContObj("EditorLname")), -1, True)
                    command.Parameters.Add("@user_id", SqlDbType.BigInt).Value = CLng(ContObj("UserID"))

                    hshParams = New Hashtable()
                    ' The html, text and type parameters come from the hashtable this call fills,
                    ' not from ContObj directly.
                    Me.GetContentSqlInsertValues(ContObj, True, False, hshParams)
                    command.Parameters.Add("@content_html", SqlDbType.NVarChar, -1).Value = EkFunctions.GetDbString(CStr(hshParams("content_html")))
                    command.Parameters.Add("@content_text", SqlDbType.NVarChar, -1).Value = EkFunctions.GetDbString(CStr(hshParams("content_text")))
                    command.Parameters.Add("@content_type", SqlDbType.Int).Value = CInt(hshParams("content_type"))

                    command.Parameters.Add("@content_teaser", SqlDbType.NVarChar, -1).Value = EkFunctions.GetDbString(CStr(ContObj("ContentTeaser")))
                    ' bManualAlias was captured at the top, before any delete ran, and the alias
                    ' is sent only when that key exists.
                    If bManualAlias Then
                        command.Parameters.Add("@manual_alias", SqlDbType.NVarChar, 2048).Value = EkFunctions.GetDbString(CStr(ContObj("ManualAlias")), -1, True)
                    End If
                    If EkFunctions.DoesKeyExist(ContObj, "AssetID") Then
                        command.Parameters.Add("@asset_id", SqlDbType.NVarChar, 255).Value = ContObj("AssetID")
                    End If
                    If EkFunctions.DoesKeyExist(ContObj, "AssetVersion") Then
                        command.Parameters.Add("@asset_version", SqlDbType.NVarChar, 255).Value = ContObj("AssetVersion")
                    End If
                    If EkFunctions.DoesKeyExist(ContObj, "XmlConfigID") Then
                        command.Parameters.Add("@xml_config_id", SqlDbType.BigInt).Value = CLng(ContObj("XmlConfigID"))
                    End If
                    If EkFunctions.DoesKeyExist(ContObj, "TemplateID") Then
                        command.Parameters.Add("@template_id", SqlDbType.BigInt).Value = CLng(ContObj("TemplateID"))
                    End If
                    command.Parameters.Add("@image", SqlDbType.NVarChar, 550).Value = EkFunctions.GetDbString(CStr(ContObj("Image")), -1, True)

                    connection.Open()
                    command.ExecuteNonQuery()
                End Using
            End Using

            ' gather the meta informaiton for metadata insert method.
            Dim metadata As New List(Of ContentMetaData)
            ' Each ContentMetadata item is itself a Collection that must hold MetaTypeID and
            ' MetaText. These values are copied into ContentMetaData objects and written in one
            ' AddContentMetadata call, which is reached only if the procedure call did not throw.
            For Each tmpCollection In ContObj("ContentMetadata")
                Dim newMeta As New ContentMetaData
                newMeta.Id = CLng(tmpCollection("MetaTypeID"))
                newMeta.DefaultValue = EkFunctions.GetDbString(CStr(tmpCollection("MetaText")), -1, True)
                metadata.Add(newMeta)
            Next
            AddContentMetadata(CLng(ContObj("ContentID")), CInt(ContObj("ContentLanguage")), metadata.ToArray)

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            tmpCollection = Nothing
        End Try
        Return (False)
    End Function

    ''' <summary>
    ''' Opens a working copy of a content item for UserId. Form validation rules from GetAllRules
    ''' are copied first, with one InsertIntoFrmValidationEditTbl call per rule. The live content is
    ''' then fetched, and its user, status and editor fields are replaced.
    ''' </summary>
    Public Function CreateEditableContent(ByVal UserId As Long, ByVal ContentID As Long, ByVal NewStatus As String) As Boolean
        Dim Cnt As New Collection
        Dim ValidVals As New Collection
        Dim aRules As Collection
        Dim tmpVals As Collection

        Try
            aRules = GetAllRules(UserId, ContentID, 0, False)
            If aRules.Count > 0 Then
                For Each tmpVals In aRules
                    InsertIntoFrmValidationEditTbl(UserId, tmpVals)
                Next
            End If
            ' get general content info
            Cnt = GetContentByID(ContentID, True, False, True)
            ValidVals = GetUserByIDv2_6(UserId, True, False)
            ' A VB Collection cannot overwrite a key, hence each Remove followed by Add. Remove
            ' throws if the fetched collection lacks any of these four keys.
            With Cnt
                .Remove("UserID")
                .Remove("ContentStatus")
                .Remove("EditorFname")
                .Remove("EditorLname")
                .Add(UserId, "UserID")
                .Add(NewStatus, "ContentStatus")
                ' When the GetUserByIDv2_6 lookup returns an empty collection, the editor names
                ' become empty strings, so InsertIntoEditTbl still finds both keys.
                If ValidVals.Count > 0 Then
                    Cnt.Add(ValidVals("FirstName"), "EditorFname")
                    Cnt.Add(ValidVals("LastName"), "EditorLname")
                Else
                    Cnt.Add("", "EditorFname")
                    Cnt.Add("", "EditorLname")
                End If
            End With

            'insert into edit and save
            InsertIntoEditTbl(Cnt)
            ' The same collection then becomes a save row with status I. If NewStatus was A or I,
            ' InsertIntoEditTbl has already purged older save rows for this content and language
            ' before this insert.
            Cnt.Remove("ContentStatus")
            Cnt.Add("I", "ContentStatus")
            InsertIntoSaveTbl(Cnt)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            Cnt = Nothing
            ValidVals = Nothing
        End Try
        ' Returns True whenever no exception escapes. The results of the inner inserts are not
        ' consulted, and InsertIntoEditTbl's result is always False anyway.
        Return (True)
    End Function
    ''' <summary>
    ''' Abandons a checkout without keeping the edits. The item's AssetID must be a non-null string,
    ''' since Trim is called on it; a non-blank value first undoes the checkout in the asset
    ''' management service. Save and edit rows are then deleted, and SetContentState returns the
    ''' item to status A with the user and editor cleared.
    ''' </summary>
    Public Function UnDoCheckContentOut(ByVal Id As Long) As Boolean
        Dim tmpVals As New Collection
        Try
            tmpVals = GetAssetInfoByID(Id)
            Dim assetID As String = CType(tmpVals("AssetID"), String)

            If assetID.Trim.Length > 0 Then
                Dim asm As New AssetManagement.AssetManagementService
                asm.UndoCheckOut(assetID)
            End If
            ' The asset collection is replaced by a fresh one, so SetContentState receives only
            ' the five keys added below.
            tmpVals = Nothing
            tmpVals = New Collection
            DeleteSaveContent(Id, Nothing)
            DeleteEditContent(Id)

            tmpVals.Add(Id, "ContentID")
            tmpVals.Add("A", "ContentStatus")
            tmpVals.Add("", "UserID")
            tmpVals.Add("", "EditorFname")
            tmpVals.Add("", "EditorLname")
            SetContentState(tmpVals, Nothing)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            tmpVals = Nothing
        End Try
        ' Returns False on every completed path.
        Return (False)
    End Function

    Public Function GetMaxSaveCheckinID(ByVal Id As Long) As Long
        Dim selSql As String
        Dim iReturn As Long

        Try
            ' The WHERE clause opens two parentheses here. One closes inside the condition, and
            ' the last one closes after the optional language test, giving WHERE ((content_id =
            ' @content_id) AND content_status = 'I' AND (content_language=@content_language)).
            selSql = "SELECT MAX(save_id) as saveID FROM save_tbl WHERE ((content_id = @content_id) AND content_status = 'I'"
            If Me.m_RequestInfo.ContentLanguage <> (-1) Then
                selSql = selSql + " AND (content_language=@content_language)"
            End If

            selSql = selSql + ")"
            iReturn = 0
            Using connection As New SqlConnection(Me.m_RequestInfo.ConnectionString)
                Using command As New SqlCommand(selSql, connection)
                    command.CommandType = CommandType.Text
                    command.Parameters.Add("@content_id", SqlDbType.BigInt).Value = Id
                    ' @content_language is always bound. When the language is -1, the text never
                    ' references it and the value goes unused.
                    command.Parameters.Add("@content_language", SqlDbType.Int).Value = Me.m_RequestInfo.ContentLanguage
                    connection.Open()
                    Using reader As SqlClient.SqlDataReader = command.ExecuteReader()
                        If reader.Read Then
                            If Not IsDBNull(reader("saveID")) Then
                                iReturn = CLng(reader("saveID"))
                            End If

                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (iReturn)
    End Function

    Public Function ResetContentEdit(ByVal Id As Long) As Boolean
        Dim tmpVals As New Collection
        Dim SaveVals As New Collection
        Dim iMaxSaveId As Long
        Dim currentStatus As String = Nothing
        Try
            tmpVals = GetAssetInfoByID(Id)
            Dim assetID As String = CType(tmpVals("AssetID"), String)

            If assetID.Trim.Length > 0 Then
                Dim asm As New AssetManagement.AssetManagementService
                asm.UndoCheckOut(assetID)
            End If
            tmpVals = Nothing
            tmpVals = New Collection
            ' reset form validation
            ResetFormValidationEdit(Id, Me.m_iCallerId)

            iMaxSaveId = GetMaxSaveCheckinID(Id)
            ' The previous status must be read here, before SetContentState below overwrites the
            ' status fields.
            currentStatus = GetContentStatus(Id).Item("PreviousContentStatus")
            ' With no checked-in save, iMaxSaveId is 0, and the edit copy is touched only if the
            ' lookup for ID 0 returns values.
            SaveVals = GetSaveContentByID(iMaxSaveId)
            If SaveVals.Count > 0 Then
                UpdateEditContent(SaveVals)
            End If
            tmpVals = New Collection

            tmpVals.Add(currentStatus, "ContentStatus")
            tmpVals.Add(Id, "ContentID")
            tmpVals.Add("", "UserID")
            tmpVals.Add("", "EditorFname")
            tmpVals.Add("", "EditorLname")
            SetContentState(tmpVals, Nothing)

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            tmpVals = Nothing
        End Try
        Return (False)
    End Function
    ''' <summary>
    ''' Lists the history entries of a content item, newest first, as a Collection of per-entry
    ''' Collections. Nothing is returned when EnsureValidLanguage fails, and a language of -1
    ''' includes every language.
    ''' </summary>
    Public Function GetHistoryList(ByVal cId As Long) As Collection
        Dim sSql As String
        Dim tmpCollection As New Collection
        Dim retCollection As New Collection
        Dim uName As String
        Try
            If EnsureValidLanguage() = False Then
                Return (Nothing)
            Else
                ' The ORDER BY and the reader both use date_inserted_date, so the expression from
                ' GetDateRequest must expose a column of that name; date_inserted itself is never
                ' read.
                sSql = "SELECT history_id, content_title, content_language,history_comment, " & EkFunctions.GetDateRequest("date_inserted", "", Me.m_RequestInfo.ProviderInvariantName) & ", user_firstname, user_lastname, content_status, xml_config_id, template_id, display_name FROM content_history WHERE content_id = @content_id "
                If Me.m_RequestInfo.ContentLanguage <> (-1) Then
                    sSql &= " AND content_language=@content_language"
                End If

                ' history_id breaks ties between entries inserted at the same moment.
                sSql &= " ORDER BY date_inserted_date DESC, history_id DESC "

                Using connection As New SqlClient.SqlConnection(Me.m_RequestInfo.ConnectionString)
                    Using command As New SqlClient.SqlCommand(sSql, connection)
                        command.CommandType = CommandType.Text
                        command.Parameters.Add("@content_id", SqlDbType.BigInt).Value = cId
                        command.Parameters.Add("@content_language", SqlDbType.Int).Value = Me.m_RequestInfo.ContentLanguage
                        connection.Open()
                        Using dr As SqlDataReader = command.ExecuteReader()
                            While dr.Read()
                                tmpCollection.Add(Convert.ToInt64(dr("history_id")), "HistoryID")
                                tmpCollection.Add(EkFunctions.ReadDbString(dr("content_title")), "ContentTitle")
                                tmpCollection.Add(EkFunctions.ReadDbString(dr("content_language")), "ContentLanguage")
                                tmpCollection.Add(EkFunctions.ReadDbString(dr("history_comment"), True, True), "Comment")
                                tmpCollection.Add(EkFunctions.ReadDbDate(dr("date_inserted_date")), "DateInserted")
                                tmpCollection.Add(EkFunctions.ReadDbString(dr("content_status")), "ContentStatus")
                                tmpCollection.Add(EkFunctions.FormatDisplayDate(tmpCollection("DateInserted"), Me.GetValidContentLanguage, Me.m_RequestInfo.UserTimeZone), "DisplayDateInserted")
                                ' The last name comes first: a last name X and first name Y give
                                ' "X Y", and two empty names give a single space.
                                uName = EkFunctions.ReadDbString(dr("user_lastname")) & " " & EkFunctions.ReadDbString(dr("user_firstname"))
                                tmpCollection.Add(uName, "UserName")

                                ' HistID, ContentComment and ContentDate duplicate HistoryID,
                                ' Comment and DisplayDateInserted under second key names.
                                tmpCollection.Add(tmpCollection("HistoryID"), "HistID")
                                tmpCollection.Add(tmpCollection("Comment"), "ContentComment")
                                tmpCollection.Add(tmpCollection("DisplayDateInserted"), "ContentDate")
                                ' XmlConfigID and TemplateID are added only for non-NULL columns,
                                ' so readers of an entry must test for these keys before using
                                ' them.
                                If (Not dr.IsDBNull(dr.GetOrdinal("xml_config_id"))) Then
                                    tmpCollection.Add(Convert.ToInt64(dr("xml_config_id")), "XmlConfigID")
                                End If

                                If (Not dr.IsDBNull(dr.GetOrdinal("template_id"))) Then
                                    tmpCollection.Add(Convert.ToInt64(dr("template_id")), "TemplateID")
                                End If
                                tmpCollection.Add(EkFunctions.ReadDbString(dr("display_name")), "DisplayName")
                                ' Membership users see only entries whose status is A, compared
                                ' case-insensitively; other users get every row.
                                If Me.m_RequestInfo.IsMembershipUser = 1 Then
                                    If tmpCollection("ContentStatus").ToString.ToUpper = "A" Then
                                        retCollection.Add(tmpCollection)
                                    End If
                                Else
                                    retCollection.Add(tmpCollection)
                                End If
                                ' A fresh collection per row is required, because retCollection
                                ' keeps a reference to each added entry, and adding the same keys
                                ' again to a used collection would throw. A filtered-out row's
                                ' collection is simply dropped.
                                tmpCollection = New Collection
                            End While
                        End Using
                    End Using
                End Using
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        ' When no history rows match, an empty collection comes back, not Nothing.
        Return (retCollection)
    End Function

End Class
