' Looks up per-language settings for a named metadata type and deletes the staged edit data for a
' content item. The three lookup functions run the same parameterized query against metadata_type,
' filtered by meta name and language, and each returns one column from the first matching row.
' DeleteEditContent runs a chain of deletions in a fixed order and stops at the first step that
' reports a failure. All database access opens a fresh connection from
' m_RequestInfo.ConnectionString and disposes it within the call.
Imports System.Data.SqlClient
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms
Imports Jallavik.Cms.DataIO.LibraryDataIO
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.BusinessObjectExtensions
Imports Jallavik.ASM.AssetConfig
Imports System.Web

Partial Public Class EkContentRW
	Inherits EkModuleRW

#Region "Member Variables"

#End Region

#Region "Forms"
#Region "Retrieval"
#Region "Utility Functions"
#Region "Meta Data"

       ''' <summary>
       ''' Get the Meta Tag Type by PageElement for Edit
       ''' </summary>
       ''' <param name="MetaName">Meta Name</param>
       ''' <returns>Meta Tag Type Integer</returns>
       ''' <remarks></remarks>
       Public Function GetMetaTagTypeFromName(ByVal MetaName As String, ByVal MetaLanguage As Integer) As Integer
           ' Stays 0 when no metadata_type row matches the name and language pair.
           Dim retval As Integer = 0
           Try
               retval = 0
               Dim strSQL As String = "SELECT meta_tag_type FROM metadata_type WHERE meta_name = @meta_name AND meta_language = @meta_language"	'Build query
               Using conDB As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                   Using cmdDB As New SqlClient.SqlCommand(strSQL, conDB)
                       cmdDB.CommandType = CommandType.Text
                       cmdDB.Parameters.Add("@meta_name", SqlDbType.NVarChar).Value = MetaName
                       cmdDB.Parameters.Add("@meta_language", SqlDbType.Int).Value = MetaLanguage
                       conDB.Open()
                       Using rowReader As SqlClient.SqlDataReader = cmdDB.ExecuteReader()
                           ' Only the first row is read. If several rows share a name and
                           ' language, the query has no ORDER BY, so which row wins is not
                           ' defined.
                           While rowReader.Read()
                               retval = CType(rowReader.Item("meta_tag_type"), Integer)
                               Exit While
                           End While
                       End Using
                   End Using
               End Using
           Catch ex As Exception
               EkException.ThrowException(ex)
           Finally
               ' Assigning the result in Finally makes retval the function result on every exit
               ' path, including one that passes through the Catch.
               GetMetaTagTypeFromName = retval
           End Try
       End Function
       ''' <summary>
       ''' Get the Meta Title by PageElement for Edit
       ''' </summary>
       ''' <param name="MetaName">Meta Name</param>
       ''' <returns>Meta Name Title</returns>
       ''' <remarks></remarks>
       Public Function GetMetaTitleFromName(ByVal MetaName As String, ByVal MetaLanguage As Integer) As String
           Dim strSQL As String = ""
           ' Stays empty when no row matches. The query filter and first-row rule are the same as
           ' in GetMetaTagTypeFromName.
           Dim retval As String = ""
           Try
               retval = ""
               strSQL = "SELECT meta_name_title FROM metadata_type WHERE meta_name = @meta_name AND meta_language = @meta_language"	'Build query
               Using conDB As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                   Using cmdDB As New SqlClient.SqlCommand(strSQL, conDB)
                       cmdDB.CommandType = CommandType.Text
                       cmdDB.Parameters.Add("@meta_name", SqlDbType.NVarChar).Value = MetaName
                       cmdDB.Parameters.Add("@meta_language", SqlDbType.Int).Value = MetaLanguage
                       conDB.Open()
                       Using rowReader As SqlClient.SqlDataReader = cmdDB.ExecuteReader()
                           While rowReader.Read()
                               ' The column value goes through EkFunctions.ReadDbString rather
                               ' than a direct cast to String.
                               retval = EkFunctions.ReadDbString(rowReader.Item("meta_name_title"))
                               Exit While
                           End While
                       End Using
                   End Using
               End Using
           Catch ex As Exception
               EkException.ThrowException(ex)
           End Try
           Return retval
       End Function
       ''' <summary>
       ''' Get the Meta Default Properties by PageElement for Edit
       ''' </summary>
       ''' <param name="MetaName">Meta Name</param>
       ''' <returns>Content metadata value </returns>
       ''' <remarks></remarks>
       Public Function GetMetaDefaultFromName(ByVal MetaName As String, ByVal MetaLanguage As Integer) As String
           Dim strSQL As String = ""
           ' Stays empty when no row matches the name and language pair.
           Dim retval As String = ""
           Try
               retval = ""
               strSQL = "SELECT meta_default FROM metadata_type WHERE meta_name = @meta_name AND meta_language = @meta_language"	'Build query
               Using conDB As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                   Using cmdDB As New SqlClient.SqlCommand(strSQL, conDB)
                       cmdDB.CommandType = CommandType.Text
                       cmdDB.Parameters.Add("@meta_name", SqlDbType.NVarChar).Value = MetaName
                       cmdDB.Parameters.Add("@meta_language", SqlDbType.Int).Value = MetaLanguage
                       conDB.Open()
                       Using rowReader As SqlClient.SqlDataReader = cmdDB.ExecuteReader()
                           While rowReader.Read()
                               ' Only the first matching row's meta_default is taken, and it is
                               ' converted with ReadDbString like the title lookup.
                               retval = EkFunctions.ReadDbString(rowReader.Item("meta_default"))
                               Exit While
                           End While
                       End Using
                   End Using
               End Using
           Catch ex As Exception
               EkException.ThrowException(ex)
           End Try
           Return retval
       End Function

