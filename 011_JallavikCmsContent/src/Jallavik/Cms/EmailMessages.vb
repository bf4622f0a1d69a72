' Wraps a MessagingRW data object to read, add, update and delete email message records for the
' current request information. Retrieval by id filters on both id and language, defaulting to the
' request's content language, and returns the first match. Add and update first reject titles
' containing angle brackets. Each data call routes exceptions through EkException.ThrowException,
' and the return values after each catch are reached only if that call returns instead of
' throwing.
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.CommonApi
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Exceptions

Namespace Global.Jallavik.Cms
    <Serializable()> _
    Public Class EmailMessages
        Implements [Messaging].IEmailMessage
        ''' <summary>
        ''' Gets or set the Request Information object.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property RequestInformation() As EkRequestInformation Implements Messaging.IEmailMessage.RequestInformation
            Get
                Return Me.m_refRequest
            End Get
            Set(ByVal value As EkRequestInformation)
                Me.m_refRequest = value
            End Set
        End Property

        ''' <summary>
        ''' Backing field for RequestInformation; setting a new value does not rebuild m_dataObj,
        ''' which keeps the object passed to the constructor.
        ''' </summary>
        Private m_refRequest As EkRequestInformation = Nothing

        ''' <summary>
        ''' Private reference to the helper message object
        ''' </summary>
        ''' <remarks></remarks>
        Private m_refMsg As EkMessageHelper = Nothing

        ''' <summary>
        ''' For database objects
        ''' </summary>
        Dim m_dataObj As MessagingRW

        ''' <summary>Initialize objects.</summary>
        ''' <param name="RI">The current Request Information.</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal RI As EkRequestInformation)
            Me.m_refRequest = RI
            ' ValidateRI runs on the stored value before it is handed to MessagingRW, so the data
            ' object is created only if validation returns normally.
            EkRequestInformation.ValidateRI(Me.m_refRequest)
            Me.m_dataObj = New MessagingRW(Me.m_refRequest)
        End Sub
        ''' <summary>
        ''' Gets an email item from the system.
        ''' </summary>
        ''' <param name="id"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetEmailMessageItem(ByVal id As Long) As EmailMessageData Implements Messaging.IEmailMessage.GetEmailMessageItem
            ' ContentLanguage is converted to Long so the call reaches the two-argument overload.
            Return Me.GetEmailMessageItem(id, CType(Me.m_refRequest.ContentLanguage, Long))
        End Function
        ''' <summary>
        ''' Gets an email item from the system.
        ''' </summary>
        ''' <param name="id"></param>
        ''' <param name="languageId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetEmailMessageItem(ByVal id As Long, ByVal languageId As Long) As EmailMessageData Implements Messaging.IEmailMessage.GetEmailMessageItem
            Try
                Dim emailMsgDef As New List(Of EmailMessageData)
                Dim criteria As New Common.Criteria(Of EmailMessageProperty)()
                ' Both filters go into one criteria, so a record must match id and language
                ' together; id 5 asked for in language 2 yields nothing if id 5 exists only in
                ' another language.
                criteria.AddFilter(EmailMessageProperty.Id, CriteriaFilterOperator.EqualTo, id)
                criteria.AddFilter(EmailMessageProperty.LanguageId, CriteriaFilterOperator.EqualTo, languageId)

                emailMsgDef = Me.m_dataObj.GetEmailMessageList(criteria)
                ' An empty result becomes an ApplicationException, which the catch passes to
                ' EkException.ThrowException like any other failure.
                If emailMsgDef.Count > 0 Then
                    ' When several records match, only the first is returned.
                    Return CType(emailMsgDef.Item(0), EmailMessageData)
                Else
                    Throw New ApplicationException("EmailMessage_ErrorRetrieving")
                End If
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' The caller's criteria are passed through unchanged; no language filter is added here.
        ''' </summary>
        Public Function GetEmailMessageList(ByVal criteria As Common.Criteria(Of EmailMessageProperty)) As List(Of EmailMessageData) Implements Messaging.IEmailMessage.GetEmailMessageList
            Try
                Return Me.m_dataObj.GetEmailMessageList(criteria)
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try
            Return Nothing
        End Function

        Public Function AddEmailMessage(ByVal emailMessage As EmailMessageData) As Long Implements [Messaging].IEmailMessage.AddEmailMessage
            Try
                ' Validation runs inside the Try, so a SpecialCharactersException also goes
                ' through EkException.ThrowException.
                ValidateEmailMessage(emailMessage)
                Return Me.m_dataObj.AddEmailMessage(emailMessage)
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try
            Return 0
        End Function

        Public Function UpdateEmailMessage(ByVal emailMessage As EmailMessageData) As Boolean Implements [Messaging].IEmailMessage.UpdateEmailMessage
            Try
                ValidateEmailMessage(emailMessage)
                Return Me.m_dataObj.UpdateEmailMessage(emailMessage)
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try
            Return False
        End Function

        ''' <summary>
        ''' No validation is done; the id goes straight to the data object.
        ''' </summary>
        Public Sub DeleteEmailMessage(ByVal id As Long) Implements [Messaging].IEmailMessage.DeleteEmailMessage
            Try
                Me.m_dataObj.DeleteEmailMessage(id)
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try
        End Sub

        Private Sub ValidateEmailMessage(ByVal emailMessage As EmailMessageData)
            ' Only '<' and '>' are checked, e.g. a title "a<b" throws; a Nothing emailMessage or
            ' Title raises NullReferenceException instead.
            If emailMessage.Title.IndexOfAny(New Char() {">"c, "<"c}) > -1 Then
                Throw New SpecialCharactersException()
            End If
        End Sub

        Public Function GetMailService() As EkMailService Implements [Messaging].IEmailMessage.GetMailService
            ' A new EkMailService is created on every call from the current request information.
            Return (New EkMailService(Me.m_refRequest))
        End Function

    End Class
End Namespace
