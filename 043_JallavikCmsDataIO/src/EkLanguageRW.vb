' Reads and updates the language_type table and related per-language rows in SQL Server for the
' CMS. Lookups return a language as a LanguageData object, as a Hashtable, or as typed
' LanguageDataSet tables. The table-returning paths turn a LanguageState into a WHERE fragment
' with LanguageStateToSql and build display names with CombinedLocalName. Some methods open their
' own SqlConnection from the request's connection string, while GetLanguages and
' GetLanguagesForTable go through the base class's ExecSQLReturnDR and must release the reader
' with CloseReader. The update methods set which languages are enabled on the site, and they seed
' metadata definitions and subscriptions for listed languages.
Imports System.Data.SqlClient
Imports System.Text
Imports System.Text.RegularExpressions
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataAccess

''' <summary>
''' Builds on EkDataAccess, whose reader, close and id helpers are used by the private query methods
''' and the subscription update.
''' </summary>
Public Class EkLanguageRW
    Inherits EkDataAccess

    ''' <summary>
    ''' Shadows any base member of the same name, so this class reads ConnectionString and
    ''' DefaultContentLanguage from the request info it was constructed with.
    ''' </summary>
    Private Shadows m_RequestInfo As Common.EkRequestInformation = Nothing

    ''' <summary>
    ''' The same request info goes to EkDataAccess and into m_RequestInfo, so both the base helpers
    ''' and the direct SqlConnection paths work from the moment the object exists.
    ''' </summary>
    Public Sub New(ByVal RI As EkRequestInformation)
        MyBase.New(RI)
        m_RequestInfo = RI
    End Sub

    Public Function GetLanguageDataByID(ByVal Id As Integer) As Jallavik.Cms.LanguageData
        ' Starts from a new LanguageData, so an id with no matching row yields an object whose
        ' fields keep their default values rather than Nothing.
        GetLanguageDataByID = New Jallavik.Cms.LanguageData
        Dim sSQL As String = ""
        Dim iLangID As Integer = 0

        ' Selects every column LanguageData needs; the id is sent as an Int parameter rather than
        ' concatenated into the text.
        sSQL = "SELECT language_id,language_name,language_image_path,display_charset,activated,browser_code,reading_direction,flag_file,xml_lang,site_enabled,local_name FROM language_type WHERE language_id= @language_id"
        Using cn As New SqlConnection(m_RequestInfo.ConnectionString)
            Using cmd As New SqlCommand(sSQL, cn)
                cmd.CommandType = CommandType.Text
                cmd.Parameters.Add("@language_id", SqlDbType.Int).Value = Id
                cn.Open()

                Using dr As SqlDataReader = cmd.ExecuteReader()
                    ' A While loop rather than a single Read, so if several rows matched, the last
                    ' row's values would be the ones left in the result.
                    While dr.Read()
                        iLangID = Convert.ToInt32(dr("language_id"))
                        With GetLanguageDataByID
                            .Id = iLangID
                            .Name = EkFunctions.ReadDbString(dr("language_name"))
                            .ImagePath = EkFunctions.ReadDbString(dr("language_image_path"))
                            .CharSet = EkFunctions.ReadDbString(dr("display_charset"))
                            .Activated = Convert.ToInt32(dr("activated"))
                            .BrowserCode = EkFunctions.ReadDbString(dr("browser_code"))
                            .Direction = EkFunctions.ReadDbString(dr("reading_direction"))
                            .FlagFile = EkFunctions.ReadDbString(dr("flag_file"))
                            .XmlLang = EkFunctions.ReadDbString(dr("xml_lang"))
                            .SiteEnabled = Jallavik.Cms.Common.EkFunctions.ReadDbBool(dr("site_enabled"))
                            ' LocalName must be set after .Name because CombinedLocalName takes
                            ' the English name; local 'Deutsch' with name 'German' gives 'Deutsch
                            ' [German]', while an empty local name gives just 'German'.
                            .LocalName = CombinedLocalName(EkFunctions.ReadDbString(dr("local_name")), .Name)
                        End With
                    End While
                End Using
            End Using
        End Using
    End Function

    'Returns language details of specific Langauge
    Public Function GetLanguageByID(ByVal Id As Integer) As Collections.Hashtable
        Dim sSQL As String = ""
        ' Returns an empty Hashtable when no row matches; otherwise the keys are ID, Name,
        ' ImagePath, Charset, activated, BrowserCode and ReadingDirection, spelled exactly so,
        ' since callers look them up by string.
        GetLanguageByID = New Collections.Hashtable
        sSQL = "SELECT language_id,language_name,language_image_path,display_charset,activated,browser_code,reading_direction"

        sSQL += " FROM language_type WHERE language_id= @language_id"
        Using cn As New SqlConnection(m_RequestInfo.ConnectionString)
            Using cmd As New SqlCommand(sSQL, cn)
                cmd.CommandType = CommandType.Text
                cmd.Parameters.Add("@language_id", SqlDbType.Int).Value = Id
                cn.Open()

                Using dr As SqlDataReader = cmd.ExecuteReader()
                    ' If rather than While, so only the first matching row is used.
                    If dr.Read Then
                        Dim LangID As Integer = Convert.ToInt32(dr("language_id"))
                        GetLanguageByID.Add("ID", Convert.ToInt32(dr("language_id")))
                        GetLanguageByID.Add("Name", Jallavik.Cms.Common.EkFunctions.ReadDbString(dr("language_name")))
                        GetLanguageByID.Add("ImagePath", Jallavik.Cms.Common.EkFunctions.ReadDbString(dr("language_image_path")))
                        GetLanguageByID.Add("Charset", EkFunctions.ReadDbString(dr("display_charset")))
                        GetLanguageByID.Add("activated", Convert.ToInt32(dr("activated")))

                        ' browser_code and reading_direction are trimmed and NULL maps to an empty
                        ' string, so all seven keys are present whenever a row was read.
                        If Not IsDBNull(dr("browser_code")) Then
                            GetLanguageByID.Add("BrowserCode", Convert.ToString(dr("browser_code")).Trim)
                        Else
                            GetLanguageByID.Add("BrowserCode", "")
                        End If
                        If Not IsDBNull(dr("reading_direction")) Then
                            GetLanguageByID.Add("ReadingDirection", Convert.ToString(dr("reading_direction")).Trim)
                        Else
                            GetLanguageByID.Add("ReadingDirection", "")
                        End If
                    End If ' if read
                End Using
            End Using
        End Using

    End Function

    Public Function GetAllActiveLanguages() As Collections.Hashtable

        Dim sSQL As String = ""
        ' The outer Hashtable is keyed by the Integer counter i, from 0 to Count-1, in
        ' language_name order; a Hashtable does not keep insertion order, so callers wanting
        ' alphabetical order must look up keys 0, 1, 2 and so on rather than enumerate it.
        GetAllActiveLanguages = New Collections.Hashtable
        Dim LanguageList As Collections.Hashtable = Nothing
        Dim i As Integer = 0
        sSQL = "SELECT language_id, language_name, language_image_path, display_charset, activated, browser_code FROM language_type "
        ' Only rows with activated=1 are returned, and the ORDER BY is what gives the index order
        ' described above.
        sSQL += " WHERE activated=1 ORDER BY language_name"
        Using cn As New SqlConnection(m_RequestInfo.ConnectionString)
            Using cmd As New SqlCommand(sSQL, cn)
                cmd.CommandType = Data.CommandType.Text
                cn.Open()
                Using dr As SqlDataReader = cmd.ExecuteReader()
                    While dr.Read
                        ' A fresh inner Hashtable per row, so each index holds its own set of the
                        ' six keys ID, Name, ImagePath, Charset, activated and BrowserCode.
                        LanguageList = New Collections.Hashtable
                        LanguageList.Add("ID", Convert.ToInt32(dr("language_id")))
                        LanguageList.Add("Name", Jallavik.Cms.Common.EkFunctions.ReadDbString(dr("language_name")))
                        LanguageList.Add("ImagePath", Jallavik.Cms.Common.EkFunctions.ReadDbString(dr("language_image_path")))
                        LanguageList.Add("Charset", Jallavik.Cms.Common.EkFunctions.ReadDbString(dr("display_charset")))
                        LanguageList.Add("activated", Convert.ToInt32(dr("activated")))
                        LanguageList.Add("BrowserCode", Jallavik.Cms.Common.EkFunctions.ReadDbString(dr("browser_code")))
                        GetAllActiveLanguages.Add(i, LanguageList)
                        i = i + 1
                    End While
                End Using
            End Using
        End Using
    End Function

    Public Function IsActiveLanguage(ByVal languageID As Integer) As Boolean
        ' Delegates with the Activated state, so the result is True only if the language exists
        ' and has activated=1.
        Return IsLanguage(languageID, LanguageDataSet.LanguageState.Activated)
    End Function

    ''' <summary>
    ''' Checks whether a language row exists in the given state. With State Undefined, the id is
    ''' checked alone and the answer is inverted, so True then means no language with that id
    ''' exists. Example: id 7 present with activated=0 and State Activated gives False; id 7 absent
    ''' and State Undefined gives True.
    ''' </summary>
    Public Function IsLanguage(ByVal LanguageID As Integer, ByVal State As LanguageDataSet.LanguageState) As Boolean
        Dim ret As Boolean = False
        Dim sb As New StringBuilder
        Try
            sb.Append("SELECT language_id FROM language_type WHERE language_id=@language_id")
            ' Undefined is filtered out here because LanguageStateToSql throws for it;
            ' AllActivated returns an empty fragment, so no AND is added and any existing id
            ' counts.
            If LanguageDataSet.LanguageState.Undefined <> State Then
                Dim stateSql = LanguageStateToSql(State)
                If stateSql <> "" Then
                    ' The fragments from LanguageStateToSql start with a space, which keeps ' AND'
                    ' from running into the column name.
                    sb.Append(" AND")
                    sb.Append(stateSql)
                End If
            End If
            Using cn As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand(sb.ToString, cn)
                    cmd.Parameters.Add("@language_id", SqlDbType.Int).Value = LanguageID
                    cn.Open()
                    Using dr As SqlDataReader = cmd.ExecuteReader()
                        If dr.Read Then
                            ret = True
                        Else
                            ret = False
                        End If
                        ' Inverting only for Undefined turns the existence test into a test for no
                        ' such language.
                        If LanguageDataSet.LanguageState.Undefined = State Then
                            ret = Not ret
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Maps a state and a sort choice to a WHERE fragment and ORDER BY text, then runs the private
    ''' overload. Explicit sort keys become a column plus an optional DESC; with SortBy Undefined,
    ''' the order depends on State. Example: AllActivated, Undefined and Asc give 'site_enabled
    ''' DESC, activated DESC, language_name', which lists site-enabled languages first, then other
    ''' activated ones, then the rest, each group by name.
    ''' </summary>
    Public Function GetLanguages(ByVal State As LanguageDataSet.LanguageState, Optional ByVal SortBy As LanguageDataSet.SortBy = LanguageDataSet.SortBy.Undefined, Optional ByVal SortDirection As LanguageDataSet.SortDirection = LanguageDataSet.SortDirection.Asc) As LanguageDataSet.LanguageDataTable
        Dim orderBy As String = ""
        Dim sortDirName As String = ""
        ' sortDirName carries its leading space so it can be appended straight after a column
        ' name; Asc leaves it empty and relies on SQL's default ascending order.
        If SortDirection = LanguageDataSet.SortDirection.Desc Then
            sortDirName = " DESC"
        End If
        Select Case SortBy
            Case LanguageDataSet.SortBy.BrowserCode
                orderBy = "browser_code" & sortDirName
            Case LanguageDataSet.SortBy.LanguageID
                orderBy = "language_id" & sortDirName
            Case LanguageDataSet.SortBy.LanguageName
                orderBy = "language_name" & sortDirName
            Case LanguageDataSet.SortBy.Undefined
                Select Case State
                    Case LanguageDataSet.LanguageState.Activated
                        orderBy = "language_name" & sortDirName
                    Case LanguageDataSet.LanguageState.AllActivated
                        ' For AllActivated, the direction flips all three keys, so Desc puts
                        ' languages with neither flag set first and lists names in reverse order.
                        If SortDirection = LanguageDataSet.SortDirection.Desc Then
                            orderBy = "site_enabled ASC, activated ASC, language_name DESC"
                        Else
                            orderBy = "site_enabled DESC, activated DESC, language_name"
                        End If
                    Case LanguageDataSet.LanguageState.EnabledOnSite
                        orderBy = "language_name" & sortDirName
                    ' Any other state, including Undefined, sorts by id; Undefined still fails
                    ' afterwards because LanguageStateToSql throws for it.
                    Case Else
                        orderBy = "language_id" & sortDirName
                End Select
            Case LanguageDataSet.SortBy.LocalName
                orderBy = "local_name" & sortDirName
            Case LanguageDataSet.SortBy.ReadingDirection
                orderBy = "reading_direction" & sortDirName
            Case LanguageDataSet.SortBy.XmlLang
                orderBy = "xml_lang" & sortDirName
            ' SortBy values outside the cases above are rejected before any SQL is built.
            Case Else
                Throw New ArgumentOutOfRangeException("SortBy", SortBy, "Unknown value")
        End Select
        ' Only text chosen inside this method reaches the ORDER BY, so the private overload
        ' receives fixed column names.
        Return GetLanguages(LanguageStateToSql(State), orderBy)
    End Function
    ''' <summary>
    ''' Builds the language_type query, excluding ids of 0 or below, and fills a LanguageDataTable.
    ''' An optional WHERE fragment is wrapped in parentheses so its own ANDs or ORs stay grouped
    ''' after 'language_id &gt; 0'. WhereClause and OrderBy are concatenated as given; the shown
    ''' caller passes only LanguageStateToSql output and fixed column names.
    ''' </summary>
    Private Function GetLanguages(Optional ByVal WhereClause As String = "", Optional ByVal OrderBy As String = "language_id") As LanguageDataSet.LanguageDataTable
        GetLanguages = New LanguageDataSet.LanguageDataTable
        Dim dr As IDataReader = Nothing
        Dim sb As New StringBuilder
        Try

            sb.Append("SELECT language_id, language_name, language_image_path, display_charset, activated")
            sb.Append(", browser_code, reading_direction, xml_lang, flag_file, site_enabled,")
            ' The CASE falls back to language_name when local_name is NULL, so CombinedLocalName
            ' then gets two equal strings and returns the plain name.
            sb.Append("case ")
            sb.Append("    when local_name is null then language_name ")
            sb.Append("    else local_name ")
            sb.Append("end as local_name ")
            sb.Append(" FROM language_type")
            sb.Append(" WHERE language_id > 0")
            If "" <> WhereClause Then
                sb.Append(" AND (")
                sb.Append(WhereClause)
                sb.Append(")")
            End If
            If "" <> OrderBy Then
                sb.Append(" ORDER BY ")
                sb.Append(OrderBy)
            End If
            ' The reader comes from the base class and is not in a Using block, so the Finally
            ' below must close it even when reading fails.
            dr = MyBase.ExecSQLReturnDR(sb.ToString)
            While dr.Read
                Dim LanguageID As Integer = CInt(dr("language_id"))
                ' State is derived per row, with site_enabled taking precedence: site_enabled true
                ' gives EnabledOnSite, else activated true gives Activated, else AllActivated. A
                ' row with site_enabled=1 and activated=0 is still reported as EnabledOnSite.
                Dim State As LanguageDataSet.LanguageState = LanguageDataSet.LanguageState.AllActivated
                If Jallavik.Cms.Common.EkFunctions.ReadDbBool(dr("site_enabled")) Then
                    State = LanguageDataSet.LanguageState.EnabledOnSite
                ElseIf Jallavik.Cms.Common.EkFunctions.ReadDbBool(dr("activated")) Then
                    State = LanguageDataSet.LanguageState.Activated
                End If

                Dim Name As String = Jallavik.Cms.Common.EkFunctions.ReadDbString(dr("language_name"))
                Dim LocalName As String = Jallavik.Cms.Common.EkFunctions.ReadDbString(dr("local_name"))
                ' The argument order must match AddLanguageRow's parameters; the combined local
                ' name and the derived State are the last two.
                GetLanguages.AddLanguageRow(LanguageID, Name, EkFunctions.ReadDbString(dr("language_image_path")), EkFunctions.ReadDbString(dr("display_charset")), EkFunctions.ReadDbString(dr("browser_code")), EkFunctions.ReadDbString(dr("reading_direction")), EkFunctions.ReadDbString(dr("xml_lang")), EkFunctions.ReadDbString(dr("flag_file")), CombinedLocalName(LocalName, Name), State)
            End While
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            MyBase.CloseReader(dr)
        End Try
    End Function

    ''' <summary>
    ''' Builds the display name 'local [English]' when the local name is non-empty and differs from
    ''' the English name; otherwise it returns the English name unchanged. When both names contain
    ''' '(', the English name's parenthesised tail is dropped in three cases: if both tails match,
    ''' if the English name starts with Spanish and contains neither Sort nor U., or if it starts
    ''' with French and the local tail lacks 'La '.
    ''' </summary>
    Private Function CombinedLocalName(ByVal LocalName As String, ByVal EnglishName As String) As String
        Dim ret As String
        Dim localText As String = LocalName
        Dim englishText As String = EnglishName
        Try
            ' In VB a Nothing string compares equal to "", so a NULL local name also takes the
            ' fallback path. Example: local 'German' with English 'German' yields 'German'.
            If localText <> "" AndAlso localText <> englishText Then
                Const openParen As String = "("
                Dim openParenPosLocal As Integer = localText.IndexOf(openParen)
                Dim openParenPosEnglish As Integer = englishText.IndexOf(openParen)
                ' Both names need an opening parenthesis before any trimming is considered; if
                ' only one has it, the full English name is kept.
                If openParenPosLocal >= 0 And openParenPosEnglish >= 0 Then
                    ' Case 156821 - local name should not repeat English name at end in parentheses
                    Dim localEndPart As String = localText.Substring(openParenPosLocal)
                    Dim englishEndPart As String = englishText.Substring(openParenPosEnglish)
                    ' Example: local 'Name1 (Region)' and English 'Name2 (Region)' have equal
                    ' tails '(Region)', so the result is 'Name1 (Region) [Name2]'. The Spanish and
                    ' French tests do not require the tails to match.
                    If localEndPart = englishEndPart OrElse _
                        (englishText.StartsWith("Spanish") AndAlso Not englishText.Contains("Sort") And Not englishText.Contains("U.")) OrElse _
                        (englishText.StartsWith("French") AndAlso Not localEndPart.Contains("La ")) Then
                        ' Trim removes the space left before the parenthesis, so 'Name2 (Region)'
                        ' becomes 'Name2'.
                        englishText = englishText.Substring(0, openParenPosEnglish).Trim
                    End If
                End If
                ret = String.Format("{0} [{1}]", localText, englishText)
                Return ret
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        ' Reached when the local name is empty or equals the English name.
        ret = englishText
        Return ret
    End Function

    ''' <summary>
    ''' Returns a WHERE fragment with a leading space, which callers append after ' AND' or inside
    ''' parentheses. AllActivated maps to an empty string, meaning no filter. Undefined throws, so
    ''' callers needing an unfiltered check must test for it first, as IsLanguage does.
    ''' </summary>
    Private Function LanguageStateToSql(ByVal State As LanguageDataSet.LanguageState) As String
        Select Case State
            Case LanguageDataSet.LanguageState.Activated
                Return " activated=1"
            Case LanguageDataSet.LanguageState.AllActivated
                Return ""
            Case LanguageDataSet.LanguageState.EnabledOnSite
                ' EnabledOnSite requires both flags, so it selects a subset of the Activated
                ' languages.
                Return " activated=1 AND site_enabled=1"
            Case LanguageDataSet.LanguageState.Undefined
                Throw New ArgumentOutOfRangeException("State", "'Undefined' cannot be converted to a SQL WHERE clause")
            Case Else
                Throw New ArgumentOutOfRangeException("State", State, "Unknown value")
        End Select
    End Function


    ''' <summary>
    ''' Id is a Long, so the concatenated filter holds a plain number; InUse marks each active
    ''' language used by at least one content row with that content_id.
    ''' </summary>
    Public Function GetLanguagesForContent(ByVal Id As Long, Optional ByVal OrderBy As String = "language_name") As Jallavik.Cms.LanguageDataSet.LangUseTableDataTable
        Return GetLanguagesForTable("content", "content_language", "content_id=" & Id, OrderBy)
    End Function

    ''' <summary>
    ''' With no table filter, InUse is 1 for any active language used by any content row.
    ''' </summary>
    Public Function GetLanguagesForAllContent(Optional ByVal OrderBy As String = "language_name") As Jallavik.Cms.LanguageDataSet.LangUseTableDataTable
        Return GetLanguagesForTable("content", "content_language", "", OrderBy)
    End Function

    ''' <summary>
    ''' Checks the content_language column of menu_tbl rather than of content.
    ''' </summary>
    Public Function GetLanguagesForMenus(Optional ByVal OrderBy As String = "language_name") As Jallavik.Cms.LanguageDataSet.LangUseTableDataTable
        Return GetLanguagesForTable("menu_tbl", "content_language", "", OrderBy)
    End Function

    ''' <summary>
    ''' Lists every activated language with an InUse flag: 1 when its id appears in ColumnName of
    ''' TableName (restricted by TableWhereClause if given), 0 otherwise. TableName, ColumnName and
    ''' TableWhereClause are concatenated as given, while OrderBy must pass IsOrderByList. Example:
    ''' a language used only by content row 12 gets InUse=1 for GetLanguagesForContent(12) and
    ''' InUse=0 for GetLanguagesForContent(13).
    ''' </summary>
    Private Function GetLanguagesForTable(ByVal TableName As String, ByVal ColumnName As String, ByVal TableWhereClause As String, Optional ByVal OrderBy As String = "language_name") As LanguageDataSet.LangUseTableDataTable
        GetLanguagesForTable = New LanguageDataSet.LangUseTableDataTable
        Dim dr As IDataReader = Nothing
        Dim sb As New StringBuilder

        Try
            sb.Append("SELECT language_id, language_name, activated")
            sb.Append(", browser_code, xml_lang, flag_file, site_enabled, local_name")
            sb.Append(", CASE WHEN language_id IN (SELECT DISTINCT ")
            sb.Append(ColumnName)
            sb.Append(" FROM ")
            sb.Append(TableName)
            If "" <> TableWhereClause Then
                sb.Append(" WHERE ")
                sb.Append(TableWhereClause)
            End If
            ' The subquery's parenthesis closes here, so the WHERE fragment above sits inside it
            ' and filters the inner table, not language_type.
            sb.Append(") THEN 1 ELSE 0 END AS InUse")
            sb.Append(" FROM language_type")
            ' Only activated languages are listed, regardless of site_enabled.
            sb.Append(" WHERE (activated=1)")


            If "" <> OrderBy Then
                ' OrderBy is checked before being appended: column names, optional prefixes and
                ' ASC or DESC pass, while expressions raise ArgumentException. An empty OrderBy
                ' skips sorting entirely.
                If Not IsOrderByList(OrderBy) Then
                    Throw New ArgumentException("Invalid ORDER BY expression", "OrderBy")
                End If
                sb.Append(" ORDER BY ")
                sb.Append(OrderBy)
            End If
            dr = MyBase.ExecSQLReturnDR(sb.ToString)
            While dr.Read
                Dim LanguageID As Integer = CInt(dr("language_id"))
                Dim Name As String = EkFunctions.ReadDbString(dr("language_name"))
                Dim LocalName As String = EkFunctions.ReadDbString(dr("local_name"))
                ' site_enabled and InUse are read as booleans; local_name is selected raw here, so
                ' when the string read is empty, CombinedLocalName falls back to the English name.
                GetLanguagesForTable.AddLangUseTableRow(LanguageID, Name, EkFunctions.ReadDbBool(dr("site_enabled")), EkFunctions.ReadDbString(dr("browser_code")), EkFunctions.ReadDbString(dr("xml_lang")), EkFunctions.ReadDbString(dr("flag_file")), CombinedLocalName(LocalName, Name), EkFunctions.ReadDbBool(dr("InUse")))
            End While

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            MyBase.CloseReader(dr)
        End Try
    End Function

    ''' <summary>
    ''' Accepts a comma-separated list in which each trimmed term is an identifier, optionally in
    ''' square brackets and optionally dotted, followed by an optional ASC or DESC. Example:
    ''' 'language_name DESC, [language_type].language_id' passes; 'len(language_name)' fails because
    ''' of the parentheses, and 'language_name,' fails because its empty second term does not match.
    ''' </summary>
    Private Shared Function IsOrderByList(ByVal OrderBy As String) As Boolean
        For Each term As String In OrderBy.Split(","c)
            ' The ^ and \z anchors require the whole term to match, and IgnoreCase also lets 'asc'
            ' or 'Desc' through.
            If Not Regex.IsMatch(term.Trim(), "^\[?[A-Za-z_][A-Za-z0-9_]*\]?(\.\[?[A-Za-z_][A-Za-z0-9_]*\]?)*(\s+(ASC|DESC))?\z", RegexOptions.IgnoreCase) Then
                Return False
            End If
        Next
        Return True
    End Function

    'When language is updated, this function should update table
    Public Sub UpdateSiteEnabledLanguages(ByVal LanguageIDs As String)
        ' Both statements run in one batch with the same parameter. Ids that dbo.splitid returns
        ' from the list get site_enabled=1, and every other language gets site_enabled=0, so the
        ' list must name every language to keep enabled, not only new ones.
        Dim sSQL As String = ""

        sSQL = "UPDATE language_type SET site_enabled=1 WHERE language_id IN (select id from dbo.splitid(@LanguageIDs, ',')); UPDATE language_type SET site_enabled=0 WHERE language_id NOT IN (select id from dbo.splitid(@LanguageIDs, ','))"
        Using cn As New SqlConnection(m_RequestInfo.ConnectionString)
            Using cmd As New SqlCommand(sSQL, cn)
                cmd.CommandType = Data.CommandType.Text
                cn.Open()

                ' Adding the parameter after Open works because parameters are only sent at
                ' ExecuteNonQuery.
                cmd.Parameters.Add("@LanguageIDs", SqlDbType.NVarChar).Value = LanguageIDs
                cmd.ExecuteNonQuery()
            End Using
        End Using

    End Sub

    ''' <summary>
    ''' Makes sure each listed language has two dynamic_definition_tbl rows: value_type 5, the
    ''' Subscriptions folder definition, and value_type 6, the CategoryProperty category definition.
    ''' It then copies into that language any subscriptions_tbl rows of the default content language
    ''' it lacks. Existing 5 and 6 rows for all listed ids are loaded in one query first; the loop
    ''' then reuses cmd2 and its connection for every insert and select.
    ''' </summary>
    Public Sub UpdateSystemSubscriptionSettings(ByVal LanguageIDs As String)


        Dim arrLanguageIDs As String() = Nothing
        Dim sSQL As New StringBuilder
        Dim sSql2 As String = ""
        ' Maps 'l' plus a language id to 5 or 6 when only that value_type exists, or to 11 when
        ' both do.
        Dim alreadyVisited As New Collections.Hashtable
        Dim targetMetadataID As Long = 0
        Dim currentRowKey As String = ""

        Try
            ' Each item is later checked to be numeric and above zero; items that fail are skipped
            ' without error.
            arrLanguageIDs = LanguageIDs.Split(",")

            If arrLanguageIDs.Length > 0 Then

                'check tables which need updating to check for existing th
                'iwll be more efficient to get the data from dynamic_definition_tbl and load into a collection
                'in one pass than to check for each one separately
                sSql2 = "select id, value_type, content_language from dynamic_definition_tbl where value_type in (5,6) and content_language in (select id from dbo.splitid(@LanguageIDs, ',')) order by content_language, value_type "
                Using cn2 As New SqlConnection(m_RequestInfo.ConnectionString)
                    Using cmd2 As New SqlCommand(sSql2, cn2)
                        cn2.Open()
                        cmd2.Parameters.Add("@LanguageIDs", SqlDbType.NVarChar).Value = LanguageIDs
                        Using dr As SqlDataReader = cmd2.ExecuteReader()
                            While dr.Read()
                                Dim rowValueType As Integer = 0
                                Dim rowContentLanguage As Integer = 0
                                Dim rowKey As String = ""
                                rowValueType = Jallavik.Cms.Common.EkFunctions.ReadDbWholeNumber(dr("value_type"))
                                rowContentLanguage = Jallavik.Cms.Common.EkFunctions.ReadDbWholeNumber(dr("content_language"))
                                ' Keys are 'l' followed by the language id, for example 'l3'.
                                rowKey = "l" & rowContentLanguage.ToString
                                'add to collection for value_type 5, 6 and indicate if both are present
                                If alreadyVisited.ContainsKey(rowKey) Then
                                    ' Example for language 3: a row with value_type 5 stores 5
                                    ' under 'l3', and a later row with 6 replaces it with 11
                                    ' (5+6). Remove comes before Add because Hashtable.Add throws
                                    ' on an existing key. A repeated row of the same type leaves
                                    ' the entry unchanged.
                                    If (alreadyVisited(rowKey) = 5 AndAlso rowValueType = 6) Then
                                        alreadyVisited.Remove(rowKey)
                                        alreadyVisited.Add(rowKey, 11)
                                    ElseIf (alreadyVisited(rowKey) = 6 AndAlso rowValueType = 5) Then
                                        alreadyVisited.Remove(rowKey)
                                        alreadyVisited.Add(rowKey, 11)
                                    End If
                                Else
                                    If (rowValueType = 5) Then
                                        alreadyVisited.Add(rowKey, 5)
                                    ElseIf (rowValueType = 6) Then
                                        alreadyVisited.Add(rowKey, 6)
                                    End If
                                End If
                            End While
                        End Using

                        ' The reader above is disposed before this loop, which the same connection
                        ' needs before it runs inserts and another reader.
                        For i As Integer = 0 To arrLanguageIDs.Length - 1
                            currentRowKey = "l" & arrLanguageIDs(i).ToString
                            ' Non-numeric or non-positive items are skipped entirely, including
                            ' the subscription copy.
                            If Jallavik.Cms.Common.EkFunctions.IsNumeric(arrLanguageIDs(i)) AndAlso CDbl(arrLanguageIDs(i)) > 0 Then

                                'insert into dynamic_definition_tbl with id = MAX(dynamic_definition_tbl.id) + 1 for rows with
                                'For categories:  value_type = 8 OR value_type = 6
                                'For content type and library types: value_type = 2 OR value_type = 5

                                targetMetadataID = 0

                                ' sSQL is cleared and reused, so one INSERT text serves every
                                ' dynamic_definition_tbl insert and only the parameter values
                                ' differ.
                                sSQL.Remove(0, sSQL.Length)
                                sSQL.Append("INSERT INTO dynamic_definition_tbl (id, content_language, label, object_type, required, value_type, display_value_type, validation_type, min_value, max_value, validation_msg) ")
                                sSQL.Append(" VALUES (@id, @content_language, @label, @object_type, @required, @value_type, @display_value_type, @validation_type, @min_value, @max_value, @validation_msg) ")
                                cmd2.CommandText = sSQL.ToString
                                ' Parameters from the earlier select are cleared so the insert
                                ' carries only its own eleven.
                                cmd2.Parameters.Clear()
                                'dont add if there is an existing item with value_type 6, or insert both types if there are no existing items
                                If alreadyVisited.ContainsKey(currentRowKey) AndAlso alreadyVisited(currentRowKey) = 11 Then
                                    'do nothing
                                Else
                                    'only one of value_type 6 or 5 exists - either add missing one or add both
                                    If alreadyVisited.ContainsKey(currentRowKey) AndAlso alreadyVisited(currentRowKey) = 5 Then
                                        'add metadata for ctegories
                                        'NOTE: same parameters for category insert and the insert for saving from UI.
                                        targetMetadataID = Me.GetTableMaxID("dynamic_definition_tbl", 1)

                                        ' Only value_type 5 exists, so the missing category
                                        ' definition (value_type 6, display_value_type 0) is
                                        ' added, with its id taken from GetTableMaxID at insert
                                        ' time.
                                        cmd2.Parameters.Add("@id", SqlDbType.BigInt).Value = targetMetadataID
                                        cmd2.Parameters.Add("@content_language", SqlDbType.Int).Value = Convert.ToInt32(arrLanguageIDs(i))
                                        cmd2.Parameters.Add("@label", SqlDbType.NVarChar, 512).Value = "CategoryProperty"
                                        cmd2.Parameters.Add("@object_type", SqlDbType.Int).Value = EkEnumeration.CMSObjectTypes.Category
                                        cmd2.Parameters.Add("@required", SqlDbType.Int).Value = 0
                                        cmd2.Parameters.Add("@value_type", SqlDbType.Int).Value = 6
                                        cmd2.Parameters.Add("@display_value_type", SqlDbType.Int).Value = 0
                                        cmd2.Parameters.Add("@validation_type", SqlDbType.Int).Value = 0
                                        cmd2.Parameters.Add("@min_value", SqlDbType.NVarChar, 512).Value = DBNull.Value
                                        cmd2.Parameters.Add("@max_value", SqlDbType.NVarChar, 512).Value = DBNull.Value
                                        cmd2.Parameters.Add("@validation_msg", SqlDbType.NVarChar, 512).Value = DBNull.Value
                                        cmd2.ExecuteNonQuery()
                                    ElseIf alreadyVisited.ContainsKey(currentRowKey) AndAlso alreadyVisited(currentRowKey) = 6 Then
                                        'add metadata for subscriptions
                                        'NOTE: same parameters for category insert and the insert for saving from UI.
                                        targetMetadataID = Me.GetTableMaxID("dynamic_definition_tbl", 1)

                                        ' Only value_type 6 exists, so the missing subscriptions
                                        ' definition (value_type 5, display_value_type 3) is
                                        ' added.
                                        cmd2.Parameters.Add("@id", SqlDbType.BigInt).Value = targetMetadataID
                                        cmd2.Parameters.Add("@content_language", SqlDbType.Int).Value = Convert.ToInt32(arrLanguageIDs(i))
                                        cmd2.Parameters.Add("@label", SqlDbType.NVarChar, 512).Value = "Subscriptions"
                                        cmd2.Parameters.Add("@object_type", SqlDbType.Int).Value = EkEnumeration.CMSObjectTypes.Folder
                                        cmd2.Parameters.Add("@required", SqlDbType.Int).Value = 0
                                        cmd2.Parameters.Add("@value_type", SqlDbType.Int).Value = 5
                                        cmd2.Parameters.Add("@display_value_type", SqlDbType.Int).Value = 3
                                        cmd2.Parameters.Add("@validation_type", SqlDbType.Int).Value = 0
                                        cmd2.Parameters.Add("@min_value", SqlDbType.NVarChar, 512).Value = DBNull.Value
                                        cmd2.Parameters.Add("@max_value", SqlDbType.NVarChar, 512).Value = DBNull.Value
                                        cmd2.Parameters.Add("@validation_msg", SqlDbType.NVarChar, 512).Value = DBNull.Value
                                        cmd2.ExecuteNonQuery()
                                    Else
                                        'value_type 5 or 6 did not exist - add both
                                        targetMetadataID = Me.GetTableMaxID("dynamic_definition_tbl", 1)

                                        ' Neither row exists, so the subscriptions definition is
                                        ' inserted first and the category definition second.
                                        cmd2.Parameters.Add("@id", SqlDbType.BigInt).Value = targetMetadataID
                                        cmd2.Parameters.Add("@content_language", SqlDbType.Int).Value = Convert.ToInt32(arrLanguageIDs(i))
                                        cmd2.Parameters.Add("@label", SqlDbType.NVarChar, 512).Value = "Subscriptions"
                                        cmd2.Parameters.Add("@object_type", SqlDbType.Int).Value = EkEnumeration.CMSObjectTypes.Folder
                                        cmd2.Parameters.Add("@required", SqlDbType.Int).Value = 0
                                        cmd2.Parameters.Add("@value_type", SqlDbType.Int).Value = 5
                                        cmd2.Parameters.Add("@display_value_type", SqlDbType.Int).Value = 3
                                        cmd2.Parameters.Add("@validation_type", SqlDbType.Int).Value = 0
                                        cmd2.Parameters.Add("@min_value", SqlDbType.NVarChar, 512).Value = DBNull.Value
                                        cmd2.Parameters.Add("@max_value", SqlDbType.NVarChar, 512).Value = DBNull.Value
                                        cmd2.Parameters.Add("@validation_msg", SqlDbType.NVarChar, 512).Value = DBNull.Value
                                        cmd2.ExecuteNonQuery()

                                        ' Parameters are cleared and GetTableMaxID is called
                                        ' again, so the second insert gets its own id instead of
                                        ' repeating the first.
                                        cmd2.Parameters.Clear()
                                        targetMetadataID = Me.GetTableMaxID("dynamic_definition_tbl", 1)
                                        cmd2.Parameters.Add("@id", SqlDbType.BigInt).Value = targetMetadataID
                                        cmd2.Parameters.Add("@content_language", SqlDbType.Int).Value = Convert.ToInt32(arrLanguageIDs(i))
                                        cmd2.Parameters.Add("@label", SqlDbType.NVarChar, 512).Value = "CategoryProperty"
                                        cmd2.Parameters.Add("@object_type", SqlDbType.Int).Value = EkEnumeration.CMSObjectTypes.Category
                                        cmd2.Parameters.Add("@required", SqlDbType.Int).Value = 0
                                        cmd2.Parameters.Add("@value_type", SqlDbType.Int).Value = 6
                                        cmd2.Parameters.Add("@display_value_type", SqlDbType.Int).Value = 0
                                        cmd2.Parameters.Add("@validation_type", SqlDbType.Int).Value = 0
                                        cmd2.Parameters.Add("@min_value", SqlDbType.NVarChar, 512).Value = DBNull.Value
                                        cmd2.Parameters.Add("@max_value", SqlDbType.NVarChar, 512).Value = DBNull.Value
                                        cmd2.Parameters.Add("@validation_msg", SqlDbType.NVarChar, 512).Value = DBNull.Value
                                        cmd2.ExecuteNonQuery()

                                    End If

                                End If

                                'Add rows in subscriptions_tbl for for the current language
                                'first select the subs for the default language and do no migrate to SQL Server until the select data reader is closed
                                sSql2 = "select id, name, enable, content_language from subscriptions_tbl where content_language = @default_content_language and not (id  in (select id from subscriptions_tbl where content_language = @content_language))"
                                ' Switches cmd2 to a select of default-language subscriptions
                                ' whose id has no row yet for the target language, so rerunning
                                ' the method does not copy the same subscription twice.
                                cmd2.Parameters.Clear()
                                cmd2.CommandText = sSql2
                                cmd2.Parameters.Add("@content_language", SqlDbType.Int).Value = Convert.ToInt32(arrLanguageIDs(i))
                                cmd2.Parameters.Add("@default_content_language", SqlDbType.Int).Value = Me.m_RequestInfo.DefaultContentLanguage

                                Dim sub1 As Jallavik.Cms.LanguageData = Nothing
                                ' Rows are buffered in a list because the reader must be closed
                                ' before the inserts run on the same connection; LanguageData
                                ' serves only as a holder, with Activated carrying the enable
                                ' value.
                                Dim tmpsubs As List(Of Jallavik.Cms.LanguageData) = New List(Of Jallavik.Cms.LanguageData)
                                Using dr As SqlDataReader = cmd2.ExecuteReader()
                                    While dr.Read()
                                        ' Rows already belonging to the target language are
                                        ' skipped.
                                        If CDbl(arrLanguageIDs(i)) <> Jallavik.Cms.Common.EkFunctions.ReadDbWholeNumber(dr("content_language")) Then
                                            sub1 = New Jallavik.Cms.LanguageData()
                                            sub1.Id = Jallavik.Cms.Common.EkFunctions.ReadDbLongNumber(dr("id"))
                                            sub1.Name = Jallavik.Cms.Common.EkFunctions.ReadDbString(dr("name"))
                                            sub1.Activated = Jallavik.Cms.Common.EkFunctions.ReadDbWholeNumber(dr("enable"))
                                            tmpsubs.Add(sub1)
                                        End If
                                    End While
                                End Using

                                sSQL.Remove(0, sSQL.Length)
                                sSQL.Append("INSERT INTO subscriptions_tbl (id, name, enable, content_language) ")
                                sSQL.Append("VALUES (@id, @name, @enable, @content_language)  ")

                                ' INSERT the sub data to subscriptions_tbl
                                If tmpsubs.Count > 0 Then
                                    ' cmd3 shares cn2 and runs only after the reader is disposed;
                                    ' each copy keeps the source row's id, name and enable value
                                    ' and takes the target language.
                                    Using cmd3 As New SqlCommand(sSQL.ToString, cn2)
                                        For Each sub1 In tmpsubs

                                            cmd3.Parameters.Clear()
                                            cmd3.Parameters.Add("@id", SqlDbType.BigInt).Value = sub1.Id
                                            cmd3.Parameters.Add("@name", SqlDbType.NVarChar, 512).Value = sub1.Name
                                            cmd3.Parameters.Add("@enable", SqlDbType.Int).Value = sub1.Activated
                                            cmd3.Parameters.Add("@content_language", SqlDbType.Int).Value = Convert.ToInt32(arrLanguageIDs(i))
                                            cmd3.ExecuteNonQuery()
                                        Next
                                    End Using
                                End If

                            End If


                        Next

                    End Using
                End Using

            End If

        Catch ex As Exception
            ' Any failure, including a NULL LanguageIDs, goes to EkException.ThrowException; no
            ' transaction is used, so inserts already executed stay in place.
            EkException.ThrowException(ex)
        Finally
            sSQL = Nothing
            alreadyVisited = Nothing
        End Try
    End Sub
End Class
