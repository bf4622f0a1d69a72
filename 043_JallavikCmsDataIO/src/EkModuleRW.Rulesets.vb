' Reads and writes rule sets, condition and action templates with their parameters, and per-rule
' parameter values in SQL Server, and adds one form lookup overload. Each method opens its own
' connection from m_RequestInfo.ConnectionString and runs one parameterized statement or stored
' procedure. Using blocks close the connection again, so the methods share only that request info
' and can be called in any order. Readers return an ArrayList holding one String array per row,
' with column values at fixed indexes in SELECT order. Exceptions go through
' EkException.ThrowException, except in AddAndAssociateRule, which has no handler.
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.SharedEnumeratedTypes

Partial Public Class EkModuleRW
    Inherits EkLibraryRW


#Region "Members"
#End Region

    '--------------------------------------------
    'Begin Rules
    '--------------------------------------------
    Public Function GetRuleset(ByVal rulesetid As Int64) As System.Collections.ArrayList
        ' liResults gets one String array per matching row, so a missing id yields an empty
        ' ArrayList rather than Nothing.
        Dim liResults As New System.Collections.ArrayList
        Dim row As String()
        Try
            Using connection As New System.Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New System.Data.SqlClient.SqlCommand("SELECT rule_set_tbl_id, rule_set_name,rule_set_identifier FROM rule_set_tbl WHERE rule_set_tbl_id = @rule_set_tbl_id", connection)
                    cmd.CommandType = Data.CommandType.Text
                    ' The id is bound as a BigInt parameter instead of being concatenated into the
                    ' SQL text, so the query text stays fixed for every call.
                    cmd.Parameters.Add("@rule_set_tbl_id", SqlDbType.BigInt).Value = rulesetid
                    connection.Open()
                    Dim reader As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    Do While reader.Read()
                        ' ReDim creates a fresh array on every pass, which matters because
                        ' ArrayList stores the reference. Reusing one array would leave every
                        ' entry pointing at the last row's values. ReDim row(3) gives indexes 0 to
                        ' 3, so the array has four slots and index 3 stays Nothing.
                        ReDim row(3)
                        ' Index 0 holds the id, 1 the name and 2 the identifier, each passed
                        ' through EkFunctions.ReadDbString, so even the numeric id comes back as
                        ' text.
                        row(0) = EkFunctions.ReadDbString(reader("rule_set_tbl_id"))
                        row(1) = EkFunctions.ReadDbString(reader("rule_set_name"))
                        row(2) = EkFunctions.ReadDbString(reader("rule_set_identifier"))
                        liResults.Add(row)
                    Loop
                End Using
            End Using

            ' Returning from inside the Try still disposes the command and connection, because the
            ' Using blocks end before this line.
            Return (liResults)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        ' Reached only if EkException.ThrowException returns instead of throwing; the caller then
        ' gets Nothing, not an empty list.
        Return Nothing
    End Function

    ''' <summary>
    ''' Matches on rule_set_identifier instead of the id, and returns every row with an equal
    ''' identifier, so the list may hold zero, one or several arrays.
    ''' </summary>
    Public Function GetRuleset(ByVal identifier As String) As System.Collections.ArrayList
        Dim liResults As New System.Collections.ArrayList
        Dim row As String()
        Try
            Using connection As New System.Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New System.Data.SqlClient.SqlCommand("SELECT rule_set_tbl_id, rule_set_name,rule_set_identifier FROM rule_set_tbl WHERE rule_set_identifier = @rule_set_identifier", connection)
                    cmd.CommandType = Data.CommandType.Text
                    cmd.Parameters.Add("@rule_set_identifier", SqlDbType.NVarChar).Value = identifier
                    connection.Open()
                    Dim reader As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    Do While reader.Read()
                        ' A new four-slot array is built for each row, as in the id overload, and
                        ' only indexes 0 to 2 are filled.
                        ReDim row(3)
                        row(0) = EkFunctions.ReadDbString(reader("rule_set_tbl_id"))
                        row(1) = EkFunctions.ReadDbString(reader("rule_set_name"))
                        row(2) = EkFunctions.ReadDbString(reader("rule_set_identifier"))
                        liResults.Add(row)
                    Loop
                End Using
            End Using

            Return (liResults)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Delegates the whole removal to the stored procedure dbo.cms_delete_ruleset. Which related
    ''' rows it touches is decided there, not here.
    ''' </summary>
    Public Function DeleteRuleset(ByVal rulesetid As Int64) As Int64
        Dim retVal As Int64 = 0

        Try
            Using connection As New System.Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New System.Data.SqlClient.SqlCommand("dbo.cms_delete_ruleset", connection)
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.Parameters.Add("@rulesetid", SqlDbType.BigInt).Value = rulesetid
                    connection.Open()
                    ' The affected-row count from ExecuteNonQuery is discarded.
                    cmd.ExecuteNonQuery()
                End Using
            End Using

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return (retVal)
    End Function


    ''' <summary>
    ''' Returns every condition template sorted by template_name. Index 0 is the id, 1 the name and
    ''' 2 the raw template XML as a string.
    ''' </summary>
    Public Function GetAllConditionTemplates() As System.Collections.ArrayList
        Dim liResults As New System.Collections.ArrayList
        Dim row As String()
        Try
            Using connection As New System.Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New System.Data.SqlClient.SqlCommand("SELECT condition_template_tbl_id, template_name, template_xml FROM condition_template_tbl ORDER BY template_name", connection)
                    cmd.CommandType = Data.CommandType.Text
                    connection.Open()
                    Dim reader As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    Do While reader.Read()
                        ReDim row(3)
                        row(0) = EkFunctions.ReadDbString(reader("condition_template_tbl_id"))
                        row(1) = EkFunctions.ReadDbString(reader("template_name"))
                        row(2) = EkFunctions.ReadDbString(reader("template_xml"))
                        liResults.Add(row)
                    Loop
                End Using
            End Using

            Return (liResults)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Same row layout and ordering as GetAllConditionTemplates, read from action_template_tbl.
    ''' </summary>
    Public Function GetAllActionTemplates() As System.Collections.ArrayList
        Dim liResults As New System.Collections.ArrayList
        Dim row As String()
        Try
            Using connection As New System.Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New System.Data.SqlClient.SqlCommand("SELECT action_template_tbl_id, template_name, template_xml FROM action_template_tbl ORDER BY template_name", connection)
                    cmd.CommandType = Data.CommandType.Text
                    connection.Open()
                    Dim reader As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    Do While reader.Read()
                        ReDim row(3)
                        row(0) = EkFunctions.ReadDbString(reader("action_template_tbl_id"))
                        row(1) = EkFunctions.ReadDbString(reader("template_name"))
                        row(2) = EkFunctions.ReadDbString(reader("template_xml"))
                        liResults.Add(row)
                    Loop
                End Using
            End Using

            Return (liResults)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the parameters of all condition templates, sorted first by template id and then by
    ''' name, so each template's parameters sit next to each other. Index 0 is the parameter id, 1
    ''' the template id, 2 the name, 3 the type and 4 the default value.
    ''' </summary>
    Public Function GetAllConditionTemplateParams() As System.Collections.ArrayList
        Dim liResults As New System.Collections.ArrayList
        Dim row As String()
        Try
            Using connection As New System.Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New System.Data.SqlClient.SqlCommand("SELECT con_tmpl_param_tbl_id, condition_template_id, parameter_name, parameter_type, default_value FROM con_tmpl_param_tbl ORDER BY condition_template_id, parameter_name", connection)
                    cmd.CommandType = Data.CommandType.Text
                    connection.Open()
                    Dim reader As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    Do While reader.Read()
                        ' ReDim row(5) makes six slots, and indexes 0 to 4 are filled.
                        ReDim row(5)
                        row(0) = EkFunctions.ReadDbString(reader("con_tmpl_param_tbl_id"))
                        row(1) = EkFunctions.ReadDbString(reader("condition_template_id"))
                        row(2) = EkFunctions.ReadDbString(reader("parameter_name"))
                        row(3) = EkFunctions.ReadDbString(reader("parameter_type"))
                        row(4) = EkFunctions.ReadDbString(reader("default_value"))
                        liResults.Add(row)
                    Loop
                End Using
            End Using

            Return (liResults)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Mirrors GetAllConditionTemplateParams for action templates, with the same five-column layout
    ''' and the same template-then-name ordering.
    ''' </summary>
    Public Function GetAllActionTemplateParams() As System.Collections.ArrayList
        Dim liResults As New System.Collections.ArrayList
        Dim row As String()
        Try
            Using connection As New System.Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New System.Data.SqlClient.SqlCommand("SELECT act_tmpl_param_tbl_id, action_template_id, parameter_name, parameter_type, default_value FROM act_tmpl_param_tbl ORDER BY action_template_id, parameter_name", connection)
                    cmd.CommandType = Data.CommandType.Text
                    connection.Open()
                    Dim reader As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    Do While reader.Read()
                        ReDim row(5)
                        row(0) = EkFunctions.ReadDbString(reader("act_tmpl_param_tbl_id"))
                        row(1) = EkFunctions.ReadDbString(reader("action_template_id"))
                        row(2) = EkFunctions.ReadDbString(reader("parameter_name"))
                        row(3) = EkFunctions.ReadDbString(reader("parameter_type"))
                        row(4) = EkFunctions.ReadDbString(reader("default_value"))
                        liResults.Add(row)
                    Loop
                End Using
            End Using

            Return (liResults)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return Nothing
    End Function

    Public Function AddAndAssociateRule(ByVal rulesetID As Int64, ByVal rulename As String, ByVal ruleXML As String) As Int64
        Dim ruleid As Int64 = 0
        Using connection As New System.Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using cmd As New System.Data.SqlClient.SqlCommand("cms_addandassociaterule", connection)
                cmd.CommandType = CommandType.StoredProcedure
                cmd.Parameters.Add("@rule_set_id", SqlDbType.BigInt).Value = rulesetID
                ' The Size of 255 makes SqlClient cut longer rule names to 255 characters when
                ' sending them.
                cmd.Parameters.Add("@rule_name", SqlDbType.NVarChar, 255).Value = rulename
                cmd.Parameters.Add("@rule_xml", SqlDbType.NVarChar).Value = ruleXML
                ' The output parameter must be added before execution so the procedure has
                ' somewhere to write the new rule id.
                cmd.Parameters.Add("@rule_tbl_id", SqlDbType.BigInt).Direction = ParameterDirection.Output
                connection.Open()
                cmd.ExecuteNonQuery()
                ' The output value is only available after ExecuteNonQuery returns. If the
                ' procedure leaves it as DBNull, Convert.ToInt64 throws an InvalidCastException.
                ruleid = Convert.ToInt64(cmd.Parameters("@rule_tbl_id").Value)
            End Using
        End Using

        Return (ruleid)
    End Function

    ''' <summary>
    ''' Inserts one parameter value for a rule and template into rule_to_template_param_tbl and
    ''' returns the key it used. ClearRuleParams and GetRuleParams act on the same table by rule_id.
    ''' </summary>
    Public Function AddRuleParam(ByVal ruleid As Int64, ByVal templateid As Int64, ByVal paramname As String, ByVal paramvalue As String, ByVal type As String) As Int64
        Dim m_iID As Int64 = 0
        Try
            ' The key is taken from GetTableMaxID for this table name with argument 1, before the
            ' connection opens. The INSERT then supplies it explicitly, not leaving it to the
            ' database.
            m_iID = GetTableMaxID("rule_to_template_param_tbl", 1)
            Using connection As New System.Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New System.Data.SqlClient.SqlCommand("INSERT INTO rule_to_template_param_tbl (rule_to_template_param_tbl_id, rule_id, template_id, param_name, param_value, type) VALUES (@rule_to_template_param_tbl_id, @rule_id, @template_id, @param_name, @param_value, @type)", connection)
                    cmd.CommandType = Data.CommandType.Text
                    cmd.Parameters.Add("@rule_to_template_param_tbl_id", SqlDbType.BigInt).Value = m_iID
                    cmd.Parameters.Add("@rule_id", SqlDbType.BigInt).Value = ruleid
                    cmd.Parameters.Add("@template_id", SqlDbType.BigInt).Value = templateid
                    cmd.Parameters.Add("@param_name", SqlDbType.NVarChar).Value = paramname
                    cmd.Parameters.Add("@param_value", SqlDbType.NVarChar).Value = paramvalue
                    cmd.Parameters.Add("@type", SqlDbType.NVarChar).Value = type
                    connection.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        ' The returned value is the key computed before the INSERT, so it matches the row written
        ' when no exception escapes.
        Return (m_iID)
    End Function

    ''' <summary>
    ''' Deletes every parameter row whose rule_id matches, whatever its template. A rule with no
    ''' rows is not an error, and ExecuteNonQuery simply affects zero rows.
    ''' </summary>
    Public Sub ClearRuleParams(ByVal ruleid As Int64)
        Try
            Using connection As New System.Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New System.Data.SqlClient.SqlCommand("DELETE FROM rule_to_template_param_tbl WHERE rule_id = @rule_id", connection)
                    cmd.CommandType = Data.CommandType.Text
                    cmd.Parameters.Add("@rule_id", SqlDbType.BigInt).Value = ruleid
                    connection.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using


        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads all parameter rows for one rule. The query has no ORDER BY, so the database decides
    ''' the order. Index 0 is the row id, 1 the rule id, 2 the template id, 3 the name, 4 the value
    ''' and 5 the type.
    ''' </summary>
    Public Function GetRuleParams(ByVal RuleID As Int64) As System.Collections.ArrayList
        Dim liResults As New System.Collections.ArrayList
        Dim row As String()
        Try
            Using connection As New System.Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New System.Data.SqlClient.SqlCommand("SELECT rule_to_template_param_tbl_id, rule_id, template_id, param_name, param_value, type FROM rule_to_template_param_tbl WHERE rule_id = @rule_id", connection)
                    cmd.CommandType = Data.CommandType.Text
                    cmd.Parameters.Add("@rule_id", SqlDbType.BigInt).Value = RuleID
                    connection.Open()
                    Dim reader As SqlClient.SqlDataReader = cmd.ExecuteReader()
                    Do While reader.Read()
                        ' ReDim row(6) allocates seven slots, and indexes 0 to 5 are filled.
                        ReDim row(6)
                        row(0) = EkFunctions.ReadDbString(reader("rule_to_template_param_tbl_id"))
                        row(1) = EkFunctions.ReadDbString(reader("rule_id"))
                        row(2) = EkFunctions.ReadDbString(reader("template_id"))
                        row(3) = EkFunctions.ReadDbString(reader("param_name"))
                        row(4) = EkFunctions.ReadDbString(reader("param_value"))
                        row(5) = EkFunctions.ReadDbString(reader("type"))
                        liResults.Add(row)
                    Loop
                End Using
            End Using

            Return (liResults)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return Nothing
    End Function

    '--------------------------------------------
    'End  Rules
    '--------------------------------------------

#Region "Form RW"


    ''' <summary>
    ''' Overload that uses the default language of the enterprise
    ''' </summary>
    Public Function GetFormWithValidation(ByVal Id As Long) As FormData

        ' The language comes from m_RequestInfo.DefaultContentLanguage at call time, so it follows
        ' the request info this instance holds.
        Return GetFormWithValidation(Id, m_RequestInfo.DefaultContentLanguage)
    End Function

#End Region

End Class
