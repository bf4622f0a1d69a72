' Reads and writes form validation records, menu language lists and site-wide settings with direct
' SQL against the request's connection string. The form routine copies each validation row stored
' for a form into a new record, using the edit-stage table when the posted table has none. It then
' resets the matching ekv markers in the form's HTML and writes that HTML to both content tables.
' The menu routines pass a validated, comma-separated id list to dbo.splitid and return one keyed
' Collection per language. The settings routines read or overwrite values in the settings table,
' and the folder lookup returns a parent id.
Imports System.Collections.Generic
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections.ObjectModel
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Search
Imports Jallavik.Cms.Common.EkFunctions
Imports Jallavik.Cms.Instrumentation

Partial Public Class EkContentRW
    Inherits EkModuleRW

#Region " PRIVATE FUNCTIONS "


#End Region

#Region " PUBLIC FUNCTIONS "

    ''' <summary>
    ''' Expects objForm to be indexable by FormId, FormLanguage, UserId and DefaultHtml. Each path
    ''' that reaches a Return yields False, both after the language check fails and after a
    ''' completed copy, so the outcome shows only in the database.
    ''' </summary>
    Public Function PopulateFormValidation(ByVal objForm) As Object
        Dim strEkv As String
        ' Filled only on the non-SQL Server branch, where it carries the key parameters for
        ' UpdateClobFields.
        Dim ids As New List(Of Data.SqlClient.SqlParameter)
        Try
            ' Checked before objForm is read, so a failed language check touches neither objForm
            ' nor the database.
            If Not EnsureValidLanguage() Then
                Return False
            Else
                ' Becomes True once at least one validation row has been copied; it gates the HTML
                ' rewrite, so a form with no rows in either table keeps its stored content.
                Dim fOK As Boolean = False
                Dim lFormID As Long, lContentLang As Integer, lUserID As Long, strInputString As String
                lFormID = CLng(objForm("FormId"))
                lContentLang = CInt(objForm("FormLanguage"))
                lUserID = CLng(objForm("UserId"))
                strInputString = CStr(objForm("DefaultHtml"))

                ' The lookup filters on the request's ContentLanguage, whereas the inserts and
                ' final updates use FormLanguage from objForm.
                Dim sSql As String = "SELECT * From form_validation WHERE content_id= @content_id AND content_language= @content_language"
                Using connExt As SqlConnection = New SqlConnection(m_RequestInfo.ConnectionString)
                    Using cmdExt As SqlCommand = New SqlCommand(sSql, connExt)
                        cmdExt.CommandType = CommandType.Text
                        cmdExt.Parameters.Add("@content_id", SqlDbType.BigInt).Value = lFormID
                        cmdExt.Parameters.Add("@content_language", SqlDbType.BigInt).Value = m_RequestInfo.ContentLanguage
                        connExt.Open()
                        ' Cleared once the command holds its text; the variable is reused for the
                        ' edit-table query and the update.
                        sSql = ""
                        Using drFormVal As SqlDataReader = cmdExt.ExecuteReader()
                            ' The If consumes the first row and the Do...Loop While handles it
                            ' before advancing, so each row is processed once; an empty result
                            ' sends control to the edit table instead.
                            If drFormVal.Read() Then
                                Do
                                    strEkv = "ekv=""" & drFormVal("validation_id") & """"
                                    ' With Start 1 and no Count, Replace changes every occurrence,
                                    ' case-sensitively; for validation_id 12, each ekv="12" in the
                                    ' HTML becomes ekv="0".
                                    strInputString = Replace(strInputString, strEkv, "ekv=""0""", 1)
                                    ' The following creates a new validation record using the current form validation content ID.
                                    Using connExtI As SqlConnection = New SqlConnection(m_RequestInfo.ConnectionString)
                                        ' A separate connection per row is needed because
                                        ' drFormVal keeps connExt busy, and a command cannot run
                                        ' on a connection with an open reader unless multiple
                                        ' active result sets are enabled.
                                        Using cmdExtI As SqlCommand = New SqlCommand("cms_AddFormValidation", connExtI)
                                            cmdExtI.CommandType = CommandType.StoredProcedure
                                            cmdExtI.Parameters.Add("@content_id", SqlDbType.BigInt).Value = lFormID
                                            cmdExtI.Parameters.Add("@content_language", SqlDbType.BigInt).Value = lContentLang
                                            cmdExtI.Parameters.Add("@@validation_type", SqlDbType.BigInt).Value = drFormVal("validation_type")
                                            cmdExtI.Parameters.Add("@user_id", SqlDbType.BigInt).Value = lUserID
                                            cmdExtI.Parameters.Add("@@validation_message", SqlDbType.BigInt).Value = drFormVal("validation_message")
                                            cmdExtI.Parameters.Add("@min_value", SqlDbType.BigInt).Value = drFormVal("min_value")
                                            cmdExtI.Parameters.Add("@max_value", SqlDbType.BigInt).Value = drFormVal("max_value")
                                            connExtI.Open()
                                            cmdExtI.ExecuteNonQuery()
                                        End Using
                                    End Using
                                    ' Each insert commits on its own; no transaction spans the
                                    ' loop and the later update, so rows inserted before a failure
                                    ' remain.
                                    fOK = True
                                    ' End of INSERT SQL.
                                Loop While drFormVal.Read()
                            Else    ' get data from form_validation_edit in case form validation was edit and is not posted.
                                ' Same copy as above, but read with a plain Do While because no
                                ' row has been consumed yet; zero rows leave fOK False.
                                sSql = "SELECT * From form_validation_edit WHERE content_id= @content_id AND content_language= @content_language"
                                Using connEdit As SqlConnection = New SqlConnection(m_RequestInfo.ConnectionString)
                                    Using cmdEdit As SqlCommand = New SqlCommand(sSql, connEdit)
                                        cmdEdit.CommandType = CommandType.Text
                                        cmdEdit.Parameters.Add("@content_id", SqlDbType.BigInt).Value = lFormID
                                        cmdEdit.Parameters.Add("@content_language", SqlDbType.BigInt).Value = m_RequestInfo.ContentLanguage
                                        connEdit.Open()
                                        Using drFormValEdit As SqlDataReader = cmdEdit.ExecuteReader()
                                            Do While drFormValEdit.Read
                                                strEkv = "ekv=""" & drFormValEdit("validation_id") & """"
                                                strInputString = Replace(strInputString, strEkv, "ekv=""0""", 1)
                                                ' The following creates a new validation record using the current form validation content ID.
                                                Using connExtI As SqlConnection = New SqlConnection(m_RequestInfo.ConnectionString)
                                                    ' As in the first branch, the insert needs its own
                                                    ' connection while drFormValEdit is open.
                                                    Using cmdExtI As SqlCommand = New SqlCommand("cms_AddFormValidation", connExtI)
                                                        cmdExtI.CommandType = CommandType.StoredProcedure
                                                        cmdExtI.Parameters.Add("@content_id", SqlDbType.BigInt).Value = lFormID
                                                        cmdExtI.Parameters.Add("@content_language", SqlDbType.BigInt).Value = lContentLang
                                                        cmdExtI.Parameters.Add("@@validation_type", SqlDbType.BigInt).Value = drFormValEdit("validation_type")
                                                        cmdExtI.Parameters.Add("@user_id", SqlDbType.BigInt).Value = lUserID
                                                        cmdExtI.Parameters.Add("@@validation_message", SqlDbType.BigInt).Value = drFormValEdit("validation_message")
                                                        cmdExtI.Parameters.Add("@min_value", SqlDbType.BigInt).Value = drFormValEdit("min_value")
                                                        cmdExtI.Parameters.Add("@max_value", SqlDbType.BigInt).Value = drFormValEdit("max_value")
                                                        connExtI.Open()
                                                        cmdExtI.ExecuteNonQuery()
                                                    End Using
                                                End Using
                                                ' End of INSERT SQL.
                                                fOK = True
                                            Loop
                                        End Using
                                    End Using
                                End Using
                            End If
                        End Using
                    End Using
                End Using
                If fOK Then
                    ' On SQL Server both tables are updated in one batch sharing the same three
                    ' parameters; other providers go through UpdateClobFields once per table.
                    If Me.m_RequestInfo.ProviderInvariantName = EkEnumeration.Database.SqlServer Then
                        sSql = "update content_edit set content_html= @content_html Where content_id= @content_id AND content_language= @content_language"
                        ' content_edit is updated before content, and both receive the same
                        ' rewritten HTML for the same form and language.
                        sSql = sSql + " ;update content set content_html= @content_html Where content_id= @content_id AND content_language= @content_language"
                        Using conn As SqlConnection = New SqlConnection(m_RequestInfo.ConnectionString)
                            Using cmd As SqlCommand = New SqlCommand(sSql, conn)
                                cmd.CommandType = CommandType.Text
                                conn.Open()
                                cmd.Parameters.Add("@content_html", SqlDbType.NVarChar).Value = EkFunctions.GetDbString(strInputString, -1, True)
                                cmd.Parameters.Add("@content_id", SqlDbType.BigInt).Value = lFormID
                                cmd.Parameters.Add("@content_language", SqlDbType.BigInt).Value = lContentLang
                                cmd.ExecuteNonQuery()
                            End Using
                        End Using
                    Else
                        Dim idPairs As New Hashtable
                        EkFunctions.AddParamToHash(idPairs, "content_html", strInputString)
                        ids.Add(SqlDbParameter.SqlInParameter("content_id", lFormID, DbType.Int64, 8))
                        ids.Add(SqlDbParameter.SqlInParameter("content_language", lContentLang, DbType.Int64, 8))
                        ' The same idPairs and ids are passed to both calls, so the key values are
                        ' built once.
                        Me.UpdateClobFields("content_edit", " Where content_id=@content_id AND content_language=@content_language", idPairs, ids)
                        Me.UpdateClobFields("content", " Where content_id=@content_id AND content_language=@content_language", idPairs, ids)
                    End If
                End If
            End If
        Catch ex As Exception
            ' Failures from casting objForm fields, the reads, the inserts or the update all
            ' arrive here.
            EkException.ThrowException(ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' inMenuID may be one id or a comma-separated list; it is converted with CStr and passed
    ''' through GetValididatedLongIntList before reaching dbo.splitid. For "4,9", with menu 4 in
    ''' language 1033 and menu 9 in 1033 and 1036, DISTINCT yields two rows.
    ''' </summary>
    Public Function GetTranslatedLangsForMenuID(ByVal inMenuID) As Collection
        Dim cReturn As New Collection
        Dim row As Collection
        Try
            ' The LEFT JOIN keeps a menu language that has no language_type row, returning it with
            ' a null name.
            Dim sSql As String = "select distinct menu_tbl.content_language, language_type.language_name from menu_tbl " & _
              " LEFT JOIN language_type ON menu_tbl.content_language = language_type.language_id " & _
              " where mnu_id in (select id from dbo.splitid(@mnu_id, ',')) "

            Using conn As SqlConnection = New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As SqlCommand = New SqlCommand(sSql, conn)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.Add("@mnu_id", SqlDbType.NVarChar).Value = Me.GetValididatedLongIntList(CStr(inMenuID))
                    conn.Open()
                    Using dr As SqlDataReader = cmd.ExecuteReader()
                        Do While dr.Read
                            ' Each row is a new Collection keyed LanguageID and LanguageName;
                            ' cReturn itself is unkeyed, so rows are reached by 1-based position.
                            row = New Collection
                            row.Add(EkFunctions.ReadDbWholeNumber(dr.Item("content_language")), "LanguageID")
                            row.Add(EkFunctions.ReadDbString(dr.Item("language_name")), "LanguageName")
                            cReturn.Add(row)
                        Loop
                    End Using
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return cReturn
    End Function

    ''' <summary>
    ''' Returns the complement of the translated list: activated languages with no menu_tbl row for
    ''' any listed id. With 1033, 1036 and 1031 activated and the menu only in 1033, it returns 1036
    ''' and 1031.
    ''' </summary>
    Public Function GetNonTranslatedLangsForMenuID(ByVal inMenuID) As Collection
        Dim cReturn As New Collection
        Dim row As Collection
        Try
            Dim subselect As String = "select distinct content_language from menu_tbl where mnu_id in (select id from dbo.splitid(@mnu_id, ','))"
            ' The subselect is fixed text joined into the statement; only @mnu_id carries caller
            ' input.
            Dim sSql As String = "select language_type.language_id, language_type.language_name from language_type where (language_type.activated=1) AND (language_id NOT in (" & subselect & ")) "

            Using conn As SqlConnection = New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As SqlCommand = New SqlCommand(sSql, conn)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.Add("@mnu_id", SqlDbType.NVarChar).Value = Me.GetValididatedLongIntList(CStr(inMenuID))
                    conn.Open()
                    Using dr As SqlDataReader = cmd.ExecuteReader()
                        Do While dr.Read
                            row = New Collection
                            row.Add(EkFunctions.ReadDbWholeNumber(dr.Item("language_id")), "LanguageID")
                            row.Add(EkFunctions.ReadDbString(dr.Item("language_name")), "LanguageName")
                            cReturn.Add(row)
                        Loop
                    End Using
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return cReturn
    End Function

#Region "URL REWRITE Settings"

    'Updates the URL REWRITE SETTINGS data into the (settings) table in the database
    Public Function UpdateURLRewriteSettings(ByVal cObj1 As Collection) As Boolean
        Try
            ' The statement has no WHERE clause, so every row of settings receives both values.
            Dim strSQL As String = "UPDATE settings SET urlrewrite = @urlrewrite, urlalias = @urlalias"
            Using connObj As SqlConnection = New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmdObj As SqlCommand = New SqlCommand(strSQL, connObj)
                    cmdObj.CommandType = CommandType.Text
                    connObj.Open()
                    ' CLng on the Collection items raises for a missing key or a non-numeric
                    ' value, and that error reaches the catch before any update runs.
                    cmdObj.Parameters.Add("@urlrewrite", SqlDbType.BigInt).Value = CLng(cObj1("URLRewrite"))
                    cmdObj.Parameters.Add("@urlalias", SqlDbType.BigInt).Value = CLng(cObj1("URLAlias"))
                    cmdObj.ExecuteNonQuery()
                End Using
            End Using
            ' False is returned after a successful update.
            Return (False)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    'Returns the current value for the URL REWRITE settings.
    Public Function GetURLRewriteSettings() As Collection
        Dim objCol1 As New Collection
        Dim strSQL As String
        Dim dReader1 As System.Data.Common.DbDataReader = Nothing
        Try
            strSQL = "SELECT urlrewrite, urlalias from settings"
            dReader1 = Me.ExecSQLReturnDR(strSQL)
            ' Only the first row is read; an empty settings table gives an empty Collection, so
            ' callers reading by key must allow for that.
            If dReader1.Read() Then
                objCol1.Add(EkFunctions.ReadDbWholeNumber(dReader1("urlrewrite")), "URLRewrite")
                objCol1.Add(EkFunctions.ReadDbWholeNumber(dReader1("urlalias")), "URLAlias")
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' Runs even when ExecSQLReturnDR failed and dReader1 is still Nothing.
            Me.CloseReader(dReader1)
        End Try
        Return objCol1
    End Function

#End Region
#Region "MAX Rows for Content Grid"

    'Returns the MAX Rows value for the Content Grid or the content details
    Public Function GetMaxContentSize(ByVal RequestType As Jallavik.Cms.Common.EkEnumeration.MaxSize) As Integer

        ' Returned when the setting is empty, when RequestType is neither ContentGrid nor
        ' ContentDetails, or when the chosen part is non-numeric or out of range.
        Dim iMaxVal As Integer = 65000
        Dim strSizes As String = ""
        Dim sSize As Object

        Dim sSQL As String = ""
        ' The two limits are stored in the style_sheet column as "grid,details". For "500,2000"
        ' the grid gets 500 and the details 2000; for "2000000,100" the grid falls back to 65000
        ' and the details get 100.
        sSQL = "SELECT style_sheet FROM settings"
        ' Convert.ToString turns Nothing or DBNull into an empty string, so a missing row or a
        ' null column leads to the default.
        strSizes = Convert.ToString(ExecSQLReturnValue(sSQL, Nothing))

        If (strSizes.Length > 0) Then

            ' The split result is held late-bound as Object; LBound is 0, so the grid value is
            ' element 0 and the details value is element 1.
            sSize = strSizes.Split(",")

            If (RequestType = EkEnumeration.MaxSize.ContentGrid) Then
                ' IsNumeric is checked first through AndAlso; only then are both range limits, 1
                ' to 1000000, compared.
                If (Jallavik.Cms.Common.EkFunctions.IsNumeric(sSize(LBound(sSize))) AndAlso (Convert.ToInt32(sSize(LBound(sSize))) > 0 And Convert.ToInt32(sSize(LBound(sSize))) <= 1000000)) Then
                    iMaxVal = Convert.ToInt32(sSize(LBound(sSize)))
                End If
            ElseIf (RequestType = EkEnumeration.MaxSize.ContentDetails) Then
                ' The Length test keeps a single-value setting such as "500" from indexing past
                ' the end; in that case the details limit stays 65000.
                If (sSize.Length > 1 AndAlso Jallavik.Cms.Common.EkFunctions.IsNumeric(sSize(LBound(sSize) + 1)) AndAlso (Convert.ToInt32(sSize(LBound(sSize) + 1)) > 0 And Convert.ToInt32(sSize(LBound(sSize) + 1)) <= 65000)) Then
                    iMaxVal = Convert.ToInt32(sSize(LBound(sSize) + 1))
                End If
            End If
        End If

        Return (iMaxVal)
    End Function


#End Region

#End Region

    Public Function GetParentIdByFolderId(ByVal FolderId As Long) As Long
        Dim id As Long = -1
        Dim sSQL As String = ""
        Try
            sSQL = "select parent_id from content_folder_tbl where folder_id=@folder_id"
            Using connObj As SqlConnection = New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmdObj As SqlCommand = New SqlCommand(sSQL, connObj)
                    cmdObj.CommandType = CommandType.Text
                    cmdObj.Parameters.Add("@folder_id", SqlDbType.BigInt).Value = FolderId
                    connObj.Open()
                    ' ExecuteScalar returns Nothing when no folder matches, and
                    ' Convert.ToInt64(Nothing) is 0, so an unknown folder yields 0; the initial -1
                    ' is overwritten whenever the query runs.
                    id = Convert.ToInt64(cmdObj.ExecuteScalar())
                End Using
            End Using
        Catch ex As System.Exception
            ' Rethrows with the original stack; unlike the other methods, errors here do not pass
            ' through EkException.
            Throw
        End Try
        Return id
    End Function

End Class
