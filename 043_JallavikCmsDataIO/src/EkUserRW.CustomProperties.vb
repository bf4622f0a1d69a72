' Reads and writes user custom property definitions, plus two directory-mapping columns, in the
' database named by m_RequestInfo.ConnectionString. Each method opens its own connection and
' command inside Using blocks, so nothing is shared between calls and no statements are wrapped in
' a common transaction. Definitions are rows in dynamic_definition_tbl keyed by id, content
' language and object type. Select-list properties also keep their option list in a
' dynamic_data_tbl row with definition_object_id 0, tied to the definition id. Language-neutral
' settings carry values only when the request language equals the default language, and are sent
' as DBNull otherwise; caught exceptions are handed to EkException.ThrowException.
Imports Jallavik.Cms.Common
Imports Jallavik.Cms
Imports Jallavik.Cms.Instrumentation

Partial Public Class EkUserRW
    Inherits EkDataAccess

    ''' <summary>
    ''' Sets ad_name to Value on the row whose cms_name equals Key. When no row matches, nothing
    ''' changes and no error is raised. After the statement runs, the function returns False
    ''' whatever the number of rows affected.
    ''' </summary>
    Public Function UpdateADMapping(ByVal Key As String, ByVal Value As String)
        Try
            Dim sSql As String
            sSql = "UPDATE ad_mapping_tbl set ad_name = @ad_name WHERE cms_name = @cms_name "
            Using connWrite As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using cmdWrite As New SqlClient.SqlCommand(sSql, connWrite)
                    cmdWrite.CommandType = CommandType.Text
                    ' Opening before the parameters are added is harmless, since parameter values
                    ' are only sent when ExecuteNonQuery runs.
                    connWrite.Open()
                    ' Both Key and Value pass through GetDbString with (-1, True), the same
                    ' arguments this class uses for most free-text columns.
                    cmdWrite.Parameters.Add("@ad_name", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(Value, -1, True)
                    cmdWrite.Parameters.Add("@cms_name", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(Key, -1, True)
                    cmdWrite.ExecuteNonQuery()
                End Using
            End Using

            Return False
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes usergroup_path for the one group whose id is usergroup_id; an id with no matching row
    ''' updates nothing.
    ''' </summary>
    Public Function UpdateADUserGroupPath(ByVal usergroup_id As Long, ByVal usergroupath As String) As Boolean
        Dim sSql As String = ""
        Try
            sSql = "UPDATE usergroups SET usergroup_path = @usergroup_path WHERE (usergroup_id = @usergroup_id) "
            Using connWrite As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using cmdWrite As New SqlClient.SqlCommand(sSql, connWrite)
                    cmdWrite.CommandType = CommandType.Text
                    connWrite.Open()
                    cmdWrite.Parameters.Add("@usergroup_path", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(usergroupath, -1, True)
                    ' BigInt matches the Long id, so large group ids are sent without narrowing.
                    cmdWrite.Parameters.Add("@usergroup_id", SqlDbType.BigInt).Value = usergroup_id
                    cmdWrite.ExecuteNonQuery()
                End Using
            End Using

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        ' Reached after the update and also after the Catch block, so False is returned whenever
        ' control gets here.
        Return (False)
    End Function

    ''' <summary>
    ''' Adds one definition row and, for list types, its option-list row, then returns the
    ''' definition id. A positive caller-supplied Id is reused, so another content language's row
    ''' can share an existing definition id. Otherwise a new id comes from GetTableMaxID on
    ''' dynamic_definition_tbl.
    ''' </summary>
    Public Function AddCustomProperty(ByVal UCPData As UserCustomPropertyData) As Long
        Dim lid As Long = 0
        With UCPData
            Try
                ' Only Id > 0 is reused; 0 and negative ids both take the generated-id branch.
                If .Id > 0 Then
                    lid = .Id
                Else
                    lid = GetTableMaxID("dynamic_definition_tbl", 1)
                End If

                Using connStoredProc As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                    Using cmdStoredProc As New SqlClient.SqlCommand("cms_AddCustomProperty", connStoredProc)
                        cmdStoredProc.CommandType = CommandType.StoredProcedure

                        cmdStoredProc.Parameters.Add("@id", SqlDbType.BigInt).Value = lid
                        ' The row is stored under the request's current language, which is also
                        ' what UpdateCustomProperty and DeleteCustomProperty with LabelOnly match
                        ' on.
                        cmdStoredProc.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                        cmdStoredProc.Parameters.Add("@label", SqlDbType.NVarChar).Value = EkFunctions.GetDbString((UCPData.Name), -1, True)
                        ' The object type is fixed to User here. GetCustomProperty,
                        ' GetAllCustomProperty and DeleteCustomProperty filter on the same
                        ' constant, so those reads and deletes see these rows.
                        cmdStoredProc.Parameters.Add("@object_type", SqlDbType.BigInt).Value = EkEnumeration.CMSObjectTypes.User
                        ' VB IIf evaluates both branches before choosing. Example: default
                        ' language 1 and current language 2 gives DBNull for this and the next six
                        ' settings, leaving only id, language, object type and label with values.
                        ' Required becomes 1 or 0 to fit the Bit column.
                        cmdStoredProc.Parameters.Add("@required", SqlDbType.Bit).Value = IIf(m_RequestInfo.ContentLanguage <> m_RequestInfo.DefaultContentLanguage, DBNull.Value, Convert.ToInt32(IIf(UCPData.Required, 1, 0)))

                        cmdStoredProc.Parameters.Add("@value_type", SqlDbType.Int).Value = IIf(m_RequestInfo.ContentLanguage <> m_RequestInfo.DefaultContentLanguage, DBNull.Value, UCPData.PropertyValueType)
                        cmdStoredProc.Parameters.Add("@display_value_type", SqlDbType.Int).Value = IIf(m_RequestInfo.ContentLanguage <> m_RequestInfo.DefaultContentLanguage, DBNull.Value, UCPData.PropertyDisplayValueType)
                        cmdStoredProc.Parameters.Add("@validation_type", SqlDbType.Int).Value = IIf(m_RequestInfo.ContentLanguage <> m_RequestInfo.DefaultContentLanguage, DBNull.Value, UCPData.PropertyValidationType)

                        ' Min and max go to the procedure as stored on UCPData, without the
                        ' GetDbString pass that UpdateCustomProperty applies to them.
                        cmdStoredProc.Parameters.Add("@min_value", SqlDbType.NVarChar).Value = IIf(m_RequestInfo.ContentLanguage <> m_RequestInfo.DefaultContentLanguage, DBNull.Value, UCPData.PropertyValidationMinVal)
                        cmdStoredProc.Parameters.Add("@max_value", SqlDbType.NVarChar).Value = IIf(m_RequestInfo.ContentLanguage <> m_RequestInfo.DefaultContentLanguage, DBNull.Value, UCPData.PropertyValidationMaxVal)
                        cmdStoredProc.Parameters.Add("@validation_msg", SqlDbType.NVarChar).Value = IIf(m_RequestInfo.ContentLanguage <> m_RequestInfo.DefaultContentLanguage, DBNull.Value, EkFunctions.GetDbString(UCPData.PropertyValidationMessage, -1, True))
                        ' Opened only after every parameter is set, just before the single
                        ' execute.
                        connStoredProc.Open()
                        cmdStoredProc.ExecuteNonQuery()
                    End Using
                End Using
                ' VB Or evaluates both comparisons; only SelectList and MultiSelectList properties
                ' get an option-list row.
                If UCPData.PropertyValueType = EkEnumeration.ObjectPropertyValueTypes.SelectList Or UCPData.PropertyValueType = EkEnumeration.ObjectPropertyValueTypes.MultiSelectList Then

                    Dim nextid As Long = 0
                    ' The data row gets its own id from GetTableMaxID on dynamic_data_tbl,
                    ' independent of the definition id lid.
                    nextid = GetTableMaxID("dynamic_data_tbl", 1)
                    Using conn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                        Using cmd As New SqlClient.SqlCommand("cms_AddUserCustomData", conn)
                            cmd.CommandType = CommandType.StoredProcedure
                            cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = nextid
                            cmd.Parameters.Add("@definition_id", SqlDbType.BigInt).Value = lid
                            ' object_id and definition_object_id of 0 mark this as the
                            ' definition's option-list row. UpdateCustomProperty later finds it by
                            ' definition_id, content language and definition_object_id = 0.
                            cmd.Parameters.Add("@object_id", SqlDbType.BigInt).Value = 0
                            cmd.Parameters.Add("@definition_object_id", SqlDbType.BigInt).Value = 0
                            ' Falls back to the default language when ContentLanguage is 0 or
                            ' negative. Example: ContentLanguage 0 with default 1 stores the row
                            ' under 1. UpdateCustomProperty matches ContentLanguage directly, with
                            ' no such fallback.
                            cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = IIf(m_RequestInfo.ContentLanguage > 0, m_RequestInfo.ContentLanguage, m_RequestInfo.DefaultContentLanguage)
                            cmd.Parameters.Add("@value_number", SqlDbType.Float).Value = DBNull.Value
                            ' The list text uses GetDbString with False as third argument, unlike
                            ' the other strings. The update path passes the same False, so both
                            ' write it the same way.
                            cmd.Parameters.Add("@value_string", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(UCPData.PropertyValidationSelectList, -1, False)
                            cmd.Parameters.Add("@value_date", SqlDbType.DateTime).Value = DBNull.Value
                            cmd.Parameters.Add("@value_bool", SqlDbType.Int).Value = DBNull.Value
                            conn.Open()
                            cmd.ExecuteNonQuery()
                        End Using
                    End Using
                End If
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try
            ' Returns the id actually used, whether supplied by the caller or generated.
            Return lid
        End With
    End Function

    ''' <summary>
    ''' Rewrites one language's definition row and, for list types, its option-list text, returning
    ''' the caller's Id. The WHERE clause uses ucpdata.ObjectType rather than the fixed User
    ''' constant that AddCustomProperty writes. A definition passed with a different ObjectType
    ''' therefore matches no row.
    ''' </summary>
    Public Function UpdateCustomProperty(ByVal ucpdata As UserCustomPropertyData) As Long
        Dim sSql As New Text.StringBuilder
        With ucpdata
            Try
                ' Only exactly 0 is rejected; the Throw lands in this method's own Catch. A
                ' negative Id passes this check and simply matches no row.
                If .Id = 0 Then
                    Throw New Exception("Invalid User Property Data!")
                End If

                ' The same StringBuilder is cleared and reused for the option-list statement
                ' further down.
                sSql.Append("UPDATE dynamic_definition_tbl ")
                sSql.Append("SET label = @label ")
                sSql.Append(",required = @required ,value_type = @value_type,display_value_type = @display_value_type ")
                sSql.Append(",validation_type = @validation_type ,min_value = @min_value ,max_value = @max_value")
                sSql.Append(",validation_msg = @validation_msg WHERE (id = @id AND content_language = @content_language ")
                sSql.Append(" AND object_type = @object_type )")

                Using connUsers As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                    Using cmdUsers As New SqlClient.SqlCommand(sSql.ToString, connUsers)
                        cmdUsers.CommandType = CommandType.Text

                        connUsers.Open()
                        cmdUsers.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                        ' Taken from the caller's object, so it must equal the object type stored
                        ' on the row for the update to apply.
                        cmdUsers.Parameters.Add("@object_type", SqlDbType.Int).Value = ucpdata.ObjectType
                        ' Label and validation message are written in every language, so a
                        ' non-default language can carry its own translated text.
                        cmdUsers.Parameters.Add("@label", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(ucpdata.Name, -1, True)
                        cmdUsers.Parameters.Add("@id", SqlDbType.BigInt).Value = .Id
                        cmdUsers.Parameters.Add("@validation_msg", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(ucpdata.PropertyValidationMessage, -1, True)
                        ' Unlike an insert, an UPDATE with DBNull writes NULL. Editing in a
                        ' non-default language therefore clears required, the three type columns
                        ' and min/max on that language's row.
                        cmdUsers.Parameters.Add("@required", SqlDbType.Int).Value = IIf(m_RequestInfo.ContentLanguage <> m_RequestInfo.DefaultContentLanguage, DBNull.Value, Convert.ToInt32(IIf(ucpdata.Required, 1, 0)))
                        cmdUsers.Parameters.Add("@value_type", SqlDbType.Int).Value = IIf(m_RequestInfo.ContentLanguage <> m_RequestInfo.DefaultContentLanguage, DBNull.Value, ucpdata.PropertyValueType)

                        cmdUsers.Parameters.Add("@display_value_type", SqlDbType.Int).Value = IIf(m_RequestInfo.ContentLanguage <> m_RequestInfo.DefaultContentLanguage, DBNull.Value, ucpdata.PropertyDisplayValueType)
                        cmdUsers.Parameters.Add("@validation_type", SqlDbType.Int).Value = IIf(m_RequestInfo.ContentLanguage <> m_RequestInfo.DefaultContentLanguage, DBNull.Value, ucpdata.PropertyValidationType)
                        ' Min and max are turned into strings with CStr before GetDbString,
                        ' whereas AddCustomProperty passes them through unchanged.
                        cmdUsers.Parameters.Add("@min_value", SqlDbType.NVarChar).Value = IIf(m_RequestInfo.ContentLanguage <> m_RequestInfo.DefaultContentLanguage, DBNull.Value, EkFunctions.GetDbString(CStr(ucpdata.PropertyValidationMinVal), -1, True))
                        cmdUsers.Parameters.Add("@max_value", SqlDbType.NVarChar).Value = IIf(m_RequestInfo.ContentLanguage <> m_RequestInfo.DefaultContentLanguage, DBNull.Value, EkFunctions.GetDbString(CStr(ucpdata.PropertyValidationMaxVal), -1, True))
                        cmdUsers.ExecuteNonQuery()
                    End Using
                End Using
                ' Only the existing option-list row is updated. If none exists for this id and
                ' language, for example after a property is changed to a list type, the UPDATE
                ' affects no rows and nothing is inserted.
                If ucpdata.PropertyValueType = EkEnumeration.ObjectPropertyValueTypes.SelectList Or ucpdata.PropertyValueType = EkEnumeration.ObjectPropertyValueTypes.MultiSelectList Then
                    ' Setting Length to 0 empties the builder so the second statement does not
                    ' carry the first one's text.
                    sSql.Length = 0
                    sSql.Append("update dynamic_data_tbl set value_string= @value_string ")
                    sSql.Append(" where definition_id= @definition_id AND content_language = @content_language AND definition_object_id = 0 ")
                    Using conn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                        Using cmd As New SqlClient.SqlCommand(sSql.ToString, conn)
                            cmd.CommandType = CommandType.Text
                            conn.Open()
                            cmd.Parameters.Add("@definition_id", SqlDbType.BigInt).Value = .Id
                            ' Matches ContentLanguage exactly; a row added under the
                            ' default-language fallback in AddCustomProperty is reached only when
                            ' the two values agree.
                            cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                            cmd.Parameters.Add("@value_string", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(ucpdata.PropertyValidationSelectList, -1, False)

                            cmd.ExecuteNonQuery()
                        End Using
                    End Using
                End If
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try
            Return .Id
        End With
    End Function
    ''' <summary>
    ''' Runs Cms_GetCustomPropertyById for one User property id, passing both the current and
    ''' default languages to the procedure. Returns Nothing when no row comes back. If several rows
    ''' come back, each iteration replaces ucpdata, so the last row read wins.
    ''' </summary>
    Public Function GetCustomProperty(ByVal ID As Long) As UserCustomPropertyData
        Dim ucpdata As UserCustomPropertyData = Nothing
        Try
            Using conn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)

                Using cmd As New SqlClient.SqlCommand("Cms_GetCustomPropertyById", conn)
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.Parameters.Add("@ContentLanguage", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    cmd.Parameters.Add("@DefaultContentLanguage", SqlDbType.Int).Value = m_RequestInfo.DefaultContentLanguage
                    cmd.Parameters.Add("@ObjectType", SqlDbType.Int).Value = EkEnumeration.CMSObjectTypes.User
                    cmd.Parameters.Add("@Id", SqlDbType.BigInt).Value = ID
                    conn.Open()
                    Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader()
                        While dr.Read()
                            ucpdata = New UserCustomPropertyData()
                            ucpdata.Id = EkFunctions.ReadDbLongNumber(dr("id"), 0)
                            ' Any required value above 0 maps to True; 0 and negatives map to
                            ' False.
                            If (EkFunctions.ReadDbWholeNumber(dr("required")) > 0) Then
                                ucpdata.Required = True
                            Else
                                ucpdata.Required = False
                            End If

                            ucpdata.Name = EkFunctions.ReadDbString(dr("label"))
                            ucpdata.PropertyValueType = EkFunctions.ReadDbWholeNumber(dr("value_type"))
                            ucpdata.PropertyDisplayValueType = EkFunctions.ReadDbWholeNumber(dr("display_value_type"))
                            ucpdata.PropertyValidationType = EkFunctions.ReadDbWholeNumber(dr("validation_type"))
                            ucpdata.PropertyValidationMinVal = EkFunctions.ReadDbString(dr("min_value"))
                            ucpdata.PropertyValidationMaxVal = EkFunctions.ReadDbString(dr("max_value"))
                            ucpdata.PropertyValidationMessage = EkFunctions.ReadDbString(dr("validation_msg"))
                            ' ContentLanguage is set from the request, not read from the row.
                            ucpdata.ContentLanguage = m_RequestInfo.ContentLanguage
                            ucpdata.PropertyValidationJSCall = EkFunctions.ReadDbString(dr("enum_postjscall"))
                            ' value_string carries the option list written by AddCustomProperty or
                            ' UpdateCustomProperty for list types.
                            ucpdata.PropertyValidationSelectList = EkFunctions.ReadDbString(dr("value_string"))
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return ucpdata
    End Function
    ''' <summary>
    ''' Returns every User property from Cms_GetAllCustomProperty in the procedure's order. Rows
    ''' with value type 5 are kept only when subscriptions exist.
    ''' </summary>
    Public Function GetAllCustomProperty(ByVal OrderBy As String) As UserCustomPropertyData()
        Dim arrResult As UserCustomPropertyData() = Nothing
        Dim i As Integer = 0
        Dim ucpdata As UserCustomPropertyData
        Dim ccol As Collection
        Dim bDisplayName As Boolean = False
        Try
            ' bDisplayName becomes True only when GetAllSubscriptions returns a collection with at
            ' least one item. A Nothing or empty collection leaves it False.
            Dim cntRW As New EkContentRW(m_RequestInfo)
            ccol = cntRW.GetAllSubscriptions

            If Not (ccol Is Nothing) Then
                If (ccol.Count() > 0) Then
                    bDisplayName = True
                End If
            End If

            ' In VB, comparing Nothing to "" is True, so a Nothing OrderBy also defaults to "sort"
            ' and ToLowerInvariant below never sees Nothing.
            If OrderBy = "" Then
                OrderBy = "sort" 'default to sort
            End If

            Using conn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)

                Using cmd As New SqlClient.SqlCommand("Cms_GetAllCustomProperty", conn)
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.Parameters.Add("@ContentLanguage", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    cmd.Parameters.Add("@DefaultContentLanguage", SqlDbType.Int).Value = m_RequestInfo.DefaultContentLanguage
                    ' The key is lowercased before being passed, so "Sort" and "sort" reach the
                    ' procedure identically.
                    cmd.Parameters.Add("@Order", SqlDbType.NVarChar).Value = OrderBy.ToLowerInvariant()
                    cmd.Parameters.Add("@ObjectType", SqlDbType.Int).Value = EkEnumeration.CMSObjectTypes.User
                    conn.Open()
                    Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader()
                        While dr.Read()
                            ucpdata = New UserCustomPropertyData()
                            ucpdata.Id = EkFunctions.ReadDbLongNumber(dr("id"), 0)
                            ucpdata.Name = EkFunctions.ReadDbString(dr("label"))
                            If (EkFunctions.ReadDbWholeNumber(dr("required")) > 0) Then
                                ucpdata.Required = True
                            Else
                                ucpdata.Required = False
                            End If
                            ucpdata.PropertyValueType = EkFunctions.ReadDbWholeNumber(dr("value_type"))
                            ucpdata.PropertyDisplayValueType = EkFunctions.ReadDbWholeNumber(dr("display_value_type"))
                            ucpdata.PropertyValidationType = EkFunctions.ReadDbWholeNumber(dr("validation_type"))
                            ucpdata.PropertyValidationMinVal = EkFunctions.ReadDbString(dr("min_value"))
                            ucpdata.PropertyValidationMaxVal = EkFunctions.ReadDbString(dr("max_value"))
                            ucpdata.PropertyValidationMessage = EkFunctions.ReadDbString(dr("validation_msg"))
                            ucpdata.ContentLanguage = m_RequestInfo.ContentLanguage
                            ucpdata.PropertyValidationJSCall = EkFunctions.ReadDbString(dr("enum_postjscall"))
                            ucpdata.PropertyValidationSelectList = EkFunctions.ReadDbString(dr("value_string"))

                            ' Rows with value type 5 need bDisplayName; rows of every other type
                            ' are always kept.
                            If (ucpdata.PropertyValueType = 5) Then
                                If (bDisplayName = True) Then
                                    ' ReDim Preserve grows the array by one slot per kept row.
                                    ' Example: three kept rows leave indices 0 to 2 filled and i
                                    ' at 3.
                                    ReDim Preserve arrResult(i)
                                    arrResult(i) = ucpdata
                                    i = i + 1
                                End If
                            Else
                                ReDim Preserve arrResult(i)
                                arrResult(i) = ucpdata
                                i = i + 1
                            End If
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        ' Nothing, not an empty array, comes back when no row is kept, so callers must test for
        ' Nothing before using Length.
        Return arrResult
    End Function

    ''' <summary>
    ''' Deletes a User property definition by id. The optional LabelOnly flag decides whether the
    ''' delete is limited to the current language's row and whether dynamic_data_tbl is touched.
    ''' Returns True once the applicable deletes have executed.
    ''' </summary>
    Public Function DeleteCustomProperty(ByVal Id As Long, Optional ByVal LabelOnly As Boolean = False) As Boolean
        Dim sSql As String = ""
        Dim success As Boolean = False
        Try
            sSql = "DELETE FROM dynamic_definition_tbl WHERE id = @id AND object_type = @object_type "
            ' With LabelOnly, only the current language's definition row is removed and
            ' dynamic_data_tbl is left untouched. Without it, the rows for every language go.
            If LabelOnly = True Then
                sSql &= " AND content_language = @content_language "
            End If

            Using conn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlClient.SqlCommand(sSql, conn)
                    cmd.CommandType = CommandType.Text
                    conn.Open()
                    ' Id and the User object type always filter the definition delete; the
                    ' language filter is added only with LabelOnly.
                    cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = Id
                    cmd.Parameters.Add("@object_type", SqlDbType.Int).Value = EkEnumeration.CMSObjectTypes.User
                    If LabelOnly = True Then
                        cmd.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                    End If
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            ' This second delete runs on its own connection after the first has completed. If it
            ' fails, the definition rows are already gone.
            If LabelOnly = False Then
                ' Filters only by definition_id, so the option-list row and any other data rows
                ' for this definition, in all languages, are removed.
                sSql = "DELETE FROM dynamic_data_tbl WHERE definition_id = @definition_id"

                Using conn As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                    Using cmd As New SqlClient.SqlCommand(sSql, conn)
                        cmd.CommandType = CommandType.Text
                        conn.Open()
                        cmd.Parameters.Add("@definition_id", SqlDbType.BigInt).Value = Id
                        cmd.ExecuteNonQuery()
                    End Using
                End Using
            End If
            ' Reached only after every statement that applies has run.
            success = True
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return success
    End Function

    ''' <summary>
    ''' Passes ItemOrder unchanged to cms_UpdateCustomPropertiesItemOrder, which interprets its
    ''' format; the text skips the GetDbString pass used elsewhere. Returns True once the procedure
    ''' has executed.
    ''' </summary>
    Public Function UpdateCustomPropertiesItemOrder(ByVal ItemOrder As String) As Boolean
        Try
            Using connWrite As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using cmdWrite As New SqlClient.SqlCommand("cms_UpdateCustomPropertiesItemOrder", connWrite)
                    cmdWrite.CommandType = CommandType.StoredProcedure
                    cmdWrite.Parameters.Add("@ItemOrder", SqlDbType.NVarChar).Value = ItemOrder
                    connWrite.Open()
                    cmdWrite.ExecuteNonQuery()
                End Using
            End Using
            Return (True)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

End Class
