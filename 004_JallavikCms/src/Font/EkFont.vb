Imports System.Data.SqlClient
Imports Jallavik.Cms.Common

Namespace Font

    ''' <summary>
    ''' The fonts the editors offer, kept in the site database's font_tbl (font_id, font_face).
    ''' Each font is a Collection keyed "FontID" and "FontFace", as ContentAPI and CommonApi read it.
    ''' </summary>
    Public Class EkFont

        Private m_RequestInfo As EkRequestInformation

        Public Sub New(ByVal requestInfo As EkRequestInformation)
            m_RequestInfo = requestInfo
        End Sub

        ''' <summary>All fonts, by face; an empty Collection when there are none.</summary>
        Public Function GetAllFontsv2_0() As Collection
            Dim fonts As New Collection
            Using cn As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand("SELECT font_id, font_face FROM font_tbl ORDER BY font_face", cn)
                    cn.Open()
                    Using dr As SqlDataReader = cmd.ExecuteReader()
                        While dr.Read()
                            fonts.Add(FontFromRow(dr))
                        End While
                    End Using
                End Using
            End Using
            Return fonts
        End Function

        ''' <summary>The font of that id; an empty Collection when there is none.</summary>
        Public Function GetFontByIDv2_0(ByVal id As Long) As Collection
            Using cn As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand("SELECT font_id, font_face FROM font_tbl WHERE font_id = @font_id", cn)
                    cmd.Parameters.Add("@font_id", SqlDbType.BigInt).Value = id
                    cn.Open()
                    Using dr As SqlDataReader = cmd.ExecuteReader()
                        ' Returning from inside the Using blocks still disposes the reader,
                        ' command and connection, and only the first matching row is read.
                        If dr.Read() Then Return FontFromRow(dr)
                    End Using
                End Using
            End Using
            ' Reached when no row matched, so callers test Count rather than Nothing.
            Return New Collection
        End Function

        Public Sub AddFontv2_0(ByVal data As Collection)
            ' font_id is not supplied here. Without a "FontFace" item, @font_face is never
            ' declared and the insert fails.
            Execute("INSERT INTO font_tbl (font_face) VALUES (@font_face)", data, False)
        End Sub

        Public Sub UpdateFontv2_0(ByVal data As Collection)
            Execute("UPDATE font_tbl SET font_face = @font_face WHERE font_id = @font_id", data, True)
        End Sub

        Public Sub DeleteFontv2_0(ByVal data As Collection)
            ' A missing "FontFace" does no harm here, since that parameter is added only when
            ' present.
            Execute("DELETE FROM font_tbl WHERE font_id = @font_id", data, True)
        End Sub

        Private Shared Function FontFromRow(ByVal dr As SqlDataReader) As Collection
            Dim font As New Collection
            ' These keys are the ones Execute reads back, so a fetched font can be passed straight
            ' to UpdateFontv2_0.
            font.Add(Convert.ToInt64(dr("font_id")), "FontID")
            font.Add(EkFunctions.ReadDbString(dr("font_face")), "FontFace")
            Return font
        End Function

        Private Sub Execute(ByVal sql As String, ByVal data As Collection, ByVal byId As Boolean)
            Using cn As New SqlConnection(m_RequestInfo.ConnectionString)
                Using cmd As New SqlCommand(sql, cn)
                    ' CLng throws before the connection opens when "FontID" is absent or not
                    ' numeric.
                    If byId Then cmd.Parameters.Add("@font_id", SqlDbType.BigInt).Value = CLng(data("FontID"))
                    If data.Contains("FontFace") Then cmd.Parameters.Add("@font_face", SqlDbType.NVarChar, 255).Value = CStr(data("FontFace"))
                    cn.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        End Sub

    End Class

End Namespace
