' Wraps a search provider behind public Search, SearchTable and SearchForCategories overloads, and
' turns the provider's raw result tables into response objects or into renamed DataTables. Each
' overload stamps the current user id onto the request, and for table and map searches also
' folder, language, recursion or paging settings, before it calls Manager.Provider. The main table
' is then converted by MakeSearchResponseData or MakeMapSearchResponseData, while a separate
' private-results table is rewritten in place by MakePrivateDataTable or MakeMapPrivateDataTable.
' These converters share one set of row rules: rows with a null QuickLink are skipped,
' descriptions are HTML-decoded with a leading "summary" word cut off, and links may receive
' highlight terms. A second group of private methods (Parse, ValidateType and the variable
' mappers) renders a SearchCondition tree into SQL WHERE text, keeping its accumulated text and
' alias counter in instance fields that persist between calls.
Imports System.Web
Imports System.Data
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.WebSearch
Imports System.IO
Imports Jallavik.Cms.WebSearch.SearchQueryTypes.MSIndex
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.User
Imports Jallavik.Cms.Search.Parameter
Imports Jallavik.Cms.BusinessObjects

''' <summary>
''' Search facade built on CommonApi, from which it uses RequestInformationRef (user id, content
''' language, highlight flag) and AppPath. It holds the condition-to-SQL builder state and the
''' result converters described above.
''' </summary>
Public Class SearchManager
    Inherits CommonApi

    #Region "Fields"

    ''' <summary>
    ''' Lower-case names of the free-text content columns. ValidateType forces a LIKE comparison on
    ''' any condition whose variable matches one of them exactly. The list is shared by all
    ''' instances.
    ''' </summary>
    Private Shared TextFieldList As ArrayList

    #End Region

    #Region "Constructors"

    ''' <summary>
    ''' The shared list is filled by the first constructor call that finds it Nothing; later
    ''' instances reuse the same four entries.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        If TextFieldList Is Nothing Then
            TextFieldList = New ArrayList
            TextFieldList.Add("content_html")
            TextFieldList.Add("content_teaser")
            TextFieldList.Add("content_text")
            TextFieldList.Add("content_meta_data")
        End If

    End Sub

    #End Region

    #Region "Execute APIs Deprecated"

    ''' <summary>
    ''' All four Execute overloads keep their signatures but unconditionally throw, so any caller
    ''' still using them fails at run time and must move to the Search API named in the attribute.
    ''' </summary>
    <Obsolete("Use Jallavik.Cms.Search.SearchManager.Search()")> _
    Public Overridable Function Execute(ByVal condition As UserSearchCondition) As UserData()
        Throw New Exception("The Execute APIs are deprecated in version 8.5 and above, Please use the Framework SearchManager API in Jallavik.Cms.Search namespace")
    End Function

    <Obsolete("Use Jallavik.Cms.Search.SearchManager.Search()")> _
    Public Overridable Function Execute(ByVal condition As UserSearchCondition, ByVal orderBy As EkEnumeration.Users, ByVal orderDirection As EkEnumeration.OrderByDirection) As UserData()
        Throw New Exception("The Execute APIs are deprecated in version 8.5 and above, Please use the Framework SearchManager API in Jallavik.Cms.Search namespace")
    End Function

    <Obsolete("Use Jallavik.Cms.Search.SearchManager.Search()")> _
    Public Overridable Function Execute(ByVal condition As ContentSearchCondition) As ContentData()
        Throw New Exception("The Execute APIs are deprecated in version 8.5 and above, Please use the Framework SearchManager API in Jallavik.Cms.Search namespace")
    End Function

    <Obsolete("Use Jallavik.Cms.Search.SearchManager.Search()")> _
    Public Overridable Function Execute(ByVal condition As ContentSearchCondition, ByVal orderBy As EkEnumeration.Content, ByVal orderDirection As EkEnumeration.OrderByDirection) As ContentData()
        Throw New Exception("The Execute APIs are deprecated in version 8.5 and above, Please use the Framework SearchManager API in Jallavik.Cms.Search namespace")
    End Function

    #End Region
    
    #Region "Private Methods"

    ''' <summary>
    ''' Joins one child fragment to the running WHERE text: {0} is the joining keyword (empty for
    ''' the first child) and {1} is the child's SQL, giving for example " AND ( (main.x  =  5) ) ".
    ''' </summary>
    Protected m_strSearchTemplate As String = " {0} ({1}) "
    ''' <summary>
    ''' Shape of one comparison: {0} column expression, {1} operator with its own surrounding
    ''' spaces, {2} rendered value.
    ''' </summary>
    Protected m_strConditionTemplate As String = " ({0} {1} {2}) "
    ''' <summary>
    ''' Accumulates the SQL that Parse builds. Parse treats an empty value as "no child appended
    ''' yet", so it has to be empty when a new condition tree is started.
    ''' </summary>
    Protected m_strSearchSql As String = ""

    ''' <summary>
    ''' Base user query. It aliases the users table as main, which matches the "main." prefix that
    ''' GetUserVariables writes into column names.
    ''' </summary>
    Protected m_strMemeberSqlTemplate As String = "SELECT user_id,user_name,first_name,last_name,editor_options,language,email_address1,disable_messaging,user_path,membership_user,date_created,last_login_date, display_name, signature, accepted_terms, avatar, last_edit_date FROM users main"
    ''' <summary>
    ''' Base content query. It aliases content as main and joins folder and library rows, matching
    ''' the "main." prefix produced by GetContentVariables.
    ''' </summary>
    Protected m_strContentSqlTemplate As String = "SELECT main.content_id,main.content_title,main.content_html, main.folder_id, content_folder_tbl.folder_name,main.content_status,main.content_language,content_folder_tbl.folder_id,content_folder_tbl.folder_name,main.date_created,main.last_edit_lname,main.last_edit_fname,main.last_edit_date,main.content_teaser,library.filename,main.content_type, main.private FROM content main inner join content_folder_tbl on main.folder_id = content_folder_tbl.folder_id inner join library on main.content_id = library.content_id"
    ''' <summary>
    ''' Subquery used when a user condition targets a custom property: {0} is a unique view alias
    ''' such as cpv1 and {1} is the comparison rewritten to use that alias.
    ''' </summary>
    Protected m_strMemberCustomCondition As String = " main.user_id in (select user_id from users u join custompropertyview {0} on u.user_id={0}.object_id and {1})"
    ''' <summary>
    ''' Content counterpart of the member subquery. The view row must match both content_id and
    ''' content_language of the content item.
    ''' </summary>
    Protected m_strContentCustomCondition As String = " main.content_id in (select c.content_id from content c join searchablepropertyview {0} on c.content_id={0}.content_id and c.content_language={0}.content_language and {1})"
    ''' <summary>
    ''' Selects user or content column mapping in GetDatabaseVariable and the boolean rendering in
    ''' ValidateType; it starts as Content.
    ''' </summary>
    Private m_strConditionType As ConditionType = ConditionType.Content
    ''' <summary>
    ''' Numbers the view aliases (cpv1, spv2, ...) so that several custom-property conditions in one
    ''' query each join their own copy of the view. It only ever grows.
    ''' </summary>
    Private m_intTableCounter As Integer = 1
    Private Enum ConditionType
        Content
        User
    End Enum

    ''' <summary>
    ''' Read-only view of the mode field, used by the mapping and value-formatting code.
    ''' </summary>
    Private ReadOnly Property CurrentConditionType() As ConditionType
        Get
            Return m_strConditionType
        End Get
    End Property

    ''' <summary>
    ''' Recursively renders a condition tree. A node with children appends one m_strSearchTemplate
    ''' fragment per child; a node without children is rendered by ValidateType, and that text
    ''' replaces m_strSearchSql and is returned. A Nothing condition returns whatever m_strSearchSql
    ''' already holds.
    ''' </summary>
    Private Function Parse(ByVal condition As SearchCondition) As String
        Dim i As Integer
        If IsNothing(condition) = False Then
            If IsNothing(condition) = False AndAlso Not (IsNothing(condition.GetCondition)) AndAlso condition.GetCondition.Length > 0 Then

                ' Whether the keyword is emitted is decided by whether m_strSearchSql is still
                ' empty. The first child gets no keyword; later children are prefixed with the
                ' parent's setType value, so the parent's type acts as the joining operator.
                For i = 0 To condition.GetCondition.Length - 1
                    If m_strSearchSql = "" Then
                        m_strSearchSql &= String.Format(Me.m_strSearchTemplate, "", Me.Parse(condition.GetCondition(i)))
                    Else
                        m_strSearchSql &= String.Format(Me.m_strSearchTemplate, condition.setType, Me.Parse(condition.GetCondition(i)))
                    End If

                Next i

            Else
                ' Leaf node: one variable, one operator, one value.
                m_strSearchSql = Me.ValidateType(condition)
            End If

        End If

        Return m_strSearchSql
    End Function
    ''' <summary>
    ''' Renders a single leaf condition as SQL text. It maps the variable to a column expression,
    ''' quotes or converts the value by its type code, applies the operator template, and wraps
    ''' custom-property comparisons in a subquery with a fresh alias. It throws when type, variable
    ''' or value is missing, or when the operator is not one of the listed SearchType members.
    ''' </summary>
    Private Function ValidateType(ByVal condition As SearchCondition) As String
        Dim _strSearchType As String = ""
        Dim _AppendCharacter As String = ""
        Dim _AppendCharacter2 As String = ""
        Dim _Variable As String
        Dim _Value

        ' A text column such as content_html is always searched with LIKE unless the caller asked
        ' for LIKE or NOT LIKE. An Em_Equal on content_text therefore becomes " (… LIKE
        ' N'%value%') ". The condition object itself is changed, not a copy.
        If TextFieldList.Contains(condition.setVariable.ToString().ToLowerInvariant()) AndAlso condition.setType <> Common.EkEnumeration.SearchType.Em_Like AndAlso condition.setType <> Common.EkEnumeration.SearchType.Em_NotLike Then
            'force the condition type to 'like' since we don't want to use 'searchOn'
            condition.setType = Common.EkEnumeration.SearchType.Em_Like
        End If
        _Variable = Me.GetDatabaseVariable(condition)
        _Value = condition.setValue

        ' This check runs after GetDatabaseVariable has already read setVariable and setValue, so
        ' a missing variable or value can fail earlier inside the mapper instead of here.
        If IsNothing(condition.setType) = True Or IsNothing(condition.setVariable) = True Or IsNothing(_Value) = True Then
            Throw New Exception("type or value or variable missing")
        Else
            ' String, Boolean and DateTime values get an N' prefix and a ' suffix, but only the
            ' operators that concatenate _AppendCharacter2 and _AppendCharacter use them (=, <>,
            ' <, >, <=, >=). Numbers stay unquoted.
            If _Value.gettypecode = TypeCode.String Or _Value.gettypecode = TypeCode.Boolean Or _Value.gettypecode = TypeCode.DateTime Then
                _AppendCharacter = "'"
                _AppendCharacter2 = "N'"
            End If

            ' Dates drop the quote wrappers and are embedded as a CONVERT call using style 101, so
            ' the date's string form is placed inside its own literal quotes.
            If _Value.gettypecode = TypeCode.DateTime Then
                _AppendCharacter = ""
                _AppendCharacter2 = ""
                _Value = "CONVERT(DateTime, '" & _Value & "', 101)"
            ElseIf _Value.GetTypeCode = TypeCode.String Then
                _Value = _Value.Replace("'", "''")
            End If
            ' Booleans become "0"/"1" for user columns and "No"/"Yes" for content columns. Because
            ' the quote wrappers were set above, an Em_Equal on true for content renders as
            ' N'Yes'.
            If _Value.GetTypeCode = TypeCode.Boolean Then
                If Me.CurrentConditionType = ConditionType.User Then
                    If _Value = False Then
                        _Value = "0"
                    Else
                        _Value = "1"
                    End If
                Else
                    If _Value = False Then
                        _Value = "No"
                    Else
                        _Value = "Yes"
                    End If
                End If

            End If
            ' Example: variable "content.content_title", Em_Equal, value "news" maps to
            ' main.content_title and renders as " (main.content_title  =  N'news') ".
            Select Case condition.setType
                ' And, Or and Not place the value after the keyword with no quoting or N prefix.
                Case Common.EkEnumeration.SearchType.Em_And
                    _strSearchType = String.Format(Me.m_strConditionTemplate, _Variable, " AND ", _Value)
                Case Common.EkEnumeration.SearchType.Em_Or
                    _strSearchType = String.Format(Me.m_strConditionTemplate, _Variable, " OR ", _Value)
                Case Common.EkEnumeration.SearchType.Em_Not
                    _strSearchType = String.Format(Me.m_strConditionTemplate, _Variable, " NOT ", _Value)
                Case Common.EkEnumeration.SearchType.Em_Equal
                    _strSearchType = String.Format(Me.m_strConditionTemplate, _Variable, " = ", _AppendCharacter2 & _Value & _AppendCharacter)
                Case Common.EkEnumeration.SearchType.Em_NotEqual
                    _strSearchType = String.Format(Me.m_strConditionTemplate, _Variable, " <> ", _AppendCharacter2 & _Value & _AppendCharacter)
                Case Common.EkEnumeration.SearchType.Em_LessThan
                    _strSearchType = String.Format(Me.m_strConditionTemplate, _Variable, " < ", _AppendCharacter2 & _Value & _AppendCharacter)
                Case Common.EkEnumeration.SearchType.Em_GreaterThan
                    _strSearchType = String.Format(Me.m_strConditionTemplate, _Variable, " > ", _AppendCharacter2 & _Value & _AppendCharacter)
                Case Common.EkEnumeration.SearchType.Em_GreaterThanOrEqual
                    _strSearchType = String.Format(Me.m_strConditionTemplate, _Variable, " >= ", _AppendCharacter2 & _Value & _AppendCharacter)
                Case Common.EkEnumeration.SearchType.Em_LessThanOrEqual
                    _strSearchType = String.Format(Me.m_strConditionTemplate, _Variable, " <= ", _AppendCharacter2 & _Value & _AppendCharacter)
                ' LIKE wraps the value in %…% on both sides, so it always matches a substring. The
                ' value has already had its quotes doubled when it is a string.
                Case Common.EkEnumeration.SearchType.Em_Like
                    _strSearchType = String.Format(Me.m_strConditionTemplate, _Variable, " LIKE ", "N'%" & _Value & "%'")
                Case Common.EkEnumeration.SearchType.Em_NotLike
                    _strSearchType = String.Format(Me.m_strConditionTemplate, _Variable, " NOT LIKE ", "N'%" & _Value & "%'")
                ' The value is split on "-" and its parts are joined with " AND " without quoting.
                ' Example: "10-20" gives " (main.x  BETWEEN   10 AND 20) ". A value with no dash
                ' yields a single operand.
                Case Common.EkEnumeration.SearchType.Em_Between
                    Dim _betweenvalues() As String = _Value.Split("-")
                    Dim _index As Integer
                    _strSearchType = ""
                    For _index = 0 To _betweenvalues.Length - 1
                        If (_strSearchType = "") Then
                            _strSearchType = _strSearchType & _betweenvalues(_index)
                        Else
                            _strSearchType = _strSearchType & " AND " & _betweenvalues(_index)
                        End If

                    Next
                    _strSearchType = String.Format(Me.m_strConditionTemplate, _Variable, " BETWEEN  ", _strSearchType)

                ' Any SearchType not listed above, for instance one only meaningful as a joining
                ' keyword in Parse, ends here.
                Case Else
                    Throw New Exception("invalid type specified")
            End Select

            ' Example: user variable "CustomProperties.Age" with an integer value 30 and
            ' Em_GreaterThan first renders " (custompropertyview.label=N'Age' AND
            ' custompropertyview.value_number  >  30) ". Every "custompropertyview" is then
            ' replaced by cpv1 and the text is embedded as " main.user_id in (select user_id from
            ' users u join custompropertyview cpv1 on u.user_id=cpv1.object_id and
            ' (cpv1.label=N'Age' …) )". The counter then moves to 2.
            If (_Variable.ToLower().IndexOf("custompropertyview") <> -1) Then
                _strSearchType = String.Format(Me.m_strMemberCustomCondition, "cpv" & m_intTableCounter, _strSearchType.Replace("custompropertyview", "cpv" & m_intTableCounter))
                m_intTableCounter += 1
            ElseIf (_Variable.ToLower().IndexOf("searchablepropertyview") <> -1) Then
                _strSearchType = String.Format(Me.m_strContentCustomCondition, "spv" & m_intTableCounter, _strSearchType.Replace("searchablepropertyview", "spv" & m_intTableCounter))
                m_intTableCounter += 1
            End If

            Return _strSearchType
        End If
    End Function

    ''' <summary>
    ''' Dispatches on CurrentConditionType. Both mappers return either a "main." column or a
    ''' custom-property view expression.
    ''' </summary>
    Private Function GetDatabaseVariable(ByVal condition As SearchCondition) As String
        Dim _SearchVariable As String = ""
        If Me.CurrentConditionType = ConditionType.User Then
            _SearchVariable = GetUserVariables(condition)
        Else
            _SearchVariable = GetContentVariables(condition)
        End If
        Return _SearchVariable
    End Function

    ''' <summary>
    ''' Maps a user condition's variable to a column expression. The path is chosen by the runtime
    ''' type name of setVariable: a string naming custom properties, a value whose type is named
    ''' Users, or anything else.
    ''' </summary>
    Private Function GetUserVariables(ByVal condition As SearchCondition) As String
        Dim _SearchVariable As String = ""
        Dim _type As String = condition.setVariable.GetType.Name.ToLower

        ' The property name is the text after the first dot, so "CustomProperties.Age" targets
        ' label Age. A variable with no dot makes the (1) index throw. The "customproperties" test
        ' ignores case.
        If _type = "string" AndAlso condition.setVariable.ToLower.IndexOf("customproperties") <> -1 Then
            _SearchVariable = "custompropertyview.label=N'" & condition.setVariable.Split(".")(1).Replace("'", "''") & "'"
            ' The view column is chosen by the value's type code: strings compare value_string,
            ' dates value_date, booleans value_bool, and every other type value_number.
            If condition.setValue.gettypecode = TypeCode.String Then
                _SearchVariable &= " AND custompropertyview.value_string"
            ElseIf condition.setValue.gettypecode = TypeCode.DateTime Then
                _SearchVariable &= " AND custompropertyview.value_date"
            ElseIf condition.setValue.gettypecode = TypeCode.Boolean Then
                _SearchVariable &= " AND custompropertyview.value_bool"
            Else
                _SearchVariable &= " AND custompropertyview.value_number"
            End If
        ElseIf _type = "users" Then
            _SearchVariable = "main." & condition.setVariable.ToString()
        Else
            ' Any other variable is lower-cased and its "users." prefix rewritten, so
            ' "Users.First_Name" becomes "main.first_name". A name without that prefix is passed
            ' through lower-cased.
            _SearchVariable = condition.setVariable.ToString().ToLower.Replace("users.", "main.")
        End If
        Return _SearchVariable
    End Function
    ''' <summary>
    ''' Content counterpart of GetUserVariables. It dispatches the same way on the variable's
    ''' runtime type name, but targets searchablepropertyview and the "content." prefix.
    ''' </summary>
    Private Function GetContentVariables(ByVal condition As SearchCondition) As String
        Dim _SearchVariable As String = ""
        Dim _type As String = condition.setVariable.GetType.Name.ToLower

        ' As for users, the property name is the text after the first dot and is quote-escaped
        ' before it is placed in the N'…' literal.
        If _type = "string" AndAlso condition.setVariable.ToLower.IndexOf("customproperties") <> -1 Then
            _SearchVariable = "searchablepropertyview.meta_name=N'" & condition.setVariable.Split(".")(1).Replace("'", "''") & "'"
            ' For numeric, date, boolean and byte values an extra meta_name_title filter restricts
            ' the row to properties stored with the matching type label. Int32 values are caught
            ' by the first branch and filtered as 'number'.
            If condition.setValue.gettypecode = TypeCode.Int32 Then
                _SearchVariable &= " AND searchablepropertyview.meta_name_title='number' AND searchablepropertyview.meta_value"
            ElseIf condition.setValue.gettypecode = TypeCode.DateTime Then
                _SearchVariable &= " AND searchablepropertyview.meta_name_title='date' AND  searchablepropertyview.meta_value"
            ElseIf condition.setValue.gettypecode = TypeCode.Boolean Then
                _SearchVariable &= " AND searchablepropertyview.meta_name_title='boolean' AND  searchablepropertyview.meta_value"
            ElseIf condition.setValue.gettypecode = TypeCode.Byte Then
                _SearchVariable &= " AND searchablepropertyview.meta_name_title='byte' AND  searchablepropertyview.meta_value"
            ElseIf condition.setValue.gettypecode = TypeCode.Double Then
                _SearchVariable &= " AND searchablepropertyview.meta_name_title='double' AND  searchablepropertyview.meta_value"
            ElseIf condition.setValue.gettypecode = TypeCode.Single Then
                _SearchVariable &= " AND searchablepropertyview.meta_name_title='float' AND  searchablepropertyview.meta_value"
            ElseIf condition.setValue.gettypecode = TypeCode.Int32 Then
                _SearchVariable &= " AND searchablepropertyview.meta_name_title='integer' AND  searchablepropertyview.meta_value"
            ElseIf condition.setValue.gettypecode = TypeCode.Int64 Then
                _SearchVariable &= " AND searchablepropertyview.meta_name_title='long' AND  searchablepropertyview.meta_value"
            ElseIf condition.setValue.gettypecode = TypeCode.Int16 Then
                _SearchVariable &= " AND searchablepropertyview.meta_name_title='short' AND  searchablepropertyview.meta_value"
            Else
                _SearchVariable &= " AND searchablepropertyview.meta_value"
            End If
        ElseIf _type = "content" Then
            _SearchVariable = "main." & condition.setVariable.ToString()
        Else
            ' Otherwise the variable is lower-cased and "content." becomes "main.", so
            ' "Content.Content_Title" maps to main.content_title.
            _SearchVariable = condition.setVariable.ToString().ToLower.Replace("content.", "main.")
        End If
        Return _SearchVariable
    End Function
    #End Region

    #Region "Search APIs"

    ''' <summary>
    ''' This ApI does the search and then provides the simple output based on the searchText and current context.
    ''' </summary>
    ''' <param name="searchText"></param>
    ''' <param name="context"></param>
    ''' <param name="resultCount"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Search(ByVal searchText As String, ByVal context As HttpContext, ByRef resultCount As Integer, ByRef suggestedResultTable As DataTable) As SearchData.SearchResponseData()
        Try
            ' The provider is asked for results starting at index 0; suggestions come back through
            ' the ByRef table and the total through resultCount.
            Dim t As DataTable = Manager.Provider.Search(searchText, 0, context, resultCount, suggestedResultTable)
            Return Me.MakeSearchResponseData(t, searchText)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' This method has both suggestions and privateResult table.This function searches 
    ''' for the set of documents, performs the spell checking on the query and provids 
    ''' the suggested documents based on the search query and context.
    ''' </summary>
    ''' <param name="searchText"></param>
    ''' <param name="context"></param>
    ''' <param name="resultCount"></param>
    ''' <param name="suggestedResultTable"></param>
    ''' <param name="privateResultTable"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Search(ByVal searchText As String, ByVal context As HttpContext, ByRef resultCount As Integer, ByRef suggestedResultTable As DataTable, ByRef privateResultTable As DataTable) As SearchData.SearchResponseData()
        Try
            ' The provider fills both the suggestion table and the private-results table through
            ' the ByRef arguments.
            Dim t As DataTable = Manager.Provider.Search(searchText, 0, context, resultCount, suggestedResultTable, privateResultTable)
            'This is the new code to parse in private data table


            If (Not privateResultTable Is Nothing) AndAlso privateResultTable.Rows.Count > 0 Then
                MakePrivateDataTable(privateResultTable, searchText)

            End If

            Return Me.MakeSearchResponseData(t, searchText)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' This function searches for the set of documents and provides the output results based on 
    ''' the query text and the current context in which the search is performed
    ''' </summary>
    ''' <param name="searchText"></param>
    ''' <param name="context"></param>
    ''' <param name="resultCount"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Search(ByVal searchText As String, ByVal context As HttpContext, ByRef resultCount As Integer) As SearchData.SearchResponseData()
        Try
            ' Same as the four-argument overload, but no suggestion table is requested.
            Dim t As DataTable = Manager.Provider.Search(searchText, 0, context, resultCount, Nothing)
            Return Me.MakeSearchResponseData(t, searchText)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' This function is used to convert the query result (chtml response) into SearchResponseData
    ''' </summary>
    ''' <param name="table"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function MakeSearchResponseData(ByVal table As DataTable, ByVal searchText As String) As SearchData.SearchResponseData()
        ' Converts each provider row with a non-null QuickLink into a SearchResponseData. Null,
        ' empty or link-less tables yield an empty array, never Nothing. The output keeps the
        ' provider's row order.
        Dim _SearchResponseDataList As New List(Of SearchData.SearchResponseData)
        Dim _highlightTerm As Boolean = RequestInformationRef.HighLightTerm
        Dim _urlMatch As String = ""
        Dim _urlSeparator As String = ""
        ' When term highlighting is on for the request, two suffixes are prepared: "?terms=…" for
        ' links without a query string and "&terms=…" for links that have one. The doubled quotes
        ' from SQL escaping are collapsed first, so "o''neil" is encoded as o'neil.
        If _highlightTerm Then
            _urlMatch = "&terms=" & System.Web.HttpUtility.UrlEncode(searchText.Replace("''", "'"))
            _urlSeparator = "?terms=" & System.Web.HttpUtility.UrlEncode(searchText.Replace("''", "'"))
        End If
        If Not (IsNothing(table)) Then
            If table.Rows.Count > 0 Then
                Dim _strPrefix As String
                Dim _eXmlResponseData As SearchData.SearchResponseData
                Dim _index As Integer = 0
                For _rowIndex As Integer = 0 To table.Rows.Count - 1
                    ' Rows whose QuickLink is DBNull are skipped entirely and never reach the
                    ' output.
                    If Not (Convert.IsDBNull(table.Rows(_rowIndex)("QuickLink"))) Then
                        _eXmlResponseData = New SearchData.SearchResponseData
                        If Not (Convert.IsDBNull(table.Rows(_rowIndex)("ContentID64"))) Then
                            ' Ids are parsed from their text form; a value that does not parse
                            ' leaves the field at 0.
                            Long.TryParse(table.Rows(_rowIndex)("ContentID64").ToString(), _eXmlResponseData.ContentID)

                        End If
                        If Not (Convert.IsDBNull(table.Rows(_rowIndex)("FolderID64"))) Then
                            Long.TryParse(table.Rows(_rowIndex)("FolderID64").ToString(), _eXmlResponseData.FolderID)
                        End If


                        If Not (Convert.IsDBNull(table.Rows(_rowIndex)("ContentLanguage"))) Then
                            Int32.TryParse(table.Rows(_rowIndex)("ContentLanguage"), _eXmlResponseData.ContentLanguage)
                        End If
                        If Not (Convert.IsDBNull(table.Rows(_rowIndex)("ContentType"))) Then
                            Int32.TryParse(table.Rows(_rowIndex)("ContentType"), _eXmlResponseData.ContentType)
                        End If

                        ' Rank and CMSSize are read without a DBNull check. A null size becomes an
                        ' empty string, the parse fails and Size stays 0.
                        Int32.TryParse(table.Rows(_rowIndex)("Rank"), _eXmlResponseData.Rank)

                        If Not (Convert.IsDBNull(table.Rows(_rowIndex)("DocLastAuthor"))) Then
                            _eXmlResponseData.LastAuthor = table.Rows(_rowIndex)("DocLastAuthor")
                        End If

                        Long.TryParse(table.Rows(_rowIndex)("CMSSize").ToString(), _eXmlResponseData.Size)

                        ' The description is HTML-decoded, and a text that starts with "summary"
                        ' after trimming, in any case, loses those seven characters. Example: "
                        ' Summary: Quarterly report" becomes "  : Quarterly report".
                        If Not (Convert.IsDBNull(table.Rows(_rowIndex)("EDescription"))) Then
                            _eXmlResponseData.Summary = HttpUtility.HtmlDecode(table.Rows(_rowIndex)("EDescription"))
                            If Not (_eXmlResponseData.Summary Is Nothing) AndAlso _eXmlResponseData.Summary.Length > 0 AndAlso _eXmlResponseData.Summary.Trim().ToLower().StartsWith("summary") Then
                                _index = _eXmlResponseData.Summary.ToLower().IndexOf("summary")
                                _eXmlResponseData.Summary = _eXmlResponseData.Summary.Remove(_index, 7)
                            End If
                        End If
                        If Not (Convert.IsDBNull(table.Rows(_rowIndex)("DateCreated"))) Then
                            _eXmlResponseData.DateCreated = table.Rows(_rowIndex)("DateCreated")
                        End If
                        If Not (Convert.IsDBNull(table.Rows(_rowIndex)("DateModified"))) Then
                            _eXmlResponseData.DateModified = table.Rows(_rowIndex)("DateModified")
                        End If
                        If Not (Convert.IsDBNull(table.Rows(_rowIndex)("DocTitle"))) Then
                            _eXmlResponseData.Title = table.Rows(_rowIndex)("DocTitle")
                        End If
                        If Not (Convert.IsDBNull(table.Rows(_rowIndex)("TaxCategory"))) Then
                            _eXmlResponseData.Category = table.Rows(_rowIndex)("TaxCategory").ToString()
                        End If

                        ' The LinkIdentifier prefix is chosen here only from ContentType 2 versus
                        ' everything else.
                        If _eXmlResponseData.ContentType = 2 Then
                            _strPrefix = "ekfrm"
                        Else
                            _strPrefix = "id"
                        End If

                        ' For the listed content types, the provider's QuickLink is kept and
                        ' highlight terms may be appended. Other types get their QuickLink
                        ' unchanged.
                        If _eXmlResponseData.ContentType = 1 OrElse _
                           _eXmlResponseData.ContentType = 2 OrElse _
                           _eXmlResponseData.ContentType = 3 OrElse _
                           _eXmlResponseData.ContentType = 4 OrElse _
                           _eXmlResponseData.ContentType = 104 OrElse _
                           _eXmlResponseData.ContentType = 1111 OrElse _
                           _eXmlResponseData.ContentType = 2222 OrElse _
                           _eXmlResponseData.ContentType = 3333 Then

                            If Convert.IsDBNull(table.Rows(_rowIndex)("QuickLink")) Then
                                _eXmlResponseData.QuickLink = Me.AppPath & "linkit.aspx?LinkIdentifier=" & _strPrefix & "&ItemID=" & _eXmlResponseData.ContentID & "&FolderID=" & _eXmlResponseData.FolderID & _urlMatch

                            Else
                                Dim terms As String = ""
                                _eXmlResponseData.QuickLink = table.Rows(_rowIndex)("QuickLink")
                                ' Terms are added only for a non-empty search text and never for
                                ' type 104. Example with highlighting and text "news":
                                ' "/about.aspx" becomes "/about.aspx?terms=news", and
                                ' "/page.aspx?id=5" becomes "/page.aspx?id=5&terms=news". With
                                ' highlighting off both suffixes are empty.
                                If (searchText.Length > 0 AndAlso _eXmlResponseData.ContentType <> 104) Then
                                    If _eXmlResponseData.QuickLink.IndexOf("?") < 0 Then
                                        terms = _urlSeparator
                                    Else
                                        terms = _urlMatch

                                    End If
                                End If

                                _eXmlResponseData.QuickLink = _eXmlResponseData.QuickLink & terms

                            End If

                        ElseIf Not (Convert.IsDBNull(table.Rows(_rowIndex)("QuickLink"))) Then
                            _eXmlResponseData.QuickLink = table.Rows(_rowIndex)("QuickLink")
                        End If

                        ' Characterization is filled only when the column is non-null. An empty
                        ' value falls back to the decoded description, with the same "summary"
                        ' trimming as Summary, and then to the row's title when the description is
                        ' null.
                        If Not (Convert.IsDBNull(table.Rows(_rowIndex)("Characterization"))) Then
                            _eXmlResponseData.Characterization = table.Rows(_rowIndex)("Characterization")
                            If (_eXmlResponseData.Characterization Is Nothing OrElse (Not _eXmlResponseData.Characterization Is Nothing AndAlso _eXmlResponseData.Characterization.Length <= 0)) Then
                                If Not (Convert.IsDBNull(table.Rows(_rowIndex)("EDescription"))) Then
                                    _eXmlResponseData.Characterization = HttpUtility.HtmlDecode(table.Rows(_rowIndex)("EDescription"))
                                    If Not (_eXmlResponseData.Characterization Is Nothing) AndAlso (_eXmlResponseData.Characterization.Length > 0) AndAlso (_eXmlResponseData.Characterization.Trim.ToLower.StartsWith("summary")) Then
                                        _index = _eXmlResponseData.Characterization.ToLower.IndexOf("summary")
                                        _eXmlResponseData.Characterization = _eXmlResponseData.Characterization.Remove(_index, 7)
                                    End If
                                Else
                                    _eXmlResponseData.Characterization = _eXmlResponseData.Title
                                End If
                            End If
                        End If
                        ' FilePath is read without a DBNull check.
                        _eXmlResponseData.FilePath = table.Rows(_rowIndex)("Path")

                        ' A link without "://" is treated as site-relative: doubled slashes are
                        ' collapsed and the link is HTML-encoded. The next replace restores
                        ' "&terms=" if the encoding turned its ampersand into &amp;.
                        If (_eXmlResponseData.QuickLink.IndexOf("://") < 0) Then
                            _eXmlResponseData.QuickLink = EkFunctions.HtmlEncode(_eXmlResponseData.QuickLink.Replace("//", "/"))
                            _eXmlResponseData.QuickLink = _eXmlResponseData.QuickLink.Replace("&amp;terms=", "&terms=")
                        End If

                        ' The icon is chosen from the row's Path extension by GetImageForFile.
                        _eXmlResponseData.FileImage = GetImageForFile(table.Rows(_rowIndex)("Path"))

                        If Not (Convert.IsDBNull(table.Rows(_rowIndex)("DocKeywords"))) Then
                            _eXmlResponseData.Tags = table.Rows(_rowIndex)("DocKeywords").ToString()
                        End If
                        _SearchResponseDataList.Add(_eXmlResponseData)
                    End If
                Next

            End If
        End If

        Return _SearchResponseDataList.ToArray()
    End Function

    ''' <summary>
    ''' Rewrites a private-results table in place so its rows and column names line up with the
    ''' SearchResponseData fields. It uses the same link, description and characterization rules as
    ''' MakeSearchResponseData. Rows with a null QuickLink are left as they are. Any exception is
    ''' caught and dropped, so the caller still gets the main results, but the table may be only
    ''' partly rewritten.
    ''' </summary>
    Private Sub MakePrivateDataTable(ByRef table As DataTable, ByVal searchText As String)
        Try
            Dim contentId As Long
            Dim folderId As Long
            Dim contentType As Integer
            Dim contentLanguage As Integer
            Dim quickLink As String
            Dim _listSearchResponseData As New List(Of SearchData.SearchResponseData)
            Dim _highlightTerm As Boolean = RequestInformationRef.HighLightTerm

            Dim urlMatch As String = ""
            Dim urlSeparator As String = ""
            If _highlightTerm Then
                urlMatch = "&terms=" & System.Web.HttpUtility.UrlEncode(searchText.Replace("''", "'"))
                urlSeparator = "?terms=" & System.Web.HttpUtility.UrlEncode(searchText.Replace("''", "'"))
            End If
            If Not (IsNothing(table)) Then
                If table.Rows.Count > 0 Then
                    Dim _strPrefix As String
                    Dim _index As Integer = 0
                    For rowIndex As Integer = 0 To table.Rows.Count - 1
                        If Not (Convert.IsDBNull(table.Rows(rowIndex)("QuickLink"))) Then

                            ' Per-row values are reset so a row whose id or type column is null or
                            ' unparsable does not inherit the previous row's value.
                            contentId = 0
                            folderId = 0
                            contentType = 0
                            contentLanguage = 0
                            If Not (Convert.IsDBNull(table.Rows(rowIndex)("ContentID64"))) Then
                                Long.TryParse(table.Rows(rowIndex)("ContentID64").ToString(), contentId)
                            End If
                            If Not (Convert.IsDBNull(table.Rows(rowIndex)("FolderID64"))) Then
                                Long.TryParse(table.Rows(rowIndex)("FolderID64").ToString(), folderId)
                            End If
                            If Not (Convert.IsDBNull(table.Rows(rowIndex)("ContentType"))) Then
                                Int32.TryParse(table.Rows(rowIndex)("ContentType").ToString(), contentType)
                            End If
                            If Not (Convert.IsDBNull(table.Rows(rowIndex)("ContentLanguage"))) Then
                                Int32.TryParse(table.Rows(rowIndex)("ContentLanguage").ToString(), contentLanguage)
                            End If
                            If (contentType = 2) Then
                                _strPrefix = "ekfrm"
                            Else
                                _strPrefix = "id"
                            End If
                            quickLink = ""
                            ' Same content-type list and term rules as in MakeSearchResponseData,
                            ' applied to a local string that is written back to the row below.
                            If contentType = 1 OrElse contentType = 2 OrElse contentType = 3 OrElse contentType = 4 OrElse contentType = 104 OrElse contentType = 1111 OrElse contentType = 2222 OrElse contentType = 3333 Then

                                If Convert.IsDBNull(table.Rows(rowIndex)("QuickLink")) Then
                                    quickLink = Me.AppPath & "linkit.aspx?LinkIdentifier=" & _strPrefix & "&ItemID=" & contentId & "&FolderID=" & folderId & urlMatch

                                Else
                                    Dim terms As String = ""
                                    quickLink = table.Rows(rowIndex)("QuickLink")
                                    If (searchText.Length > 0 AndAlso contentType <> 104) Then
                                        If quickLink.IndexOf("?") < 0 Then
                                            terms = urlSeparator
                                        Else
                                            terms = urlMatch

                                        End If
                                    End If
                                    quickLink = quickLink & terms


                                End If

                            ElseIf Not (Convert.IsDBNull(table.Rows(rowIndex)("QuickLink"))) Then

                                quickLink = table.Rows(rowIndex)("QuickLink")
                            End If

                            ' The rebuilt link replaces the provider's value before the
                            ' relative-link encoding further down reads it again.
                            table.Rows(rowIndex)("QuickLink") = quickLink

                            ' Characterization reads EDescription before that column is decoded
                            ' below, so the description is decoded only once on either path.
                            If Not (Convert.IsDBNull(table.Rows(rowIndex)("Characterization"))) Then
                                table.Rows(rowIndex)("Characterization") = table.Rows(rowIndex)("Characterization").ToString()
                                If (table.Rows(rowIndex)("Characterization") Is Nothing OrElse (Not table.Rows(rowIndex)("Characterization") Is Nothing AndAlso table.Rows(rowIndex)("Characterization").Length <= 0)) Then
                                    If Not (Convert.IsDBNull(table.Rows(rowIndex)("EDescription"))) Then
                                        table.Rows(rowIndex)("Characterization") = HttpUtility.HtmlDecode(table.Rows(rowIndex)("EDescription"))
                                        If Not (table.Rows(rowIndex)("Characterization") Is Nothing) AndAlso (table.Rows(rowIndex)("Characterization").Length > 0) AndAlso (table.Rows(rowIndex)("Characterization").Trim.ToLower.StartsWith("summary")) Then
                                            _index = table.Rows(rowIndex)("Characterization").ToLower.IndexOf("summary")
                                            table.Rows(rowIndex)("Characterization") = table.Rows(rowIndex)("Characterization").Remove(_index, 7)
                                        End If
                                    Else
                                        table.Rows(rowIndex)("Characterization") = table.Rows(rowIndex)("DocTitle")
                                    End If
                                End If
                            End If
                            ' The description column itself is decoded and has a leading "summary"
                            ' removed; later it is renamed to Summary.
                            If Not (Convert.IsDBNull(table.Rows(rowIndex)("EDescription"))) Then
                            table.Rows(rowIndex)("EDescription") = HttpUtility.HtmlDecode(table.Rows(rowIndex)("EDescription"))
                            If Not (table.Rows(rowIndex)("EDescription") Is Nothing) AndAlso (table.Rows(rowIndex)("EDescription").Length > 0) AndAlso (table.Rows(rowIndex)("EDescription").Trim.ToLower.StartsWith("summary")) Then
                                _index = table.Rows(rowIndex)("EDescription").ToLower.IndexOf("summary")
                                table.Rows(rowIndex)("EDescription") = table.Rows(rowIndex)("EDescription").Remove(_index, 7)
                            End If
                            End If

                            ' Relative links get the same slash collapsing, encoding and &terms=
                            ' restoration as in MakeSearchResponseData.
                            If table.Rows(rowIndex)("QuickLink").IndexOf("://") < 0 Then
                                table.Rows(rowIndex)("QuickLink") = EkFunctions.HtmlEncode(table.Rows(rowIndex)("QuickLink").Replace("//", "/"))
                                table.Rows(rowIndex)("QuickLink") = table.Rows(rowIndex)("QuickLink").Replace("&amp;terms=", "&terms=")
                            End If
                            ' The FileName column is overwritten with the icon path and is renamed
                            ' to FileImage below.
                            table.Rows(rowIndex)("FileName") = GetImageForFile(table.Rows(rowIndex)("Path"))

                        End If
                    Next

                    ' Renaming happens after the row loop because the loop reads the provider's
                    ' original column names. Each rename is skipped when that column is absent.
                    If Not (table.Columns("ContentID64") Is Nothing) Then
                        table.Columns("ContentID64").ColumnName = "ContentID"
                    End If
                    If Not (table.Columns("FolderID64") Is Nothing) Then
                        table.Columns("FolderID64").ColumnName = "FolderID"
                    End If
                    If Not (table.Columns("EDescription") Is Nothing) Then
                        table.Columns("EDescription").ColumnName = "Summary"
                    End If
                    If Not (table.Columns("DocTitle") Is Nothing) Then
                        table.Columns("DocTitle").ColumnName = "Title"
                    End If
                    If Not (table.Columns("DocLastAuthor") Is Nothing) Then
                        table.Columns("DocLastAuthor").ColumnName = "LastAuthor"
                    End If
                    If Not (table.Columns("FileName") Is Nothing) Then
                        table.Columns("FileName").ColumnName = "FileImage"
                    End If
                    If Not (table.Columns("CMSSize") Is Nothing) Then
                        table.Columns("CMSSize").ColumnName = "Size"
                    End If
                    If Not (table.Columns("TaxCategory") Is Nothing) Then
                        table.Columns("TaxCategory").ColumnName = "Category"
                    End If
                    If Not (table.Columns("Path") Is Nothing) Then
                        table.Columns("Path").ColumnName = "FilePath"
                    End If
                    If Not (table.Columns("DocKeywords") Is Nothing) Then
                        table.Columns("DocKeywords").ColumnName = "Tags"

                    End If

                End If

            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' This function is used to convert the query result (chtml response) into SearchResponseData
    ''' </summary>
    ''' <param name="table"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function MakeCategorySearchResponseData(ByVal table As DataTable, ByVal searchCat As String) As String()
        ' Collects the distinct category strings found in TaxCategory, optionally only those
        ' containing searchCat, and returns them sorted.
        Dim _SearchResponseDataList As New List(Of String)
        Dim terms As String = "#eksep#"
        Dim _expandItems As String() = New String() {terms}
        Dim catFound As Boolean = True
        'add each category found. do not return duplicates.
        If Not (IsNothing(table)) Then
            If table.Rows.Count > 0 Then
                For i As Integer = 0 To table.Rows.Count - 1
                    If Not (Convert.IsDBNull(table.Rows(i)("TaxCategory"))) Then
                        ' A cell may hold several categories joined by the "#eksep#" marker. Empty
                        ' pieces are removed by the split.
                        Dim tmpCat() As String = CStr(table.Rows(i)("TaxCategory")).Split(_expandItems, StringSplitOptions.RemoveEmptyEntries)
                        For Each Str As String In tmpCat
                            ' Blank pieces and a literal "><" piece are ignored.
                            If Str.Trim <> "" And Str.Trim <> "><" Then
                                Str = Str.Replace("#eksep#", "")
                                'if a search catgory has been specified then only display categories containing the value
                                If searchCat <> "" Then
                                    ' The filter is a case-sensitive substring test. An empty
                                    ' searchCat keeps catFound True for every piece.
                                    If Str.IndexOf(searchCat) >= 0 Then
                                        catFound = True
                                    Else
                                        catFound = False
                                    End If
                                End If
                                If catFound = True Then
                                    Dim position As Integer
                                    ' The list is kept sorted by inserting at the position
                                    ' BinarySearch reports. A negative result is the bitwise
                                    ' complement of the insertion point, and Xor -1 recovers it.
                                    ' Example: with ["Apple","Pear"], "Mango" returns -2, which
                                    ' gives index 1. An exact match returns a non-negative index,
                                    ' so duplicates are not added.
                                    position = _SearchResponseDataList.BinarySearch(Str)
                                    If position < 0 Then
                                        position = position Xor -1
                                        _SearchResponseDataList.Insert(position, Str)
                                    End If
                                End If
                            End If

                        Next
                    End If
                Next

            End If
        End If

        Return _SearchResponseDataList.ToArray()
    End Function

    ''' <summary>
    ''' Converts provider rows into MapResponseData, computes each row's distance from the
    ''' requester's position, sorts with MapResponseComparer, and returns the page described by
    ''' index and count.
    ''' </summary>
    Private Function MakeMapSearchResponseData(ByVal table As DataTable, ByVal index As Integer, ByVal count As Integer, ByVal searchReqData As SearchData.MapRequestData) As SearchData.MapResponseData()
        Dim _SearchResponseDataList As New List(Of SearchData.MapResponseData)
        Dim strPrefix As String = ""
        Dim eMapResponse As SearchData.MapResponseData
        Dim _highlightTerm As Boolean = RequestInformationRef.HighLightTerm

        Dim contentId As Long
        Dim folderId As Long
        Dim contentLanguage As Int32
        Dim contentType As Integer
        Dim urlMatch As String = ""
        Dim urlSeparator As String = ""
        ' Highlight suffixes are built from the map request's search text, with the same quote
        ' collapsing and encoding as the other converters.
        If _highlightTerm Then
            urlMatch = "&terms=" & System.Web.HttpUtility.UrlEncode(searchReqData.SearchText.Replace("''", "'"))
            urlSeparator = "?terms=" & System.Web.HttpUtility.UrlEncode(searchReqData.SearchText.Replace("''", "'"))
        End If
        If Not (IsNothing(table)) Then
            If table.Rows.Count > 0 Then

                For rowIndex As Integer = 0 To table.Rows.Count - 1
                    ' Rows with a null QuickLink are skipped; all other rows produce one entry.
                    If Not (Convert.IsDBNull(table.Rows(rowIndex)("QuickLink"))) Then
                        eMapResponse = New SearchData.MapResponseData
                        contentId = 0
                        folderId = 0
                        contentType = 0
                        contentLanguage = 0

                        If Not (Convert.IsDBNull(table.Rows(rowIndex)("ContentID64"))) Then
                            Long.TryParse(table.Rows(rowIndex)("ContentID64").ToString(), contentId)

                        End If
                        If Not (Convert.IsDBNull(table.Rows(rowIndex)("FolderID64"))) Then
                            Long.TryParse(table.Rows(rowIndex)("FolderID64").ToString(), folderId)

                        End If


                        If Not (Convert.IsDBNull(table.Rows(rowIndex)("ContentLanguage"))) Then
                            Int32.TryParse(table.Rows(rowIndex)("ContentLanguage"), contentLanguage)
                        End If


                        If Not (Convert.IsDBNull(table.Rows(rowIndex)("ContentType"))) Then
                            Int32.TryParse(table.Rows(rowIndex)("ContentType"), contentType)
                        End If

                        ' Ids, type and language are always assigned; unparsable or null columns
                        ' leave them at 0.
                        eMapResponse.ContentID = contentId
                        eMapResponse.FolderID = folderId
                        eMapResponse.ContentType = contentType
                        eMapResponse.ContentLanguage = contentLanguage


                        If Not (Convert.IsDBNull(table.Rows(rowIndex)("MapLatitude"))) Then
                            eMapResponse.Latitude = table.Rows(rowIndex)("MapLatitude")
                        End If
                        If Not (Convert.IsDBNull(table.Rows(rowIndex)("MapLongitude"))) Then
                            eMapResponse.Longitude = table.Rows(rowIndex)("MapLongitude")
                        End If
                        ' The same decode and leading-"summary" removal as Summary in
                        ' MakeSearchResponseData, except that a Nothing result from HtmlDecode is
                        ' not guarded here.
                        If Not (Convert.IsDBNull(table.Rows(rowIndex)("EDescription"))) Then
                            eMapResponse.Summary = HttpUtility.HtmlDecode(table.Rows(rowIndex)("EDescription"))
                            If eMapResponse.Summary.Length > 0 Then
                                If eMapResponse.Summary.Trim.ToLower.StartsWith("summary") Then
                                    eMapResponse.Summary = eMapResponse.Summary.Remove(eMapResponse.Summary.ToLower().IndexOf("summary"), 7)
                                End If
                            End If
                        End If
                        eMapResponse.Title = table.Rows(rowIndex)("DocTitle")

                        If Not (Convert.IsDBNull(table.Rows(rowIndex)("MapAddress"))) Then
                            eMapResponse.Address = table.Rows(rowIndex)("MapAddress")

                        End If

                        ' The category separator is simply deleted, so several categories are run
                        ' together into one string.
                        If Not (Convert.IsDBNull(table.Rows(rowIndex)("TaxCategory"))) Then
                            eMapResponse.MapCategories = table.Rows(rowIndex)("TaxCategory").ToString()
                            eMapResponse.MapCategories = eMapResponse.MapCategories.Replace("#eksep#", "")
                        End If
                        If Not (Convert.IsDBNull(table.Rows(rowIndex)("EDescription"))) Then
                            eMapResponse.Description = table.Rows(rowIndex)("EDescription")
                        End If

                        ' Latitude and longitude that were null in the row keep the default 0, so
                        ' such rows are measured from latitude 0, longitude 0.
                        eMapResponse.Distance = Distance(searchReqData.CurrentLatitude, searchReqData.CurrentLongitude, eMapResponse.Latitude, eMapResponse.Longitude)

                        ' The map content-type list differs from the one used in the other
                        ' converters (105 is included; 104, 1111 and 2222 are not). Terms are
                        ' appended whatever the search text is, using ? or & as in the other
                        ' converters.
                        If contentType = 1 OrElse contentType = 2 OrElse contentType = 105 OrElse contentType = 3 OrElse contentType = 4 OrElse contentType = 3333 Then

                            If Convert.IsDBNull(table.Rows(rowIndex)("QuickLink")) Then
                                eMapResponse.Quicklink = Me.AppPath & "linkit.aspx?LinkIdentifier=" & strPrefix & "&ItemID=" & contentId & "&FolderID=" & folderId & urlMatch
                            Else
                                eMapResponse.Quicklink = table.Rows(rowIndex)("QuickLink")
                                If (eMapResponse.Quicklink.IndexOf("?") = -1) Then
                                    eMapResponse.Quicklink = eMapResponse.Quicklink & urlSeparator
                                Else
                                    eMapResponse.Quicklink = eMapResponse.Quicklink & urlMatch

                                End If
                            End If

                        ElseIf Not (Convert.IsDBNull(table.Rows(rowIndex)("QuickLink"))) Then
                            eMapResponse.Quicklink = table.Rows(rowIndex)("QuickLink")
                        End If


                        If Not (Convert.IsDBNull(table.Rows(rowIndex)("MapDate"))) Then
                            eMapResponse.MapTime = table.Rows(rowIndex)("MapDate")
                        End If
                        _SearchResponseDataList.Add(eMapResponse)

                    End If
                Next

                ' Ordering comes from MapResponseComparer.
                Dim mapComp As New MapResponseComparer()
                _SearchResponseDataList.Sort(mapComp)
            End If
        End If

        ' Paging happens in memory. With fewer results than count, all of them are returned
        ' whatever index is. Otherwise a full page is taken when it fits, else the remainder.
        ' Example: 25 results, index 20, count 10 returns items 20–24. An index past the end makes
        ' GetRange throw.
        If _SearchResponseDataList.Count > 0 Then
            If (_SearchResponseDataList.Count < count) Then
                Return _SearchResponseDataList.ToArray()
            Else
                If ((index + count) <= _SearchResponseDataList.Count) Then
                    Return _SearchResponseDataList.GetRange(index, count).ToArray()
                Else
                    Return _SearchResponseDataList.GetRange(index, _SearchResponseDataList.Count - index).ToArray()
                End If
            End If
        End If
        Return _SearchResponseDataList.ToArray()

    End Function
    ''' <summary>
    ''' In-place map counterpart of MakePrivateDataTable. It adds a Distance column, decodes
    ''' descriptions, strips category separators, rebuilds links and renames columns to the
    ''' MapResponseData field names. The private table is neither sorted nor paged here.
    ''' </summary>
    Private Sub MakeMapPrivateDataTable(ByRef table As DataTable, ByVal index As Integer, ByVal count As Integer, ByVal searchReqData As SearchData.MapRequestData)


        Dim strPrefix As String = ""
        Dim _highlightTerm As Boolean = RequestInformationRef.HighLightTerm

        Dim contentId As Long
        Dim folderId As Long
        Dim quickLink As String
        Dim mapLatitude As Double
        Dim mapLongitude As Double
        Dim _i As Long
        Dim contentType As Integer
        Dim urlMatch As String = ""
        Dim urlSeparator As String = ""
        If _highlightTerm Then
            urlMatch = "&terms=" & System.Web.HttpUtility.UrlEncode(searchReqData.SearchText.Replace("''", "'"))
            urlSeparator = "?terms=" & System.Web.HttpUtility.UrlEncode(searchReqData.SearchText.Replace("''", "'"))
        End If
        If Not (IsNothing(table)) Then
            If table.Rows.Count > 0 Then
                ' The new Distance column is typed Double so it holds the computed kilometre value
                ' for each processed row.
                Dim dvColumn As New DataColumn("Distance")
                dvColumn.DataType = System.Type.GetType("System.Double")
                table.Columns.Add(dvColumn)
                For rowIndex As Integer = 0 To table.Rows.Count - 1
                    If Not (Convert.IsDBNull(table.Rows(rowIndex)("QuickLink"))) Then


                        If Not (Convert.IsDBNull(table.Rows(rowIndex)("ContentID64"))) Then
                            Long.TryParse(table.Rows(rowIndex)("ContentID64").ToString(), contentId)

                        End If
                        If Not (Convert.IsDBNull(table.Rows(rowIndex)("FolderID64"))) Then
                            Long.TryParse(table.Rows(rowIndex)("FolderID64").ToString(), folderId)

                        End If

                        contentType = 0
                        If Not (Convert.IsDBNull(table.Rows(rowIndex)("ContentType"))) Then
                            Int32.TryParse(table.Rows(rowIndex)("ContentType").ToString(), contentType)
                        End If

                        'EDescription
                        If Not (Convert.IsDBNull(table.Rows(rowIndex)("EDescription"))) Then
                        table.Rows(rowIndex)("EDescription") = HttpUtility.HtmlDecode(table.Rows(rowIndex)("EDescription"))
                        If Not (table.Rows(rowIndex)("EDescription") Is Nothing) AndAlso (table.Rows(rowIndex)("EDescription").Length > 0) AndAlso (table.Rows(rowIndex)("EDescription").Trim.ToLower.StartsWith("summary")) Then
                            _i = table.Rows(rowIndex)("EDescription").ToLower.IndexOf("summary")
                            table.Rows(rowIndex)("EDescription") = table.Rows(rowIndex)("EDescription").Remove(_i, 7)
                        End If
                        End If



                        'TaxCategory

                        table.Rows(rowIndex)("TaxCategory") = table.Rows(rowIndex)("TaxCategory").ToString().Replace("#eksep#", "")

                        ' Coordinates default to 0.0 when null or unparsable, and Distance is then
                        ' measured to latitude 0, longitude 0.
                        mapLongitude = 0.0
                        If Not (Convert.IsDBNull(table.Rows(rowIndex)("MapLongitude"))) Then
                            Double.TryParse(table.Rows(rowIndex)("MapLongitude"), mapLongitude)

                        End If
                        mapLatitude = 0.0
                        If Not (Convert.IsDBNull(table.Rows(rowIndex)("MapLatitude"))) Then
                            Double.TryParse(table.Rows(rowIndex)("MapLatitude"), mapLatitude)

                        End If
                        ' The distance is computed from the requester's position, as in
                        ' MakeMapSearchResponseData.
                        table.Rows(rowIndex)("Distance") = Distance(searchReqData.CurrentLatitude, searchReqData.CurrentLongitude, mapLatitude, mapLongitude)
                        quickLink = ""
                        ' Same content-type list and term appending as MakeMapSearchResponseData;
                        ' the rebuilt link is written back into the row.
                        If contentType = 1 OrElse contentType = 2 OrElse contentType = 105 OrElse contentType = 3 OrElse contentType = 4 OrElse contentType = 3333 Then

                            If Convert.IsDBNull(table.Rows(rowIndex)("QuickLink")) Then
                                quickLink = Me.AppPath & "linkit.aspx?LinkIdentifier=" & strPrefix & "&ItemID=" & contentId & "&FolderID=" & folderId & urlMatch
                            Else
                                quickLink = table.Rows(rowIndex)("QuickLink")
                                If (quickLink.IndexOf("?") = -1) Then
                                    quickLink = quickLink & urlSeparator

                                Else
                                    quickLink = quickLink & urlMatch
                                End If
                            End If

                        ElseIf Not (Convert.IsDBNull(table.Rows(rowIndex)("QuickLink"))) Then
                            quickLink = table.Rows(rowIndex)("QuickLink")
                        End If


                        table.Rows(rowIndex)("QuickLink") = quickLink


                    End If

                Next
                ' The renames follow the loop, which still uses the provider's column names, and
                ' each is skipped when the column is missing.
                If Not (table.Columns("ContentID64") Is Nothing) Then
                    table.Columns("ContentID64").ColumnName = "ContentID"
                End If
                If Not (table.Columns("FolderID64") Is Nothing) Then
                    table.Columns("FolderID64").ColumnName = "FolderID"
                End If
                If Not (table.Columns("MapLatitude") Is Nothing) Then
                    table.Columns("MapLatitude").ColumnName = "Latitude"
                End If
                If Not (table.Columns("MapLongitude") Is Nothing) Then
                    table.Columns("MapLongitude").ColumnName = "Longitude"
                End If
                If Not (table.Columns("EDescription") Is Nothing) Then
                    table.Columns("EDescription").ColumnName = "Summary"
                End If
                If Not (table.Columns("DocTitle") Is Nothing) Then
                    table.Columns("DocTitle").ColumnName = "Title"
                End If
                If Not (table.Columns("MapAddress") Is Nothing) Then
                    table.Columns("MapAddress").ColumnName = "Address"
                End If

                If Not (table.Columns("MapDate") Is Nothing) Then
                    table.Columns("MapDate").ColumnName = "MapTime"
                End If

                If Not (table.Columns("TaxCategory") Is Nothing) Then
                    table.Columns("TaxCategory").ColumnName = "MapCategories"
                End If
                If Not (table.Columns("DocKeywords") Is Nothing) Then
                    table.Columns("DocKeywords").ColumnName = "Tags"

                End If


            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns an icon URL under AppPath's images/application folder for the extension of the given
    ''' path. Example: "report.PDF" yields the adobe-pdf.gif path because the extension is
    ''' lower-cased first.
    ''' </summary>
    Private Function GetImageForFile(ByVal p As String) As String
        Dim result, folder As String
        folder = Me.AppPath() & "images/application/"
        Dim filePath As String = p
        ' The extension comes from GetExtensionForFileName, which looks through a trailing .txt.
        Dim ext As String = GetExtensionForFileName(filePath).ToLower

        Select Case ext

            Case ".doc", ".dot"
                result = folder & "ms-word.gif"

            Case ".xla", ".xlc", ".xlm", ".xls", ".xlt", ".xlw"
                result = folder & "ms-excel.gif"

            Case ".ppt", ".pot", ".pps"
                result = folder & "ms-powerpoint.gif"

            Case ".mpp"
                result = folder & "ms-project.gif"

            Case ".pub"
                result = folder & "ms-publisher.gif"

            Case ".vsd"
                result = folder & "ms-visio.gif"

            Case ".mdb"
                result = folder & "ms-access.gif"

            Case ".odt", ".ott"
                result = folder & "ooo-writer-doc.gif"

            Case ".oth"
                result = folder & "ooo-web-doc.gif"

            Case ".odm"
                result = folder & "ooo-master-doc.gif"

            Case ".odg", ".otg"
                result = folder & "ooo-image-doc.gif"

            Case ".odp", ".otp"
                result = folder & "ooo-impress-doc.gif"

            Case ".ods", ".ots"
                result = folder & "ooo-calc-doc.gif"

            Case ".odc"
                result = folder & "ooo-chart-doc.gif"

            Case ".odf"
                result = folder & "ooo-math-doc.gif"

            Case ".odb"
                result = folder & "ooo-empty-doc.gif"

            Case ".odi"
                result = folder & "ooo-draw-doc.gif"

            Case ".pdf"
                result = folder & "adobe-pdf.gif"

            Case ".txt"
                result = folder & "ms-notepad.gif"

            Case ".htm", ".html", ".htt", ".mhtml"
                result = folder & "HTML.gif"

            Case ".bmp", ".gif", ".svg", ".jpg", ".jpeg", ".pbm", ".cmx", ".ico", ".cod", ".ief", ".jfif", ".jpe", ".pgm", ".pnm", ".ppm", ".png", ".ras", ".rgb", ".tif", ".tiff", ".xpm", ".xbm", ".xwd"
                result = folder & "Image.gif"

            Case ".gz", ".zip"
                result = folder & "WinZip.gif"

            Case ".swf"
                result = folder & "SWF.gif"

            Case ".avi", ".wmv", ".mov", ".mpa", ".mpe", ".mpeg", ".mpg", ".mpv2", ".wm", ".wvx", ".wmx", ".wmz", ".wmd", ".wax"
                result = folder & "icon_video.GIF"

            Case ".qt"
                result = folder & "qt_icon.gif"

            Case ".au", ".snd", ".mid", ".mp3", ".aif", ".aifc", ".aiff", ".wav", ".mp2", ".asf", ".mp4", ".m3u", ".asx", ".lsf", ".lsx"
                result = folder & "icon_audio.GIF"

            Case ".rmi", ".ra", ".ram"
                result = folder & "rp_icon.gif"

            Case ".asr"
                result = folder & "ms-notepad.gif"

            ' Unknown or empty extensions share the notepad icon with .txt and .asr.
            Case Else
                result = folder & "ms-notepad.gif"
        End Select
        Return (result)
    End Function

    ''' <summary>
    ''' Returns the extension, treating a trailing ".txt" as a wrapper. Example: "deck.ppt.txt"
    ''' gives ".ppt", while "notes.txt" gives "" after stripping and so falls back to ".txt". The
    ''' suffix test is case-sensitive, and Replace removes every ".txt" in the name, not only the
    ''' last one.
    ''' </summary>
    Private Function GetExtensionForFileName(ByVal fileName As String) As String
        Dim extension As String
        If fileName.EndsWith(".txt") Then
            fileName = fileName.Replace(".txt", "")
            extension = Path.GetExtension(fileName)
            If extension <> "" Then
                Return extension
            Else
                Return ".txt"
            End If
        Else
            Return Path.GetExtension(fileName)
        End If
    End Function

    ''' <summary>
    ''' Request-object form of Search. It overwrites the request's UserId with the current user
    ''' before the provider call, so a caller cannot search as another user through this field.
    ''' </summary>
    Public Function Search(ByVal searchReqData As SearchData.SearchRequestData, ByVal context As HttpContext, ByRef resultCount As Integer, ByRef suggestedResultTable As DataTable) As SearchData.SearchResponseData()
        Try
            searchReqData.UserId = RequestInformationRef.UserId
            Dim t As DataTable = Manager.Provider.Search(searchReqData, context, resultCount, suggestedResultTable)
            Return MakeSearchResponseData(t, searchReqData.SearchText)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Same flow with a private-results table, which is rewritten in place by MakePrivateDataTable
    ''' when it has rows.
    ''' </summary>
    Public Function Search(ByVal searchReqData As SearchData.SearchRequestData, ByVal context As HttpContext, ByRef resultCount As Integer, ByRef suggestedResultTable As DataTable, ByRef privateResultTable As DataTable) As SearchData.SearchResponseData()
        Try
            searchReqData.UserId = RequestInformationRef.UserId
            Dim t As DataTable = Manager.Provider.Search(searchReqData, context, resultCount, suggestedResultTable, privateResultTable)
            'This is the new code to parse in private data table


            If (Not privateResultTable Is Nothing) AndAlso privateResultTable.Rows.Count > 0 Then
                MakePrivateDataTable(privateResultTable, searchReqData.SearchText)

            End If

            Return Me.MakeSearchResponseData(t, searchReqData.SearchText)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' No suggestion table is requested; otherwise identical to the overloads above.
    ''' </summary>
    Public Function Search(ByVal searchReqData As SearchData.SearchRequestData, ByVal context As HttpContext, ByRef resultCount As Integer) As SearchData.SearchResponseData()
        Try
            searchReqData.UserId = RequestInformationRef.UserId
            Dim t As DataTable = Manager.Provider.Search(searchReqData, context, resultCount, Nothing)
            Return MakeSearchResponseData(t, searchReqData.SearchText)

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns raw provider rows in a DataSet named "Search" instead of converted objects. It
    ''' forces folder 0 with recursion on and builds an MSIndexDialectQuery whose column list is
    ''' searchParams and whose page comes from the request.
    ''' </summary>
    Public Function SearchTable(ByVal searchReqData As SearchData.SearchRequestData, ByVal searchParams As String, ByVal context As HttpContext, ByRef resultCount As Integer, ByRef suggestedResultTable As DataTable) As DataSet
        Try
            searchReqData.UserId = RequestInformationRef.UserId
            searchReqData.FolderID = 0
            ' This overload always replaces the request language with the current content
            ' language, unlike the two overloads below.
            searchReqData.LanguageID = RequestInformationRef.ContentLanguage
            searchReqData.Recursive = True
            Dim query As New MSIndexDialectQuery(searchReqData)

            query.Columns = searchParams
            query.LanguageID = RequestInformationRef.ContentLanguage
            query.CurrentPage = searchReqData.CurrentPage
            Dim result As DataTable = Manager.Provider.Search(searchReqData, query, context, resultCount, suggestedResultTable)
            ' A null provider result still yields a DataSet, just with no tables.
            Dim tables As New DataSet("Search")
            If Not (result Is Nothing) Then
                tables.Tables.Add(result)
            End If
            Return tables
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same as above plus a private-results table passed through ByRef. That table is returned as
    ''' the provider left it, without MakePrivateDataTable.
    ''' </summary>
    Public Function SearchTable(ByVal searchReqData As SearchData.SearchRequestData, ByVal searchParams As String, ByVal context As HttpContext, ByRef resultCount As Integer, ByRef suggestedResultTable As DataTable, ByRef privateResultTable As DataTable) As DataSet
        Try
            searchReqData.UserId = RequestInformationRef.UserId
            searchReqData.FolderID = 0
            ' The request language is replaced only when it is not positive, so an explicit
            ' language id is honoured.
            If (searchReqData.LanguageID <= 0) Then
                searchReqData.LanguageID = RequestInformationRef.ContentLanguage
            End If
            searchReqData.Recursive = True
            Dim query As New MSIndexDialectQuery(searchReqData)

            query.Columns = searchParams
            ' This runs after the substitution above, so it sets the query language only when the
            ' current content language is itself not positive; otherwise the query keeps the
            ' language its constructor set.
            If (searchReqData.LanguageID <= 0) Then
                query.LanguageID = RequestInformationRef.ContentLanguage
            End If
            query.CurrentPage = searchReqData.CurrentPage
            Dim result As DataTable = Manager.Provider.Search(searchReqData, query, context, resultCount, suggestedResultTable, privateResultTable)

            Dim tables As New DataSet("Search")
            If Not (result Is Nothing) Then
                tables.Tables.Add(result)
            End If
            Return tables
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Three-argument version of SearchTable with no suggestion table; the language rules match the
    ''' overload above.
    ''' </summary>
    Public Function SearchTable(ByVal searchReqData As SearchData.SearchRequestData, ByVal searchParams As String, ByVal context As HttpContext, ByRef resultCount As Integer) As DataSet
        Try
            searchReqData.UserId = RequestInformationRef.UserId
            searchReqData.FolderID = 0
            If (searchReqData.LanguageID <= 0) Then
                searchReqData.LanguageID = RequestInformationRef.ContentLanguage
            End If
            searchReqData.Recursive = True
            Dim query As New MSIndexDialectQuery(searchReqData)

            query.Columns = searchParams
            If (searchReqData.LanguageID <= 0) Then
                query.LanguageID = RequestInformationRef.ContentLanguage
            End If
            query.CurrentPage = searchReqData.CurrentPage
            Dim result As DataTable = Manager.Provider.Search(searchReqData, query, context, resultCount, Nothing)
            Dim tables As New DataSet("Search")
            If Not (result Is Nothing) Then
                tables.Tables.Add(result)
            End If
            Return tables
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Map search. Paging is disabled on the request so the provider returns every match, and
    ''' MakeMapSearchResponseData then sorts by its comparer and slices by index and count.
    ''' </summary>
    Public Function Search(ByVal searchReqData As SearchData.MapRequestData, ByVal context As HttpContext, ByVal index As Integer, ByVal count As Integer, ByRef resultCount As Integer, ByRef suggestedResultTable As DataTable) As SearchData.MapResponseData()
        Try
            searchReqData.UserId = RequestInformationRef.UserId
            searchReqData.EnablePaging = False
            Dim t As DataTable = Manager.Provider.Search(searchReqData, context, resultCount, suggestedResultTable)
            If Not (IsNothing(t)) Then
                ' resultCount is overwritten with the full row count of the returned table,
                ' replacing whatever the provider set, so it reports all matches rather than the
                ' page size.
                resultCount = t.Rows.Count

            End If
            Return MakeMapSearchResponseData(t, index, count, searchReqData)

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Same map flow, also normalizing a non-empty private-results table in place before the main
    ''' table is converted.
    ''' </summary>
    Public Function Search(ByVal searchReqData As SearchData.MapRequestData, ByVal context As HttpContext, ByVal index As Integer, ByVal count As Integer, ByRef resultCount As Integer, ByRef suggestedResultTable As DataTable, ByRef privateResultTable As DataTable) As SearchData.MapResponseData()
        Try
            searchReqData.UserId = RequestInformationRef.UserId
            searchReqData.EnablePaging = False
            Dim t As DataTable = Manager.Provider.Search(searchReqData, context, resultCount, suggestedResultTable, privateResultTable)
            If Not (IsNothing(t)) Then
                resultCount = t.Rows.Count

            End If
            ' index and count are passed along, but the private table is neither sorted nor
            ' sliced.
            If (Not privateResultTable Is Nothing) AndAlso privateResultTable.Rows.Count > 0 Then
                MakeMapPrivateDataTable(privateResultTable, index, count, searchReqData)

            End If
            Return MakeMapSearchResponseData(t, index, count, searchReqData)

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Map search without a suggestion table; the counting and paging are the same as above.
    ''' </summary>
    Public Function Search(ByVal searchReqData As SearchData.MapRequestData, ByVal context As HttpContext, ByVal index As Integer, ByVal count As Integer, ByRef resultCount As Integer) As SearchData.MapResponseData()
        Try
            searchReqData.UserId = RequestInformationRef.UserId
            searchReqData.EnablePaging = False
            Dim t As DataTable = Manager.Provider.Search(searchReqData, context, resultCount, Nothing)
            If Not (IsNothing(t)) Then
                resultCount = t.Rows.Count

            End If
            Return MakeMapSearchResponseData(t, index, count, searchReqData)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Category search. It stamps the user id and returns the provider's category list as it is,
    ''' with resultCount set to its length.
    ''' </summary>
    Public Function SearchForCategories(ByVal searchReqData As SearchData.SearchRequestData, ByVal context As HttpContext, ByVal index As Integer, ByVal count As Integer, ByRef resultCount As Integer, ByRef suggestedResultTable As DataTable) As String()
        Try
            searchReqData.UserId = RequestInformationRef.UserId

            Dim catList As String() = Manager.Provider.SearchForCategories(searchReqData, context)
            resultCount = catList.Length
            Return catList
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same category call; the extra ByRef tables are not passed to the provider.
    ''' </summary>
    Public Function SearchForCategories(ByVal searchReqData As SearchData.SearchRequestData, ByVal context As HttpContext, ByVal index As Integer, ByVal count As Integer, ByRef resultCount As Integer, ByRef suggestedResultTable As DataTable, ByRef privateResultTable As DataTable) As String()
        Try
            searchReqData.UserId = RequestInformationRef.UserId

            Dim catList As String() = Manager.Provider.SearchForCategories(searchReqData, context)
            resultCount = catList.Length
            Return catList
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Forwards to the six-argument overload with no suggestion table.
    ''' </summary>
    Public Function SearchForCategories(ByVal searchReqData As SearchData.SearchRequestData, ByVal context As HttpContext, ByVal index As Integer, ByVal count As Integer, ByRef resultCount As Integer) As String()
        Try
            Return SearchForCategories(searchReqData, context, index, count, resultCount, Nothing)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Forwards to the four-argument index-search overload with no suggestion table.
    ''' </summary>
    Public Function Search(ByVal indexSearchReqData As SearchData.IndexSearchRequestData, ByVal context As HttpContext, ByRef resultCount As Integer) As SearchData.SearchResponseData()
        Return Search(indexSearchReqData, context, resultCount, Nothing)
    End Function
    ''' <summary>
    ''' This function is used to convert the query result (chtml response) into SearchResponseData
    ''' </summary>
    ''' <param name="indexSearchReqData"></param>
    ''' <param name="context"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Search(ByVal indexSearchReqData As SearchData.IndexSearchRequestData, ByVal context As HttpContext, ByRef resultCount As Integer, ByRef suggestedResultTable As DataTable) As SearchData.SearchResponseData()
        Try
            ' As with the other request types, the current user id replaces any caller-supplied
            ' one before the provider call.
            indexSearchReqData.UserId = RequestInformationRef.UserId
            Dim t As DataTable = Manager.Provider.Search(indexSearchReqData, context, resultCount, suggestedResultTable)
            Return Me.MakeSearchResponseData(t, indexSearchReqData.SearchText)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    #End Region

    ''' <summary>
    ''' Earth's mean diameter in kilometres. Multiplying it by atan2 gives the same result as twice
    ''' the radius times atan2, which is the usual haversine central-angle factor.
    ''' </summary>
    Public Shared EARTH_DIAMETER As Double = 12756.4
    Public Shared PI As Double = 3.14159265
    ''' <summary>
    ''' Degrees-to-radians factor, about 0.0174533, built from the rounded PI above.
    ''' </summary>
    Public Shared RAD_CONVERT As Double = PI / 180
    
    ' Distance is in Kilometers
    Public Shared Function Distance(lat1 As Double, _
        lon1 As Double, lat2 As Double, _
        lon2 As Double) As Double

        ' Convert degrees to radians
        lat1 *= RAD_CONVERT
        ' Haversine formula for the great-circle distance in km. Only the latitude and longitude
        ' differences and the two latitudes in radians are needed. Example: (0,0) to (0,1) gives
        ' lon ≈ 0.0174533, a = sin²(0.0087266) ≈ 7.615e-5, atan2(√a, √(1−a)) ≈ 0.0087266, and ×
        ' 12756.4 ≈ 111.3 km.
        lat2 *= RAD_CONVERT
        Dim lon As Double = (lon2 - lon1) * RAD_CONVERT
        Dim lat As Double = lat2 - lat1

        ' Partial computation of the Haversine
        Dim a As Double = Math.Pow(Math.Sin(lat / 2.0), 2.0) + Math.Cos(lat1) * Math.Cos(lat2) * Math.Pow(Math.Sin(lon / 2.0), 2.0)

        ' Compute the Haversine
        Return EARTH_DIAMETER * Math.Atan2(Math.Sqrt(a), Math.Sqrt(1.0 - a))
    End Function
End Class
