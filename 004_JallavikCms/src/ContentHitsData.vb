''' <summary>
''' Typed DataSet of the analytics hit buffer (AnalyticsAPI): one table, content_hits_tbl, whose first
''' ten columns are bulk-copied by position into the database table of that name.
''' </summary>
Namespace Global

    <Serializable()>
    Partial Public Class ContentHitsData
        Inherits DataSet

        ''' <summary>
        ''' The only table in this DataSet. The constructor creates it and adds it to Tables, and
        ''' the property returns this same instance, so rows added through either path land in one
        ''' table.
        ''' </summary>
        Private tablecontent_hits_tbl As content_hits_tblDataTable

        ''' <summary>
        ''' The table is built here, so content_hits_tbl is never Nothing after construction. The
        ''' DataSet is named "ContentHitsData".
        ''' </summary>
        Public Sub New()
            MyBase.New("ContentHitsData")
            tablecontent_hits_tbl = New content_hits_tblDataTable()
            Tables.Add(tablecontent_hits_tbl)
        End Sub

        Public ReadOnly Property content_hits_tbl() As content_hits_tblDataTable
            Get
                Return tablecontent_hits_tbl
            End Get
        End Property

        <Serializable()>
        Partial Public Class content_hits_tblDataTable
            Inherits TypedTableBase(Of content_hits_tblRow)

            Public Sub New()
                TableName = "content_hits_tbl"
                ' Order matters here. Because the bulk copy maps by position, moving or inserting
                ' a Columns.Add line changes which database column receives each value. New
                ' columns belong after site_id.
                Columns.Add("content_id", GetType(Long))
                Columns.Add("visitor_id", GetType(String))
                Columns.Add("session_rank", GetType(Integer))
                Columns.Add("referring_url", GetType(String))
                Columns.Add("referring_url_path", GetType(String))
                Columns.Add("url", GetType(String))
                Columns.Add("user_id", GetType(Long))
                Columns.Add("hit_date", GetType(DateTime))
                Columns.Add("language_id", GetType(Integer))
                Columns.Add("site_id", GetType(Long))
            End Sub

            ''' <summary>
            ''' NewRow calls NewRowFromBuilder below, so this cast always succeeds. The row is
            ''' detached: it is not in the table until the caller passes it to Rows.Add.
            ''' </summary>
            Public Function Newcontent_hits_tblRow() As content_hits_tblRow
                Return CType(NewRow(), content_hits_tblRow)
            End Function

            ''' <summary>
            ''' DataTable calls this when it needs an empty table of the same type, as in Clone and
            ''' Copy. The constructor supplies the same ten columns, so copies keep the column
            ''' order.
            ''' </summary>
            Protected Overrides Function CreateInstance() As DataTable
                Return New content_hits_tblDataTable()
            End Function

            ''' <summary>
            ''' This override is what makes every row created by this table a content_hits_tblRow
            ''' instead of a plain DataRow.
            ''' </summary>
            Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
                Return New content_hits_tblRow(builder)
            End Function

            ''' <summary>
            ''' DataTable uses this type when it creates typed row arrays, such as those returned by
            ''' Select.
            ''' </summary>
            Protected Overrides Function GetRowType() As Type
                Return GetType(content_hits_tblRow)
            End Function
        End Class

        Partial Public Class content_hits_tblRow
            Inherits DataRow

            ''' <summary>
            ''' Friend keeps outside code from building rows directly. Rows come only from the
            ''' table's NewRow.
            ''' </summary>
            Friend Sub New(ByVal rb As DataRowBuilder)
                MyBase.New(rb)
            End Sub

            Public Property content_id() As Long
                Get
                    ' A new row starts with DBNull in each column, and CLng of DBNull throws
                    ' InvalidCastException. Each column must therefore be set before its getter is
                    ' read.
                    Return CLng(Me("content_id"))
                End Get
                Set(ByVal value As Long)
                    Me("content_id") = value
                End Set
            End Property

            Public Property visitor_id() As String
                Get
                    ' CStr of DBNull also throws, so an unset string column fails here as well and
                    ' does not return an empty string.
                    Return CStr(Me("visitor_id"))
                End Get
                Set(ByVal value As String)
                    Me("visitor_id") = value
                End Set
            End Property

            Public Property session_rank() As Integer
                Get
                    Return CInt(Me("session_rank"))
                End Get
                Set(ByVal value As Integer)
                    Me("session_rank") = value
                End Set
            End Property

            Public Property referring_url() As String
                Get
                    Return CStr(Me("referring_url"))
                End Get
                Set(ByVal value As String)
                    Me("referring_url") = value
                End Set
            End Property

            Public Property referring_url_path() As String
                Get
                    Return CStr(Me("referring_url_path"))
                End Get
                Set(ByVal value As String)
                    Me("referring_url_path") = value
                End Set
            End Property

            Public Property url() As String
                Get
                    Return CStr(Me("url"))
                End Get
                Set(ByVal value As String)
                    Me("url") = value
                End Set
            End Property

            Public Property user_id() As Long
                Get
                    Return CLng(Me("user_id"))
                End Get
                Set(ByVal value As Long)
                    Me("user_id") = value
                End Set
            End Property

            Public Property hit_date() As DateTime
                Get
                    ' CDate throws on DBNull just like the other getters. hit_date must be
                    ' assigned before it is read.
                    Return CDate(Me("hit_date"))
                End Get
                Set(ByVal value As DateTime)
                    Me("hit_date") = value
                End Set
            End Property

            Public Property language_id() As Integer
                Get
                    Return CInt(Me("language_id"))
                End Get
                Set(ByVal value As Integer)
                    Me("language_id") = value
                End Set
            End Property

            Public Property site_id() As Long
                Get
                    Return CLng(Me("site_id"))
                End Get
                Set(ByVal value As Long)
                    Me("site_id") = value
                End Set
            End Property
        End Class

    End Class

End Namespace
