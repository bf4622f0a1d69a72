Imports System.Data.SqlClient

''' <summary>
''' Helpers of the EkContentRW members that EkContent calls and the first commit lacks: every
''' value goes into the SQL as a parameter, given as name/value pairs.
''' </summary>
Partial Public Class EkContentRW

    ''' <summary>Maps every row of the query.</summary>
    Protected Function ReadList(Of T)(ByVal map As Func(Of IDataRecord, T), ByVal sql As String, ByVal ParamArray parameters() As Object) As List(Of T)
        Dim result As New List(Of T)
        Using conn As New SqlConnection(m_objRI.ConnectionString), command As New SqlCommand(sql, conn)
            command.CommandTimeout = Me.CommandTimeout
            ' Parameters come in name/value pairs, so the loop steps by two. For example, ("@id",
            ' 5, "@lang", Nothing) binds @id=5 and @lang=NULL. A trailing name with no value is
            ' ignored, and an empty array binds nothing.
            For i As Integer = 0 To parameters.Length - 2 Step 2
                ' A Nothing value is sent as DBNull.Value, so it binds as SQL NULL.
                command.Parameters.AddWithValue(CStr(parameters(i)), If(parameters(i + 1), DBNull.Value))
            Next
            ' The connection opens only after all parameters are bound. Both Using blocks dispose
            ' the connection and command even if map throws.
            conn.Open()
            Using dr As SqlDataReader = command.ExecuteReader()
                While dr.Read()
                    ' map receives the live reader once per row, so it must copy out values rather
                    ' than keep the record.
                    result.Add(map(dr))
                End While
            End Using
        End Using
        Return result
    End Function

    ''' <summary>Every row as a Collection keyed by column name.</summary>
    Protected Function ReadRowCollections(ByVal sql As String, ByVal ParamArray parameters() As Object) As Collection
        Return ReadLibraryRows(AddressOf RowToCollection, sql, parameters)
    End Function

    Protected Shared Function RowToCollection(ByVal record As IDataRecord) As Collection
        Dim row As New Collection
        For i As Integer = 0 To record.FieldCount - 1
            ' When a query returns duplicate column names, only the first is kept, since
            ' Collection.Add rejects a repeated key.
            If Not row.Contains(record.GetName(i)) Then
                row.Add(If(record.IsDBNull(i), Nothing, record.GetValue(i)), record.GetName(i))
            End If
        Next
        Return row
    End Function

    Protected Shared Function Num(ByVal record As IDataRecord, ByVal name As String) As Long
        Return EkFunctions.ReadDbLong(record(name))
    End Function

    Protected Shared Function Text(ByVal record As IDataRecord, ByVal name As String) As String
        Return EkFunctions.ReadDbString(record(name))
    End Function

    Protected Shared Function Flag(ByVal record As IDataRecord, ByVal name As String) As Boolean
        Return EkFunctions.ReadDbBool(record(name))
    End Function

    Protected Shared Function DateOf(ByVal record As IDataRecord, ByVal name As String) As Date
        ' A DBNull date comes back as Date.MinValue instead of raising a cast error.
        Return If(IsDBNull(record(name)), Date.MinValue, CDate(record(name)))
    End Function

    Protected Function ScalarLong(ByVal sql As String, ByVal ParamArray parameters() As Object) As Long
        Return EkFunctions.ReadDbLong(ExecLibraryScalar(sql, parameters))
    End Function

End Class
