' Data-access methods for task history, folder data, stylesheet paths, rules and rule sets. Each
' method that reaches the database opens its own SqlConnection from m_RequestInfo.ConnectionString
' and disposes it before returning. Query results come back in one of three forms: a Collection
' keyed by column name, a String array per row inside an ArrayList, or a live reader handed to a
' caller-supplied collection object. A rule's membership in a rule set is stored in
' rule_to_rule_set_tbl with an order_id and a one-letter status; AddAssociatedRules and
' AssociateRulestoRuleset write it, and GetRulesForRuleset and GetSelectableRules read it back.
' Most methods pass caught exceptions to EkException.ThrowException, but getAllFolderData,
' AddAssociatedRules and AssociateRulestoRuleset have no handler.
#Region "Imports"
Imports System.Data
Imports System.Data.Sql
Imports System.Data.SqlTypes
Imports System.Data.SqlClient

Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Instrumentation
Imports Jallavik.Cms.DataIO.LicenseManager
#End Region

Partial Public Class EkModuleRW
    Inherits EkLibraryRW
#Region "Member Variable"
#End Region

#Region "Functions"

#Region "Module Content Specific"

    ''' <summary>
    ''' Loads task_history rows whose change_date falls between StartTime and EndTime, inclusive at
    ''' both ends. It does not return the rows; it passes the open reader to
    ''' getTaskHistoryColObj.GetTaskHistoryCollection. Both times arrive as strings and are
    ''' converted only when the parameters are bound.
    ''' </summary>
    Public Sub GetTaskHistoryForTime(ByVal StartTime As String, ByRef getTaskHistoryColObj As IGetTaskHistoryCol, ByVal EndTime As String, ByVal strOrderBy As String)
        Try
            Dim sqlselect As String = "SELECT task_history.entry_id,task_history.task_id,task_history.action_by_id,task_history.change_type,task_history.change_data,task_history.change_date,task_history.change_note_id " & _
                " FROM task_history "
#Region "Construct WHERE clause"
            ' The time bounds go in as parameters. Only the ORDER BY column below is spliced into
            ' the SQL text.
            sqlselect = sqlselect & " WHERE task_history.change_date <= @EndTime And task_history.change_date >= @StartTime"
#End Region

#Region "Construct ORDER BY clause"
            Dim orderBySQL As String
            ' Maps the caller's sort key to a fixed column name, so strOrderBy itself never
            ' reaches the SQL. For example, "initiator" becomes "ORDER BY action_by_id".
            Select Case strOrderBy
                Case "activity"
                    orderBySQL = "change_type"
                Case "task_id"
                    orderBySQL = "task_id"
                Case "initiator"
                    orderBySQL = "action_by_id"
                Case "change_date"
                    orderBySQL = "change_date"
                ' Any unrecognised key, including an empty or Nothing string, falls back to
                ' ascending change_date.
                Case Else
                    orderBySQL = "change_date asc"
            End Select
            sqlselect = sqlselect & " ORDER BY " & orderBySQL
