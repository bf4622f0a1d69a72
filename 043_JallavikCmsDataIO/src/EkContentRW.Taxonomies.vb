Imports System.Data.Common
Imports System.Data.SqlClient
Imports Jallavik.Cms.Common

Partial Public Class EkContentRW

    ''' <summary>
    ''' The taxonomy of request.TaxonomyId with its first page of items, and its categories down
    ''' to request.Depth levels (1: none, 0 or less: all). The walk moves request.TaxonomyId along;
    ''' callers put it back.
    ''' </summary>
    Public Function LoadTaxonomy(ByRef request As TaxonomyRequest) As TaxonomyData
        ' A Nothing result ends this branch: a top-level caller gets Nothing, and a parent level
        ' simply leaves that child out of its categories.
        Dim data As TaxonomyData = ReadTaxonomyWithItems(request)
        ' Depth 1 returns before any category query is made, so data.Taxonomy keeps whatever
        ' ReadTaxonomyWithItems set and no child is loaded.
        If data Is Nothing OrElse request.Depth = 1 Then
            Return data
        End If
        Dim childIds As New List(Of Long)
        ' The child ids are read into a list and this connection is closed before recursing, so no
        ' level holds a connection open while its children load. Only categories in the request's
        ' language are found, in name order.
        Using conn As New SqlConnection(m_RequestInfo.ConnectionString), command As New SqlCommand("SELECT taxonomy_id FROM taxonomy_tbl WHERE taxonomy_parent_id = @taxonomy_id AND taxonomy_language_id = @taxonomy_language_id ORDER BY taxonomy_name", conn)
            command.Parameters.Add("@taxonomy_id", SqlDbType.BigInt).Value = request.TaxonomyId
            command.Parameters.Add("@taxonomy_language_id", SqlDbType.Int).Value = request.TaxonomyLanguage
            conn.Open()
            Using dr As SqlDataReader = command.ExecuteReader()
                While dr.Read()
                    childIds.Add(CLng(dr("taxonomy_id")))
                End While
            End Using
        End Using
        Dim depth As Integer = request.Depth
        Dim children As New List(Of TaxonomyData)
        For Each childId As Long In childIds
            request.TaxonomyId = childId
            ' Depth counts down one level while it is above 1, and a Depth of 0 or less passes
            ' unchanged so the walk runs to the leaves. For example, Depth 3 loads children with 2
            ' and grandchildren with 1, and the grandchildren stop there.
            request.Depth = If(depth > 1, depth - 1, depth)
            Dim child As TaxonomyData = LoadTaxonomy(request)
            If child IsNot Nothing Then children.Add(child)
        Next
        ' Depth is restored for the caller here, but TaxonomyId is left at the last child visited.
        ' That is why callers must put it back themselves.
        request.Depth = depth
        data.Taxonomy = children.ToArray()
        Return data
    End Function

    ''' <summary>Deletes the taxonomy in request.TaxonomyLanguage, with its categories and item links (cms_deletetaxonomy).</summary>
    Public Sub DeleteTaxonomy(ByVal request As TaxonomyRequest)
        Using conn As DbConnection = GetDBConnection()
            Using command As DbCommand = MyBase.GetDBCommand(conn, "cms_deletetaxonomy")
                command.Parameters.Add(SqlDbParameter.SqlCreateParameter("taxonomyid", request.TaxonomyId, DbType.Int64, 8, ParameterDirection.Input))
                command.Parameters.Add(SqlDbParameter.SqlCreateParameter("taxonomylanguageid", request.TaxonomyLanguage, DbType.Int32, 4, ParameterDirection.Input))
                conn.Open()
                command.ExecuteNonQuery()
            End Using
        End Using
    End Sub

End Class
