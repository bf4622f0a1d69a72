' Runs reporting queries over the content_hits_tbl hit log and records single hits. Each query
' method first calls the inherited SetUpAdapter. It then puts its SQL text and parameters on the
' shared Command, fills a new DataSet through DataAdapter, and disposes DataAdapter in Finally.
' Any exception goes to EkException.ThrowException. InsertSingleRecord does not use the inherited
' adapter: it opens its own connection from the stored request information and calls a stored
' procedure.
Imports Jallavik.Cms.DataIO
Namespace Global.Jallavik.Cms
    Public Class EkAnalyticsRW
        Inherits Jallavik.Cms.DataIO.EkDataAccess
        ''' <summary>
        ''' Kept beside the copy given to the base class, so that InsertSingleRecord can read
        ''' ConnectionString directly.
        ''' </summary>
        Private _requestInfo As Jallavik.Cms.Common.EkRequestInformation

        Public Sub New(ByVal Requestinfo As Jallavik.Cms.Common.EkRequestInformation)
            MyBase.New(Requestinfo)
            Me._requestInfo = Requestinfo
            Jallavik.Cms.Common.EkRequestInformation.ValidateRI(Requestinfo)
        End Sub

        ''' <summary>
        ''' Returns one row with two unnamed columns: distinct visitors first, then total hits. Rows
        ''' are matched on both url and content id, and both date bounds are inclusive. Dates are
        ''' sent as strings of up to 50 characters, so the database compares them against hit_date.
        ''' </summary>
        Public Function QueryPageAnalytics(ByVal minDate As String, _
            ByVal maxDate As String, _
            ByVal url As String, _
            ByVal contentID As Long) As DataSet
            Dim ds As New DataSet
            Dim query As String = String.Concat("SELECT COUNT(DISTINCT visitor_id), COUNT(visitor_id) ", _
                "FROM content_hits_tbl ", _
                "WHERE url = @url ", _
                "AND hit_date >= @minDate ", _
                "AND hit_date <= @maxDate ", _
                "AND content_id = @contentId")
            Try
                SetUpAdapter()
                Command.CommandText = query
                Command.CommandType = CommandType.Text
                Command.Parameters.Add(SqlDbParameter.SqlInParameter("@minDate", minDate, DbType.String, 50))
                Command.Parameters.Add(SqlDbParameter.SqlInParameter("@maxDate", maxDate, DbType.String, 50))
                Command.Parameters.Add(SqlDbParameter.SqlInParameter("@contentId", contentID, DbType.Int64, 8))
                Command.Parameters.Add(SqlDbParameter.SqlInParameter("@url", url, DbType.String, 1024))
                DataAdapter.Fill(ds)

            Catch ex As Exception
                Jallavik.Cms.EkException.ThrowException(ex)
            Finally
                DataAdapter.Dispose()
            End Try
            Return ds
        End Function
        Public Function QueryAnalytics(ByVal minDate As String, _
            ByVal maxDate As String, _
            ByVal lessOrEqual As Boolean, _
            ByVal restrictionType As String, _
            ByVal restriction As String) As DataSet
            Dim ds As New DataSet
            Dim query As String = "SELECT COUNT(visitor_id), COUNT(DISTINCT visitor_id) FROM content_hits_tbl WHERE hit_date >= @minDate"

            query = String.Concat(query, " And hit_date ", If(lessOrEqual, "<=", "<"), " @maxDate")
            If restrictionType = "content" Then
                query &= " AND content_id = @contentId"
            ElseIf restrictionType = "page" Then
                query &= " AND url = @url"
            ElseIf restrictionType = "referring" Then
                query &= " AND referring_url = @url"
            End If
            Try
                SetUpAdapter()
                Command.CommandText = query
                Command.CommandType = CommandType.Text
                Command.Parameters.Add(SqlDbParameter.SqlInParameter("@minDate", minDate, DbType.String, 50))
                Command.Parameters.Add(SqlDbParameter.SqlInParameter("@maxDate", maxDate, DbType.String, 50))
                If restrictionType = "content" Then
                    ' The "content" restriction must parse as a Long, for example "42". A value
                    ' such as "abc" throws a FormatException, which the Catch below passes to
                    ' ThrowException.
                    Command.Parameters.Add(SqlDbParameter.SqlInParameter("@contentId", Long.Parse(restriction), DbType.Int64, 8))
                ElseIf restrictionType = "page" Or restrictionType = "referring" Then
                    Command.Parameters.Add(SqlDbParameter.SqlInParameter("@url", restriction, DbType.String, 1024))
                End If
                DataAdapter.Fill(ds)

            Catch ex As Exception
                Jallavik.Cms.EkException.ThrowException(ex)
            Finally
                DataAdapter.Dispose()
            End Try
            Return ds
        End Function

        ''' <summary>
        ''' Returns one row with four columns, all limited to the same url and inclusive date range:
        ''' HITS counts every hit and VISITORS counts distinct visitors. NEW and RETURNING count
        ''' distinct visitors with visit_type 1 and 2 respectively. pageID is compared with the url
        ''' column. A visitor with hits of both types is counted in both NEW and RETURNING.
        ''' </summary>
        Public Function QueryGetAnalyticsInfo(ByVal minDate As String, ByVal maxDate As String, ByVal pageID As String) As DataSet
            Dim ds As New DataSet

            Try
                SetUpAdapter()
                Command.CommandText = "SELECT COUNT(visitor_id) AS HITS, " & "COUNT(DISTINCT visitor_id) AS VISITORS, " & "(SELECT COUNT(DISTINCT visitor_id) FROM content_hits_tbl WHERE visit_type = 1 AND url = @pageID AND hit_date >= @minDate AND hit_date <= @maxDate) AS NEW, " & "(SELECT COUNT(DISTINCT visitor_id) FROM content_hits_tbl WHERE visit_type = 2 AND url = @pageID AND hit_date >= @minDate AND hit_date <= @maxDate) AS RETURNING " & "FROM content_hits_tbl " & "WHERE hit_date >= @minDate " & "AND hit_date <= @maxDate " & "AND url = @pageID"
                Command.Parameters.Add(SqlDbParameter.SqlInParameter("@pageID", pageID, DbType.String, 1024))
                Command.Parameters.Add(SqlDbParameter.SqlInParameter("@minDate", minDate, DbType.String, 50))
                Command.Parameters.Add(SqlDbParameter.SqlInParameter("@maxDate", maxDate, DbType.String, 50))
                Command.CommandType = CommandType.Text
                DataAdapter.Fill(ds)
            Catch e As Exception
                Jallavik.Cms.EkException.ThrowException(e)
            Finally
                DataAdapter.Dispose()
            End Try
            Return (ds)
        End Function

        ''' <summary>
        ''' Returns one row per content item hit on the url within the range: its title, Visits
        ''' (distinct visitors) and Views (hit count), sorted by Visits from highest to lowest. The
        ''' language test sits in WHERE, so only hits whose content_id joins a content row in langID
        ''' are counted.
        ''' </summary>
        Public Function QueryGetAnalyticsInfoForLanguage(ByVal minDate As String, ByVal maxDate As String, ByVal pageID As String, ByVal langID As String) As DataSet
            Dim ds As New DataSet

            Try
                SetUpAdapter()
                Command.CommandText = "SELECT content.content_title as content_title, COUNT(DISTINCT content_hits_tbl.visitor_id) as Visits, COUNT(content_hits_tbl.content_id) as Views, content_hits_tbl.content_id as content_id FROM content_hits_tbl LEFT JOIN content ON content.content_id = content_hits_tbl.content_id WHERE content.content_language = @langID  AND hit_date >= @minDate AND hit_date <= @maxDate AND url=@pageID GROUP BY content_hits_tbl.content_id, content.content_title ORDER BY Visits DESC"
                Command.Parameters.Add(SqlDbParameter.SqlInParameter("@pageID", pageID, DbType.String, 1024))
                Command.Parameters.Add(SqlDbParameter.SqlInParameter("@langID", langID, DbType.String, 4))
                Command.Parameters.Add(SqlDbParameter.SqlInParameter("@minDate", minDate, DbType.String, 50))
                Command.Parameters.Add(SqlDbParameter.SqlInParameter("@maxDate", maxDate, DbType.String, 50))
                Command.CommandType = CommandType.Text
                DataAdapter.Fill(ds)
            Catch e As Exception
                Jallavik.Cms.EkException.ThrowException(e)
            Finally
                DataAdapter.Dispose()
            End Try
            Return (ds)
        End Function

        Public Sub WriteDataSet(ByVal data As DataSet)
            SetUpAdapter()
        End Sub

        ''' <summary>
        ''' Stores one hit through the cms_add_content_hits_tbl stored procedure on a connection of
        ''' its own. The connection opens only after every parameter is set, and the Using blocks
        ''' close it even if execution throws. The three strings pass through GetDbString with -1
        ''' and True before binding. visit_type is sent as TinyInt; QueryGetAnalyticsInfo reports 1
        ''' as NEW and 2 as RETURNING.
        ''' </summary>
        Public Sub InsertSingleRecord(ByVal content_id As Long, ByVal user_id As Long, ByVal visitor_id As String, ByVal referring_url As String, ByVal url As String, ByVal visit_type As Integer)
            Try
                Using mySqlConnection As New SqlClient.SqlConnection(_requestInfo.ConnectionString)
                    Using insertCmd As New SqlClient.SqlCommand("cms_add_content_hits_tbl", mySqlConnection)
                        insertCmd.CommandType = CommandType.StoredProcedure
                        insertCmd.Parameters.Clear()
                        insertCmd.Parameters.Add("@content_id", SqlDbType.BigInt).Value = content_id
                        insertCmd.Parameters.Add("@user_id", SqlDbType.BigInt).Value = user_id
                        insertCmd.Parameters.Add("@visitor_id", SqlDbType.NVarChar, 50).Value = Common.EkFunctions.GetDbString(visitor_id, -1, True)
                        insertCmd.Parameters.Add("@referring_url", SqlDbType.NVarChar, 1024).Value = Common.EkFunctions.GetDbString(referring_url, -1, True)
                        insertCmd.Parameters.Add("@url", SqlDbType.NVarChar, 1024).Value = Common.EkFunctions.GetDbString(url, -1, True)
                        insertCmd.Parameters.Add("@visit_type", SqlDbType.TinyInt).Value = visit_type
                        mySqlConnection.Open()
                        insertCmd.ExecuteNonQuery()
                    End Using
                End Using
            Catch e As Exception
                Jallavik.Cms.EkException.ThrowException(e)
            End Try
        End Sub

    End Class
End Namespace
