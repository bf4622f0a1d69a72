''' <summary>
''' The email message templates (subscription messages) that 004's ContentAPI and the commerce
''' order manager (007) read through EkContent, over 043's MessagingRW.
''' </summary>
Partial Public Class EkContent

    ''' <summary>The default messages of a type in the request's content language; Nothing when there is none.</summary>
    Public Function GetDefaultSubscriptionMessage(ByVal type As EkEnumeration.EmailMessageTypes) As EmailMessageData()
        Dim criteria As New Criteria(Of EmailMessageProperty)()
        criteria.AddFilter(EmailMessageProperty.Type, CriteriaFilterOperator.EqualTo, CLng(type))
        criteria.AddFilter(EmailMessageProperty.IsDefault, CriteriaFilterOperator.EqualTo, True)
        criteria.AddFilter(EmailMessageProperty.LanguageId, CriteriaFilterOperator.EqualTo, m_RequestInfo.ContentLanguage)
        Dim messages As List(Of EmailMessageData) = New MessagingRW(m_RequestInfo).GetEmailMessageList(criteria)
        Return If(messages.Count = 0, Nothing, messages.ToArray())
    End Function

    ''' <summary>The message with the id; Nothing when there is none.</summary>
    Public Function GetSubscriptionMessage(ByVal id As Long) As EmailMessageData
        Dim criteria As New Criteria(Of EmailMessageProperty)()
        criteria.AddFilter(EmailMessageProperty.Id, CriteriaFilterOperator.EqualTo, id)
        Return New MessagingRW(m_RequestInfo).GetEmailMessageList(criteria).FirstOrDefault()
    End Function

End Class
