Namespace Global.Jallavik.Cms

    ''' <summary>The email templates of one message (an id, or a type), one per language.</summary>
    Public Class EmailMessagesData

        Private ReadOnly m_messages As List(Of EmailMessageData)

        Public Sub New(ByVal messages As List(Of EmailMessageData))
            m_messages = If(messages, New List(Of EmailMessageData))
        End Sub

        ''' <summary>The language's template, else the default one, else an empty message (Id 0).</summary>
        Public Function GetMessage(ByVal languageId As Integer) As EmailMessageData
            Return If(m_messages.FirstOrDefault(Function(m) m.LanguageId = languageId),
                   If(m_messages.FirstOrDefault(Function(m) m.IsDefault), New EmailMessageData()))
        End Function

    End Class

End Namespace