#End Region	'Meta Data
#End Region	'Utility Functions 
#End Region	'Retrieval
#End Region	'Forms

#Region "Deletion"
       ''' <summary>
       ''' Deletes Staged form data
       ''' </summary>
       ''' <param name="Id">The unique content id identifying the record to be deleted</param>
       ''' <returns>Boolean - True if this content is now checked in, else false</returns>
       ''' <remarks></remarks>
       Public Function DeleteEditContent(ByVal Id As Int64) As Boolean
           Try
               ' If EnsureValidLanguage returns False, nothing is deleted and the function returns
               ' the Boolean default, False.
               If EnsureValidLanguage() Then
                   Dim strSQL As String, blnFailed As Boolean
                   ' The helpers run in order: validation data, saved content, then edit metadata.
                   ' Each runs only if the one before returned False. A True return from any
                   ' helper skips every later step, including the content_edit delete.
                   blnFailed = DeleteEditFrmValidation(Id)
                   If (Not blnFailed) Then
                       blnFailed = DeleteSaveContent(Id, Nothing)
                   End If
                   If (Not blnFailed) Then
                       blnFailed = DeleteEditContentMetaDataByID(Id)
                   End If

                   If Not blnFailed Then
                       strSQL = "DELETE FROM content_edit WHERE content_id = @content_id"

                       ' The language filter applies only when a specific language is set. For
                       ' example, a ContentLanguage of 1033 removes just that language's edit row.
                       ' A value of -1 leaves the clause out and removes the edit rows for the
                       ' content id in every language.
                       If m_RequestInfo.ContentLanguage <> -1 Then
                           strSQL &= " AND content_language=@content_language"
                       End If

                       Using conDB As New SqlClient.SqlConnection(m_RequestInfo.ConnectionString)
                           Using cmdDB As New SqlClient.SqlCommand(strSQL, conDB)
                               cmdDB.CommandType = CommandType.Text
                               cmdDB.Parameters.Add("@content_id", SqlDbType.BigInt).Value = CType(Id, Long)
                               ' This parameter is added even when the SQL text has no
                               ' @content_language clause. In that case the query simply does not
                               ' reference it.
                               cmdDB.Parameters.Add("@content_language", SqlDbType.Int).Value = m_RequestInfo.ContentLanguage
                               conDB.Open()
                               cmdDB.ExecuteNonQuery()
                           End Using
                       End Using
                       ' False is returned once every helper step and the content_edit delete have
                       ' run without an exception.
                       DeleteEditContent = False
                   Else
                       ' True is returned when a helper reported failure. The content_edit rows
                       ' are then left in place.
                       DeleteEditContent = True
                   End If
               End If
           Catch ex As Exception
               ' Errors from any step, including connection failures, are passed to
               ' EkException.ThrowException.
               EkException.ThrowException(ex)
           End Try
       End Function

#End Region

   End Class