#End Region

            Using connection As New System.Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New System.Data.SqlClient.SqlCommand(sqlselect.ToString(), connection)
                    command.CommandType = CommandType.Text
                    ' Convert.ToDateTime throws on text it cannot parse. That exception lands in
                    ' the Catch below before the connection is opened.
                    command.Parameters.Add("@EndTime", SqlDbType.DateTime).Value = Convert.ToDateTime(EndTime)

                    command.Parameters.Add("@StartTime", SqlDbType.DateTime).Value = Convert.ToDateTime(StartTime)
                    ' The reader is consumed inside GetTaskHistoryCollection while this connection
                    ' is still open. Once the Using blocks end, the connection closes and the
                    ' reader can no longer be read.
                    connection.Open()

                    ' create the data reader object
                    getTaskHistoryColObj.GetTaskHistoryCollection(command.ExecuteReader)

                End Using
            End Using
        Catch ex As Exception
            ' Errors from parsing, connecting or reading all end up here.
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
    End Sub

    '
    '	Returns a Collection of Collections : folder_id, parent_id, folder_name, folder_description, inherit_permissions, inherit_permissions_from,
    '		inherit_xml, inherit_xml_from, private_content, style_sheet, approval_method, inherit_meta, inherit_meta_from
    '
    Public Function getAllFolderData() As Microsoft.VisualBasic.Collection
        ' This first Collection is replaced by a fresh one for every row. Without that, every
        ' entry in result would share the same keyed values.
        Dim aReturnValue As New Microsoft.VisualBasic.Collection
        Dim result As New Microsoft.VisualBasic.Collection
        ' Rows are sorted by parent_id, then folder_id, so all siblings arrive together under
        ' their parent.
        Dim sSql As String = "SELECT folder_id, parent_id, folder_name, folder_description, inherit_permissions, inherit_permissions_from, " & _
                           "inherit_xml, inherit_xml_from, private_content, style_sheet, approval_method, inherit_meta, inherit_meta_from " & _
                           "FROM content_folder_tbl order by parent_id, folder_id"

        Using connection As New System.Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            Using command As New System.Data.SqlClient.SqlCommand(sSql.ToString(), connection)
                command.CommandType = CommandType.Text
                connection.Open()

                ' There is no Try here, so connection or read errors propagate directly to the
                ' caller. An empty folder table returns an empty result Collection.
                Using dr As SqlDataReader = command.ExecuteReader()
                    While dr.Read()
                        aReturnValue = New Collection
                        ' Numeric id columns are read through ReadDbLongNumber with a default of
                        ' 0. The flag-like columns are read with ReadDbWholeNumber, and text
                        ' columns with ReadDbString.
                        aReturnValue.Add(EkFunctions.ReadDbLongNumber(dr("folder_id"), 0), "folder_id")
                        aReturnValue.Add(EkFunctions.ReadDbLongNumber(dr("parent_id"), 0), "parent_id")
                        aReturnValue.Add(EkFunctions.ReadDbString(dr("folder_name")), "folder_name")
                        aReturnValue.Add(EkFunctions.ReadDbString(dr("folder_description")), "folder_description")
                        aReturnValue.Add(EkFunctions.ReadDbWholeNumber(dr("inherit_permissions")), "inherit_permissions")
                        aReturnValue.Add(EkFunctions.ReadDbLongNumber(dr("inherit_permissions_from"), 0), "inherit_permissions_from")
                        aReturnValue.Add(EkFunctions.ReadDbWholeNumber(dr("inherit_xml")), "inherit_xml")
                        aReturnValue.Add(EkFunctions.ReadDbLongNumber(dr("inherit_xml_from"), 0), "inherit_xml_from")
                        aReturnValue.Add(EkFunctions.ReadDbWholeNumber(dr("private_content")), "private_content")
                        aReturnValue.Add(EkFunctions.ReadDbString(dr("style_sheet")), "style_sheet")
                        aReturnValue.Add(EkFunctions.ReadDbWholeNumber(dr("approval_method")), "approval_method")
                        aReturnValue.Add(EkFunctions.ReadDbWholeNumber(dr("inherit_meta")), "inherit_meta")
                        aReturnValue.Add(EkFunctions.ReadDbLongNumber(dr("inherit_meta_from"), 0), "inherit_meta_from")
                        ' Each row is added without a key, so callers reach rows by position
                        ' (1-based in a VB Collection) and fields by column name.
                        result.Add(aReturnValue)
                    End While
                End Using
            End Using
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Builds a file-system path to a display stylesheet from the application path, the XSLT
    ''' folder, and "&lt;type&gt;_&lt;name&gt;.xsl".
    ''' </summary>
    Public Function getDisplayXSL(ByVal displayName As String, ByVal displayType As String) As String
        Dim aReturnValue As String

        aReturnValue = ""

        Try
            ' Only displayType and displayName are trimmed. PhysicalAppPath and AppXSLTPath are
            ' joined exactly as configured, and one "/" is inserted before the file name. For
            ' example, type " list " and name "news" give ".../list_news.xsl".
            aReturnValue = m_RequestInfo.PhysicalAppPath + m_RequestInfo.AppXSLTPath + "/" + Trim(displayType) + "_" + Trim(displayName) + ".xsl"
            ' Every forward slash, including any inside the configured paths, becomes a backslash,
            ' producing a Windows-style path.
            aReturnValue = aReturnValue.Replace("/", "\")

            Return aReturnValue
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try

        ' Reached only after the Catch. It returns whatever path had been built before the
        ' failure, or "" if nothing was built.
        Return aReturnValue
    End Function

    ''' <summary>
    ''' Wraps ruleid in a Long array and delegates to GetRules. The result has the same
    ''' String-array-per-row shape as GetRules.
    ''' </summary>
    Public Function GetRule(ByVal ruleid As Long) As ArrayList
        Dim myArr() As Long
        Try
            ReDim myArr(1)
            myArr(0) = ruleid
            Return GetRules(myArr)
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
            Return Nothing
        Finally
            ' Clears the local reference whether GetRules succeeded or threw.
            myArr = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Asks the scalar database function IsValidRuleName about rulename for the given rule id, and
    ''' converts the single value it returns to a Boolean. The result stays False if anything fails.
    ''' </summary>
    Public Function GetRuleByName(ByVal rulename As String, ByVal ruleid As Long) As Boolean
        Dim returnValue As Boolean = False
        Try
            Using connection As New System.Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New System.Data.SqlClient.SqlCommand("select dbo.IsValidRuleName(@rule_name,@rule_tbl_id)", connection)
                    command.CommandType = CommandType.Text
                    ' The name parameter is declared as NVarChar(255), whereas the rule-set name
                    ' check below uses NVarChar(50).
                    command.Parameters.Add("@rule_name", SqlDbType.NVarChar, 255).Value = rulename
                    command.Parameters.Add("@rule_tbl_id", SqlDbType.BigInt).Value = ruleid
                    connection.Open()
                    returnValue = Convert.ToBoolean(command.ExecuteScalar)
                End Using
            End Using
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try

        Return returnValue
    End Function

    ''' <summary>
    ''' Rule-set counterpart of GetRuleByName. It calls IsValidRuleSetName with the name and
    ''' rule_set_tbl_id and returns its scalar result as a Boolean, or False after an error.
    ''' </summary>
    Public Function GetRuleSetByName(ByVal rulesetname As String, ByVal rulesetid As Long) As Boolean
        Dim returnValue As Boolean = False
        Try
            Using connection As New System.Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New System.Data.SqlClient.SqlCommand("select dbo.IsValidRuleSetName(@rule_set_name,@rule_set_tbl_id)", connection)
                    command.CommandType = CommandType.Text

                    command.Parameters.Add("@rule_set_name", SqlDbType.NVarChar, 50).Value = rulesetname
                    command.Parameters.Add("@rule_set_tbl_id", SqlDbType.BigInt).Value = rulesetid
                    connection.Open()
                    returnValue = Convert.ToBoolean(command.ExecuteScalar)
                End Using
            End Using
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try

        Return returnValue
    End Function

    ''' <summary>
    ''' Overwrites the name and XML of one rule_tbl row matched by ruleid. If no row has that id,
    ''' the UPDATE affects nothing and no error is raised here.
    ''' </summary>
    Public Sub UpdateRule(ByVal ruleid As Long, ByVal RuleName As String, ByVal RuleXML As String)

        Try
            Using connection As New System.Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New System.Data.SqlClient.SqlCommand("UPDATE rule_tbl SET rule_name = @rule_name, rule_xml = @rule_xml WHERE rule_tbl_id = @rule_tbl_id", connection)
                    command.CommandType = CommandType.Text
                    ' These NVarChar parameters have no declared size, so the length is taken from
                    ' the value supplied.
                    command.Parameters.Add("@rule_name", SqlDbType.NVarChar).Value = RuleName
                    command.Parameters.Add("@rule_xml", SqlDbType.NVarChar).Value = RuleXML
                    command.Parameters.Add("@rule_tbl_id", SqlDbType.BigInt).Value = ruleid
                    connection.Open()
                    command.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
    End Sub

    '
    '	Returns an array list with arrays for each rule
    '		rule(0) = rule_tbl_id
    '		rule(1) = rule_name
    '		rule(2) = rule_xml
    '
    Public Function GetSelectableRules(ByVal rulesetid As Long) As ArrayList
        ' Lists every rule not yet linked to rulesetid, in either status, sorted by rule_name.
        ' This is the pool a caller can add to that set.
        Dim retArr As New ArrayList
        Dim aSQL As String = "SELECT rule_tbl_id, rule_name, rule_xml FROM rule_tbl WHERE (NOT (rule_tbl_id IN " & _
            "(SELECT rule_id FROM rule_to_rule_set_tbl WHERE rule_set_id = @rule_set_id))) ORDER BY rule_name"

        Try

            Using connection As New System.Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New System.Data.SqlClient.SqlCommand(aSQL, connection)
                    command.CommandType = CommandType.Text
                    command.Parameters.Add("@rule_set_id", SqlDbType.BigInt).Value = rulesetid

                    connection.Open()
                    ' Every column, including the numeric id, is read as a string. Each row
                    ' becomes an array whose slots 0 to 2 hold id, name and XML.
                    Dim myReader As SqlDataReader = command.ExecuteReader()
                    While myReader.Read()
                        Dim rule(3) As String
                        rule(0) = EkFunctions.ReadDbString(myReader("rule_tbl_id"))
                        rule(1) = EkFunctions.ReadDbString(myReader("rule_name"))
                        rule(2) = EkFunctions.ReadDbString(myReader("rule_xml"))
                        retArr.Add(rule)
                    End While
                End Using
            End Using
            Return retArr

        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
        ' Reached only when the Catch runs. In that case the caller gets Nothing instead of an
        ' empty list.
        Return Nothing
    End Function

    '
    '	Returns an array list with arrays for each rule
    '		rule(0) = rule_tbl_id
    '		rule(1) = rule_name
    '		rule(2) = rule_xml
    Public Function GetRules(ByVal ruleIDs() As Long) As ArrayList
        ' Fetches the rules whose ids appear in ruleIDs. The ids are passed as one comma-separated
        ' string, which dbo.splitid breaks back into rows on the server.
        Dim retArr As New ArrayList
        Dim sqlString As String
        Dim aSQL As String = "SELECT rule_tbl_id, rule_name, rule_xml FROM rule_tbl WHERE rule_tbl_id IN ( select id from dbo.splitid(@ruleIDs, ',') )"

        Dim idx As Integer = 0
        sqlString = ""
        Try
            ' Joins the ids with commas and no trailing separator. For example, {5, 9, 12} becomes
            ' "5,9,12". An empty array gives "".
            For idx = 0 To ruleIDs.Length - 1
                sqlString &= ruleIDs(idx).ToString
                If idx < (ruleIDs.Length - 1) Then
                    sqlString &= ","
                End If
            Next
            Using connection As New System.Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New System.Data.SqlClient.SqlCommand(aSQL, connection)
                    command.CommandType = CommandType.Text
                    ' Sending one string parameter keeps the SQL text fixed however many ids are
                    ' requested.
                    command.Parameters.Add("@ruleIDs", SqlDbType.NVarChar).Value = sqlString

                    connection.Open()
                    Dim myReader As SqlDataReader = command.ExecuteReader()
                    While myReader.Read()
                        Dim rule(3) As String
                        rule(0) = EkFunctions.ReadDbString(myReader("rule_tbl_id"))
                        rule(1) = EkFunctions.ReadDbString(myReader("rule_name"))
                        rule(2) = EkFunctions.ReadDbString(myReader("rule_xml"))
                        retArr.Add(rule)
                    End While
                End Using
                ' The list is returned from inside the connection's Using block, so the connection
                ' is still disposed on the way out.
                Return retArr
            End Using
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
        Return Nothing
    End Function

    '
    '	Returns an array list with arrays for each rule
    '		rule(0) = rule_tbl_id
    '		rule(1) = rule_name
    '		rule(2) = rule_xml
    '		rule(3) = rule is enabled (T/F)

    Public Function GetRulesForRuleset(ByVal rulesetID As Long) As ArrayList
        ' Reads the rules attached to a rule set through the stored procedure
        ' cms_getrulesforruleset. Each row is returned as a String array in an ArrayList, in the
        ' order the procedure gives them.
        Dim aReturnValue As New ArrayList

        Try
            Using connection As New System.Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New System.Data.SqlClient.SqlCommand("dbo.cms_getrulesforruleset", connection)
                    command.CommandType = CommandType.StoredProcedure
                    command.Parameters.Add("@rule_set_id", SqlDbType.BigInt).Value = rulesetID

                    connection.Open()
                    Dim myReader As SqlDataReader = command.ExecuteReader()
                    While myReader.Read()
                        ' Rule arrays here have a fourth used slot that holds the status as "true"
                        ' or "false".
                        Dim rule(4) As String
                        rule(0) = EkFunctions.ReadDbString(myReader("rule_tbl_id"))
                        rule(1) = EkFunctions.ReadDbString(myReader("rule_name"))
                        rule(2) = EkFunctions.ReadDbString(myReader("rule_xml"))
                        ' Only status "A" maps to "true". Any other value, including the "E" rows
                        ' written by AssociateRulestoRuleset, comes back as "false".
                        If EkFunctions.ReadDbString(myReader("rule_status")) = "A" Then
                            rule(3) = "true"
                        Else
                            rule(3) = "false"
                        End If
                        aReturnValue.Add(rule)
                    End While
                End Using
            End Using
            Return aReturnValue

        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Appends rules to a rule set as status "A" entries. It keeps any existing links and numbers
    ''' the new ones after the highest current "A" order_id.
    ''' </summary>
    Public Sub AddAssociatedRules(ByVal rulesetid As Long, ByVal aRuleIds() As String)
        Dim sResult As String = String.Empty
        Dim idx As Integer = 0
        Dim MaxOrderID As Integer = 0

        Using connection As New System.Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            ' MAX over no matching rows yields NULL. Convert.ToString then turns it into an empty
            ' string, which fails the numeric test below.
            Using command As New System.Data.SqlClient.SqlCommand("SELECT MAX(order_id) as max FROM rule_to_rule_set_tbl WHERE rule_set_id =@rule_set_id AND rule_status = 'A'", connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@rule_set_id", SqlDbType.BigInt).Value = rulesetid
                connection.Open()
                sResult = Convert.ToString(command.ExecuteScalar)
            End Using
        End Using

        ' With no existing "A" rows, MaxOrderID starts at 0, so the first appended rule gets order
        ' 1. If the current maximum is 4, three new ids get orders 5, 6 and 7.
        If EkFunctions.IsNumeric(sResult) Then
            MaxOrderID = Convert.ToInt32(sResult)
        Else
            MaxOrderID = 0
        End If

        MaxOrderID = MaxOrderID + 1
        ' An empty id array skips the second connection entirely.
        If aRuleIds.Length > 0 Then
            Using connection As New System.Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New System.Data.SqlClient.SqlCommand("dbo.cms_addassociatedrules", connection)
                    command.CommandType = CommandType.StoredProcedure
                    connection.Open()
                    ' One command object is reused for every rule, so its parameters must be
                    ' cleared each time. Otherwise each call would carry duplicate parameter
                    ' names.
                    For idx = 0 To aRuleIds.Length - 1
                        command.Parameters.Clear()
                        ' Unlike AssociateRulestoRuleset, this code does not pre-check the ids. A
                        ' non-numeric entry makes Convert.ToInt64 throw, and the rules already
                        ' inserted stay in place.
                        command.Parameters.Add("@rule_id", SqlDbType.BigInt).Value = Convert.ToInt64(aRuleIds(idx))
                        command.Parameters.Add("@rule_set_id", SqlDbType.BigInt).Value = rulesetid
                        command.Parameters.Add("@order_id", SqlDbType.Int).Value = MaxOrderID
                        command.Parameters.Add("@rule_status", SqlDbType.NVarChar, 1).Value = "A"
                        MaxOrderID = MaxOrderID + 1
                        command.ExecuteNonQuery()
                    Next
                End Using
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Replaces a rule set's links completely. It deletes every existing link, then inserts aRuleID
    ''' as status "A" and aEnabledRuleIds as status "E", each list in its given order.
    ''' </summary>
    Public Sub AssociateRulestoRuleset(ByVal rulesetid As Long, ByVal aRuleID() As String, ByVal aEnabledRuleIds() As String)

        Dim idx As Integer = 0
        Dim OrderID As Integer = 1
        Dim MaxOrderID As Integer = 100000

        Using connection As New System.Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
            ' The delete runs on its own connection, without a transaction around the inserts. If
            ' a later insert fails, the set keeps only the rows written up to that point.
            Using command As New System.Data.SqlClient.SqlCommand("DELETE FROM rule_to_rule_set_tbl WHERE rule_set_id = @rule_set_id", connection)
                command.CommandType = CommandType.Text
                command.Parameters.Add("@rule_set_id", SqlDbType.BigInt).Value = rulesetid
                connection.Open()
                command.ExecuteNonQuery()
            End Using
        End Using


        ' Either array being Nothing raises an exception at its Length check, because this method
        ' has no handler.
        If aRuleID.Length > 0 Then
            Using connection As New System.Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New System.Data.SqlClient.SqlCommand("dbo.cms_addassociatedrules", connection)
                    command.CommandType = CommandType.StoredProcedure
                    connection.Open()
                    For idx = 0 To aRuleID.Length - 1
                        ' Non-numeric ids are skipped without using up an order number. For
                        ' example, {"7", "x", "9"} stores rule 7 at order 1 and rule 9 at order 2.
                        If EkFunctions.IsNumeric(aRuleID(idx)) Then
                            command.Parameters.Clear()
                            command.Parameters.Add("@rule_id", SqlDbType.BigInt).Value = Convert.ToInt64(aRuleID(idx))
                            command.Parameters.Add("@rule_set_id", SqlDbType.BigInt).Value = rulesetid
                            command.Parameters.Add("@order_id", SqlDbType.Int).Value = OrderID
                            command.Parameters.Add("@rule_status", SqlDbType.NVarChar, 1).Value = "A"
                            OrderID = OrderID + 1
                            command.ExecuteNonQuery()
                        End If
                    Next
                End Using
            End Using
        End If


        ' "E" entries are numbered from 100000 upward rather than continuing from the "A"
        ' sequence. Rules passed in both arrays are inserted twice, once under each status.
        If aEnabledRuleIds.Length > 0 Then
            Using connection As New System.Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New System.Data.SqlClient.SqlCommand("dbo.cms_addassociatedrules", connection)
                    command.CommandType = CommandType.StoredProcedure
                    connection.Open()
                    For idx = 0 To aEnabledRuleIds.Length - 1
                        If EkFunctions.IsNumeric(aEnabledRuleIds(idx)) Then
                            command.Parameters.Clear()
                            command.Parameters.Add("@rule_id", SqlDbType.BigInt).Value = Convert.ToInt64(aEnabledRuleIds(idx))
                            command.Parameters.Add("@rule_set_id", SqlDbType.BigInt).Value = rulesetid
                            command.Parameters.Add("@order_id", SqlDbType.Int).Value = MaxOrderID
                            command.Parameters.Add("@rule_status", SqlDbType.NVarChar, 1).Value = "E"
                            MaxOrderID = MaxOrderID + 1
                            command.ExecuteNonQuery()
                        End If
                    Next
                End Using
            End Using
        End If

    End Sub

    ''' <summary>
    ''' Creates a rule_set_tbl row and returns its id. The id comes from
    ''' GetTableMaxID("rule_set_tbl", 1) and is used as the primary key in the INSERT.
    ''' </summary>
    Public Function AddRuleSet(ByVal sName As String, ByVal identifier As String) As Long
        Dim rulesetid As Long = 0

        Try

            ' The id is obtained in a separate call before the INSERT, so it is known and returned
            ' even though the INSERT does not generate it.
            rulesetid = GetTableMaxID("rule_set_tbl", 1)
            Using connection As New System.Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New System.Data.SqlClient.SqlCommand("INSERT INTO rule_set_tbl (rule_set_tbl_id, rule_set_name, rule_set_identifier) VALUES (@rule_set_tbl_id, @rule_set_name, @rule_set_identifier)", connection)
                    command.CommandType = CommandType.Text
                    command.Parameters.Add("@rule_set_tbl_id", SqlDbType.BigInt).Value = rulesetid
                    command.Parameters.Add("@rule_set_name", SqlDbType.NVarChar).Value = sName
                    command.Parameters.Add("@rule_set_identifier", SqlDbType.NVarChar).Value = identifier
                    connection.Open()
                    command.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try

        ' If an error is caught after the id was obtained, that id is still returned. If the
        ' failure came earlier, 0 is returned.
        Return rulesetid

    End Function

    ''' <summary>
    ''' Renames one rule set by id. It returns the id it was given, whether or not any row matched
    ''' or the update succeeded.
    ''' </summary>
    Public Function UpdateRuleSet(ByVal rulesetID As Long, ByVal sName As String) As Long

        Dim retVal As Long = rulesetID

        Try
            Using connection As New System.Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New System.Data.SqlClient.SqlCommand("UPDATE rule_set_tbl SET rule_set_name = @rule_set_name WHERE rule_set_tbl_id = @rule_set_tbl_id", connection)
                    command.CommandType = CommandType.Text
                    command.Parameters.Add("@rule_set_tbl_id", SqlDbType.BigInt).Value = rulesetID
                    command.Parameters.Add("@rule_set_name", SqlDbType.NVarChar).Value = sName
                    connection.Open()
                    command.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try

        Return retVal

    End Function

    '
    '	Returns an array list with arrays for each ruleset
    '		ruleset(0) = rule_set_tbl_id
    '		ruleset(1) = rule_set_name
    '		ruleset(2) = rule_set_identifier
    '
    Public Function GetAllRulesets() As ArrayList
        ' Lists all rule sets as arrays of id, name and identifier. The query has no ORDER BY, so
        ' row order is whatever the server produces.
        Dim retArr As New ArrayList
        Dim aSQL As String = "SELECT rule_set_tbl_id, rule_set_name,rule_set_identifier FROM rule_set_tbl"

        Try

            Using connection As New System.Data.SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                Using command As New System.Data.SqlClient.SqlCommand(aSQL, connection)
                    command.CommandType = CommandType.Text

                    connection.Open()
                    Dim myReader As SqlDataReader = command.ExecuteReader()
                    While myReader.Read()
                        Dim ruleset(3) As String
                        ruleset(0) = EkFunctions.ReadDbString(myReader("rule_set_tbl_id"))
                        ruleset(1) = EkFunctions.ReadDbString(myReader("rule_set_name"))
                        ruleset(2) = EkFunctions.ReadDbString(myReader("rule_set_identifier"))
                        retArr.Add(ruleset)
                    End While
                End Using
            End Using
            Return retArr

        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try
        ' Reached only after an exception has been handed to ThrowException, in which case the
        ' caller receives Nothing.
        Return Nothing
    End Function
#End Region

#End Region 'Functions

End Class
