Imports System.Data.SqlClient
Imports Jallavik.Cms.Common

Partial Public Class EkModuleRW

    ''' <summary>
    ''' Writes one form validation rule, as a history row holds it (validation_id, content_id,
    ''' content_language, user_id, validation_type, min_value, max_value, validation_message,
    ''' date_modified, date_created), into the rules being edited: the row of that rule is
    ''' replaced, or added when the form has none yet. True once it is written.
    ''' </summary>
    Public Function UpdateRule(ByVal ValidationData As Collection) As Boolean
        Const sql As String = "DELETE FROM form_validation_edit WHERE validation_id = @validation_id AND content_id = @content_id AND content_language = @content_language; " &
            "INSERT INTO form_validation_edit (validation_id, content_id, content_language, user_id, validation_type, min_value, max_value, validation_message, date_modified, date_created) " &
            "VALUES (@validation_id, @content_id, @content_language, @user_id, @validation_type, @min_value, @max_value, @validation_message, @date_modified, @date_created)"
        Using conn As New SqlConnection(m_RequestInfo.ConnectionString), command As New SqlCommand(sql, conn)
            command.Parameters.Add("@validation_id", SqlDbType.BigInt).Value = CLng(ValidationData("validation_id"))
            command.Parameters.Add("@content_id", SqlDbType.BigInt).Value = CLng(ValidationData("content_id"))
            command.Parameters.Add("@content_language", SqlDbType.Int).Value = CInt(ValidationData("content_language"))
            command.Parameters.Add("@user_id", SqlDbType.BigInt).Value = CLng(ValidationData("user_id"))
            command.Parameters.Add("@validation_type", SqlDbType.Int).Value = CInt(ValidationData("validation_type"))
            command.Parameters.Add("@min_value", SqlDbType.NVarChar, 50).Value = EkFunctions.ReadDbString(ValidationData("min_value"))
            command.Parameters.Add("@max_value", SqlDbType.NVarChar, 50).Value = EkFunctions.ReadDbString(ValidationData("max_value"))
            command.Parameters.Add("@validation_message", SqlDbType.NVarChar, 255).Value = EkFunctions.ReadDbString(ValidationData("validation_message"))
            command.Parameters.Add("@date_modified", SqlDbType.DateTime).Value = Convert.ToDateTime(ValidationData("date_modified"))
            command.Parameters.Add("@date_created", SqlDbType.DateTime).Value = Convert.ToDateTime(ValidationData("date_created"))
            conn.Open()
            command.ExecuteNonQuery()
        End Using
        Return True
    End Function

End Class
