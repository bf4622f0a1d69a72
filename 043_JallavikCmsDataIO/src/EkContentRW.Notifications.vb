Imports Jallavik.Cms.Common

''' <summary>The notification email templates (email_messages_tbl, through MessagingRW) of an id or a type.</summary>
Partial Public Class EkContentRW

    ''' <summary>The templates of the message with this id, one per language.</summary>
    Public Function GetNotifyMessageById(ByVal MessageId As Long) As EmailMessagesData
        Return NotifyMessages(EmailMessageProperty.Id, MessageId)
    End Function

    ''' <summary>The templates of this message type, one per language.</summary>
    Public Function GetNotifyMessagesByType(ByVal MessageType As EkEnumeration.EmailMessageTypes) As EmailMessagesData
        Return NotifyMessages(EmailMessageProperty.Type, CLng(MessageType))
    End Function

    Private Function NotifyMessages(ByVal Field As EmailMessageProperty, ByVal Value As Long) As EmailMessagesData
        Dim criteria As New Criteria(Of EmailMessageProperty)()
        criteria.AddFilter(Field, CriteriaFilterOperator.EqualTo, Value)
        Return New EmailMessagesData(New MessagingRW(m_RequestInfo).GetEmailMessageList(criteria))
    End Function

End Class
