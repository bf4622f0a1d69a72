Imports System.Data.SqlClient
Imports Jallavik.Cms.Common

''' <summary>The item permissions (permissions_tbl) that name a user, as deleting the user walks them.</summary>
Partial Public Class EkContentRW

    ''' <summary>
    ''' One Collection a permission row of the user: FolderID for a folder's row, ContentID and
    ''' ContentLanguage for a content item's ("" where the row has none).
    ''' </summary>
    Public Function GetUserPermissionsListByID(ByVal UserId As Long) As Collection
        Dim rows As New Collection
        Try
            Using con As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand("SELECT folder_id, content_id, content_language FROM permissions_tbl WHERE user_id = @user_id", con)
                    cmd.Parameters.Add("@user_id", SqlDbType.BigInt).Value = UserId
                    con.Open()
                    Using rdr As SqlDataReader = cmd.ExecuteReader()
                        While rdr.Read()
                            Dim row As New Collection
                            row.Add(If(IsDBNull(rdr("folder_id")), CObj(""), CLng(rdr("folder_id"))), "FolderID")
                            row.Add(If(IsDBNull(rdr("content_id")), CObj(""), CLng(rdr("content_id"))), "ContentID")
                            row.Add(If(IsDBNull(rdr("content_language")), CObj(""), CInt(rdr("content_language"))), "ContentLanguage")
                            rows.Add(row)
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return rows
    End Function

End Class
