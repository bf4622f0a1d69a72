' Returns a user's unread message count and creates, reads, lists, updates and deletes email
' message records, all through the content API. The email calls go through its EmailMessagesRef
' member. Each method stores ContentApiInstance in the inherited contentAPI field and makes one
' delegated call. It then calls restoreActualUserID with InstanceType.Flagging in a Finally block,
' so that call happens whether the delegated call succeeds or throws.
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Framework.Core.PermissionsManager
Imports Jallavik.Cms.Framework.Organization
Imports Jallavik.Cms.Common.EkEnumeration

Namespace API
    Public Class Messaging
        Inherits Jallavik.Cms.API.Common


        ''' <summary>
        ''' Returns the message count for the user.
        ''' </summary>
        ''' <param name="userId">The User Id.</param>
        ''' <returns>The count of unread messages.</returns>
        Public Function GetUnreadMessageCountForUser(ByVal userId As Long) As Integer

            ' This value is only a starting point: if the call below throws, the exception
            ' propagates and no count is returned.
            Dim result As Integer = 0

            Try
                contentAPI = ContentApiInstance
                result = contentAPI.GetUnreadMessageCountForUser(userId)
            Finally
                ' Runs after the count is stored in result and before the Return below hands it
                ' back.
                restoreActualUserID(CmsApi.InstanceType.Flagging)
            End Try

            Return result
        End Function

        ''' <summary>
        ''' Returns a single EmailMessageData item.
        ''' </summary>
        Public Function GetEmailMessageItem(ByVal id As Long) As EmailMessageData
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.EmailMessagesRef.GetEmailMessageItem(id)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Flagging)
            End Try
        End Function

        ''' <summary>
        ''' Returns a single EmailMessageData item.
        ''' </summary>
        Public Function GetEmailMessageItem(ByVal id As Long, ByVal languageId As Long) As EmailMessageData
            Try
                contentAPI = ContentApiInstance
                ' languageId is a Long here and goes unchanged to the two-argument
                ' GetEmailMessageItem.
                Return contentAPI.EmailMessagesRef.GetEmailMessageItem(id, languageId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Flagging)
            End Try
        End Function

        ''' <summary>
        ''' Returns a list of EmailMessageData items.
        ''' </summary>
        Public Function GetEmailMessageList(criteria As Criteria(Of EmailMessageProperty)) As List(Of EmailMessageData)
            Try
                contentAPI = ContentApiInstance
                ' Any filters the criteria object carries are applied by EmailMessagesRef, not in
                ' this method.
                Return contentAPI.EmailMessagesRef.GetEmailMessageList(criteria)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Flagging)
            End Try
        End Function

        ''' <summary>
        ''' Adds the EmailMessageData item.
        ''' </summary>
        Public Function AddEmailMessage(emailMessage As EmailMessageData) As Long
            Try
                contentAPI = ContentApiInstance
                ' Returns the Long that AddEmailMessage reports for the new record.
                Return contentAPI.EmailMessagesRef.AddEmailMessage(emailMessage)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Flagging)
            End Try
        End Function

        ''' <summary>
        ''' Saves the EmailMessageData item.
        ''' </summary>
        Public Function UpdateEmailMessage(emailMessage As EmailMessageData) As Boolean
            Try
                contentAPI = ContentApiInstance
                ' The Boolean is whatever UpdateEmailMessage reports; an exception propagates
                ' after the Finally block runs.
                Return contentAPI.EmailMessagesRef.UpdateEmailMessage(emailMessage)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Flagging)
            End Try
        End Function

        ''' <summary>
        ''' Removes the EmailMessageData item.
        ''' </summary>
        Public Sub DeleteEmailMessage(id As Long)
            Try
                contentAPI = ContentApiInstance
                contentAPI.EmailMessagesRef.DeleteEmailMessage(id)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Flagging)
            End Try
        End Sub

    End Class
End Namespace
