Imports System.Data.Common
Imports System.Data.SqlClient

''' <summary>
''' Reads and writes the email message templates (email_messages_tbl) behind EmailMessages. Every
''' value goes into the SQL as a parameter.
''' </summary>
Public Class MessagingRW
    ''' <summary>
    ''' Set once by the constructor; each method opens its own short-lived connection from its
    ''' ConnectionString.
    ''' </summary>
    Private ReadOnly m_RequestInfo As EkRequestInformation

    Public Sub New(ByVal RequestInfo As EkRequestInformation)
        ' The request information is checked before it is stored, so any rejection happens at
        ' construction rather than at the first query.
        EkRequestInformation.ValidateRI(RequestInfo)
        m_RequestInfo = RequestInfo
    End Sub

    ''' <summary>
    ''' Given to the criteria so it can turn property names into column names when it writes the
    ''' SQL; the reader below reads the same column names.
    ''' </summary>
    Private Shared ReadOnly ColumnMap As New Dictionary(Of EmailMessageProperty, String) From {
        {EmailMessageProperty.Id, "emailmessages_id"},
        {EmailMessageProperty.Title, "message_title"},
        {EmailMessageProperty.Subject, "message_subject"},
        {EmailMessageProperty.Text, "text_body"},
        {EmailMessageProperty.LanguageId, "message_language"},
        {EmailMessageProperty.Type, "message_type"},
        {EmailMessageProperty.IsDefault, "isDefault"}}

    ''' <summary>The messages the criteria select, in its order; its PagingInfo gets the total.</summary>
    Public Function GetEmailMessageList(ByVal criteria As Criteria(Of EmailMessageProperty)) As List(Of EmailMessageData)
        Dim result As New List(Of EmailMessageData)
        Using conn As New SqlConnection(m_RequestInfo.ConnectionString), comm As SqlCommand = conn.CreateCommand()
            ' The criteria writes the SQL text and its parameters into the command before the
            ' connection opens.
            criteria.PopulateCommand(comm, ColumnMap, "email_messages_tbl")
            conn.Open()
            Using reader As DbDataReader = comm.ExecuteReader()
                While reader.Read()
                    ' The language and type are read as Long and then narrowed: CInt throws if the
                    ' value does not fit an Integer.
                    result.Add(New EmailMessageData With {
                        .Id = EkFunctions.ReadDbLong(reader("emailmessages_id")),
                        .Title = EkFunctions.ReadDbString(reader("message_title")),
                        .Subject = EkFunctions.ReadDbString(reader("message_subject")),
                        .Text = EkFunctions.ReadDbString(reader("text_body")),
                        .LanguageId = CInt(EkFunctions.ReadDbLong(reader("message_language"))),
                        .Type = CType(EkFunctions.ReadDbLong(reader("message_type")), EkEnumeration.EmailMessageTypes),
                        .IsDefault = EkFunctions.ReadDbBool(reader("isDefault"))})
                End While
                ' A second result set carries the total row count in its first column. AndAlso
                ' stops at the first false test, so a missing result set, an empty one, or a
                ' Nothing PagingInfo leaves the total unset.
                If reader.NextResult() AndAlso reader.Read() AndAlso criteria.PagingInfo IsNot Nothing Then
                    criteria.PagingInfo.TotalRecords = reader.GetInt32(0)
                End If
            End Using
        End Using
        Return result
    End Function

    ''' <summary>Adds the message under a new id, which it returns.</summary>
    Public Function AddEmailMessage(ByVal message As EmailMessageData) As Long
        ' SCOPE_IDENTITY gives the identity created by this insert, and the cast to bigint makes
        ' ExecuteScalar return a value that CLng converts directly.
        Return CLng(Execute("INSERT INTO email_messages_tbl (message_title, message_subject, text_body, message_language, message_type, isDefault) VALUES (@title, @subject, @text, @language, @type, @isDefault); SELECT CAST(SCOPE_IDENTITY() AS bigint);", message, True))
    End Function

    Public Function UpdateEmailMessage(ByVal message As EmailMessageData) As Boolean
        ' True when the update touched at least one row; an unknown id gives 0 rows and so False.
        Return CInt(Execute("UPDATE email_messages_tbl SET message_title = @title, message_subject = @subject, text_body = @text, message_language = @language, message_type = @type, isDefault = @isDefault WHERE emailmessages_id = @id", message, False)) > 0
    End Function

    Public Sub DeleteEmailMessage(ByVal id As Long)
        ' An id that matches no row deletes nothing and raises no error, because the affected-row
        ' count is not checked.
        Using conn As New SqlConnection(m_RequestInfo.ConnectionString), comm As New SqlCommand("DELETE FROM email_messages_tbl WHERE emailmessages_id = @id", conn)
            comm.Parameters.AddWithValue("@id", id)
            conn.Open()
            comm.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Binds all seven message values, then runs the statement either as a scalar query or as a
    ''' non-query, depending on the scalar flag.
    ''' </summary>
    Private Function Execute(ByVal sql As String, ByVal message As EmailMessageData, ByVal scalar As Boolean) As Object
        Using conn As New SqlConnection(m_RequestInfo.ConnectionString), comm As New SqlCommand(sql, conn)
            comm.Parameters.AddWithValue("@id", message.Id)
            ' Nothing strings are stored as empty strings rather than as NULL.
            comm.Parameters.AddWithValue("@title", If(message.Title, ""))
            comm.Parameters.AddWithValue("@subject", If(message.Subject, ""))
            comm.Parameters.AddWithValue("@text", If(message.Text, ""))
            comm.Parameters.AddWithValue("@language", message.LanguageId)
            comm.Parameters.AddWithValue("@type", CLng(message.Type))
            comm.Parameters.AddWithValue("@isDefault", message.IsDefault)
            conn.Open()
            ' CObj boxes the row count so that both branches return Object.
            Return If(scalar, comm.ExecuteScalar(), CObj(comm.ExecuteNonQuery()))
        End Using
    End Function
End Class
