' Exposes message board operations on an object, identified by an object id and a
' MessageBoardObjectType, by passing them on to an inner message board API. Each member that calls
' the inner API first stores MessageBoardAPIInstance in the inherited messageBoardAPI field, then
' calls restoreActualUserID with the MessageBoard instance type in a Finally block. Most
' operations have three overloads. The shorter two have no Try block and only forward to the
' longest, so the field assignment and the restore step happen once per call, inside the longest
' overload. The order of callerUserId and isModerated differs between these signatures and several
' inner calls, so each forwarding line must be checked on its own.
Imports Jallavik.Cms.BusinessObjects.Community

Namespace API.Community
''' <summary>
''' Declares no fields of its own. The messageBoardAPI field, MessageBoardAPIInstance and
''' restoreActualUserID come from Common and are shared by every member.
''' </summary>
Public Class MessageBoard : Inherits Common
    ''' <summary>
    ''' Has a single overload, so the caller must always supply both isModerated and callerUserId;
    ''' there is no internal admin default here. The inner call receives the values in the same
    ''' order as this signature.
    ''' </summary>
    Public Function AddMessageBoardEntry(ByVal objectId As Long, ByVal objectType As Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType, ByVal messageText As String, ByVal isModerated As Boolean, ByVal callerUserId As Long) As MessageBoardData
        Try
            Me.messageBoardAPI = Me.MessageBoardAPIInstance
            Return Me.messageBoardAPI.AddMessageBoardEntry(objectId, objectType, messageText, isModerated, callerUserId)

        Finally
            ' Runs in Finally so the MessageBoard instance is restored even when the inner call
            ' throws; the exception still reaches the caller.
            Me.restoreActualUserID(CmsApi.InstanceType.MessageBoard)
        End Try
    End Function

    Public Function GetMessageBoardEntry(ByVal messageId As Long, ByVal objectId As Long, ByVal objectType As Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType) As MessageBoardData
        ' The shorter overloads all forward to the five-argument version with the internal admin caller id
        ' and moderation off. Only the longest overload lets the caller choose both values.
        Return Me.GetMessageBoardEntry(messageId, objectId, objectType, Jallavik.Cms.Common.EkConstants.InternalAdmin, False)
    End Function

    ''' <summary>
    ''' Passes the given callerUserId through unchanged; only isModerated is fixed to False.
    ''' </summary>
    Public Function GetMessageBoardEntry(ByVal messageId As Long, ByVal objectId As Long, ByVal objectType As Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType, ByVal callerUserId As Long) As MessageBoardData
        Return Me.GetMessageBoardEntry(messageId, objectId, objectType, callerUserId, False)
    End Function

    ''' <summary>
    ''' This signature puts callerUserId before isModerated, but the inner GetMessageBoardEntry
    ''' receives isModerated first. For example, callerUserId 7 with isModerated True reaches the
    ''' inner API as (..., True, 7).
    ''' </summary>
    Public Function GetMessageBoardEntry(ByVal MessageId As Long, ByVal objectId As Long, ByVal objectType As Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType, ByVal callerUserId As Long, ByVal isModerated As Boolean) As MessageBoardData
        Try
            Me.messageBoardAPI = Me.MessageBoardAPIInstance
            Return Me.messageBoardAPI.GetMessageBoardEntry(MessageId, objectId, objectType, isModerated, callerUserId)

        Finally
            Me.restoreActualUserID(CmsApi.InstanceType.MessageBoard)
        End Try
    End Function

    Public Function GetAllMessageBoardEntries(ByVal objectId As Long, ByVal objectType As Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType, ByVal paging As PagingInfo) As Collections.ObjectModel.Collection(Of MessageBoardData)
        ' Uses the internal admin caller id and moderation off, like the other short overloads.
        Return Me.GetAllMessageBoardEntries(objectId, objectType, paging, Jallavik.Cms.Common.EkConstants.InternalAdmin, False)
    End Function

    ''' <summary>
    ''' Keeps the caller's id and fixes isModerated to False.
    ''' </summary>
    Public Function GetAllMessageBoardEntries(ByVal objectId As Long, ByVal objectType As Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType, ByVal paging As PagingInfo, ByVal callerUserId As Long) As Collections.ObjectModel.Collection(Of MessageBoardData)
        Return Me.GetAllMessageBoardEntries(objectId, objectType, paging, callerUserId, False)
    End Function

    ''' <summary>
    ''' Unlike GetMessageBoardEntry, the inner call receives callerUserId before isModerated,
    ''' matching this signature. The PagingInfo is passed as one object rather than unpacked into
    ''' separate values.
    ''' </summary>
    Public Function GetAllMessageBoardEntries(ByVal objectId As Long, ByVal objectType As Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType, ByVal paging As PagingInfo, ByVal callerUserId As Long, ByVal isModerated As Boolean) As Collections.ObjectModel.Collection(Of MessageBoardData)
        Try
            Me.messageBoardAPI = Me.MessageBoardAPIInstance
            Return Me.messageBoardAPI.GetAllMessageBoardEntries(objectId, objectType, paging, callerUserId, isModerated)

        Finally
            Me.restoreActualUserID(CmsApi.InstanceType.MessageBoard)
        End Try
    End Function

    Public Function GetAllMessageBoardEntriesByUser(ByVal objectId As Long, ByVal objectType As Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType, ByVal userId As Long, ByVal paging As PagingInfo) As Collections.ObjectModel.Collection(Of MessageBoardData)
        ' Forwards with the internal admin caller id and moderation off.
        Return Me.GetAllMessageBoardEntriesByUser(objectId, objectType, userId, paging, Jallavik.Cms.Common.EkConstants.InternalAdmin, False)
    End Function

    ''' <summary>
    ''' Keeps the caller's id and fixes isModerated to False; userId and callerUserId stay separate
    ''' values all the way through.
    ''' </summary>
    Public Function GetAllMessageBoardEntriesByUser(ByVal objectId As Long, ByVal objectType As Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType, ByVal userId As Long, ByVal paging As PagingInfo, ByVal callerUserId As Long) As Collections.ObjectModel.Collection(Of MessageBoardData)
        Return Me.GetAllMessageBoardEntriesByUser(objectId, objectType, userId, paging, callerUserId, False)
    End Function

    ''' <summary>
    ''' The inner call receives userId, paging, callerUserId and isModerated in the same order as
    ''' this signature, with no swap.
    ''' </summary>
    Public Function GetAllMessageBoardEntriesByUser(ByVal objectId As Long, ByVal objectType As Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType, ByVal userId As Long, ByVal paging As PagingInfo, ByVal callerUserId As Long, ByVal isModerated As Boolean) As Collections.ObjectModel.Collection(Of MessageBoardData)
        Try
            Me.messageBoardAPI = Me.MessageBoardAPIInstance
            Return Me.messageBoardAPI.GetAllMessageBoardEntriesByUser(objectId, objectType, userId, paging, callerUserId, isModerated)

        Finally
            Me.restoreActualUserID(CmsApi.InstanceType.MessageBoard)
        End Try
    End Function


    ''' <summary>
    ''' No overload accepts a caller or moderation flag; the count always uses the internal admin caller id
    ''' and moderation off.
    ''' </summary>
    Public Function GetRecordCount(ByVal objectId As Long, ByVal objectType As Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType) As Integer
        Try
            Me.messageBoardAPI = Me.MessageBoardAPIInstance
            Return Me.messageBoardAPI.GetRecordCount(objectId, objectType, Jallavik.Cms.Common.EkConstants.InternalAdmin, False)

        Finally
            Me.restoreActualUserID(CmsApi.InstanceType.MessageBoard)
        End Try
    End Function

    ''' <summary>
    ''' Makes the same inner GetRecordCount call as GetRecordCount, with the same fixed internal
    ''' admin caller id and False. Both methods therefore return the same value for the same object.
    ''' </summary>
    Public Function GetRowCount(ByVal objectId As Long, ByVal objectType As Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType) As Integer
        Try
            Me.messageBoardAPI = Me.MessageBoardAPIInstance
            Return Me.messageBoardAPI.GetRecordCount(objectId, objectType, Jallavik.Cms.Common.EkConstants.InternalAdmin, False)

        Finally
            Me.restoreActualUserID(CmsApi.InstanceType.MessageBoard)
        End Try
    End Function

    ''' <summary>
    ''' Returns the replies to the given message
    ''' </summary>
    ''' <param name="messageId">long</param>
    ''' <param name="isModerated">bool</param>
    ''' <returns>MessageBoardData Collection Object</returns>
    Public Function GetMessageReplies(ByVal messageId As Long, ByVal isModerated As Boolean) As Collections.ObjectModel.Collection(Of MessageBoardData)
        ' Passes a fixed True as the third inner argument, after isModerated. No overload lets the
        ' caller change it, and no caller id is passed.
        Try
            Me.messageBoardAPI = Me.MessageBoardAPIInstance
            Return Me.messageBoardAPI.GetMessageReplies(messageId, isModerated, True)
        Finally
            Me.restoreActualUserID(CmsApi.InstanceType.MessageBoard)
        End Try
    End Function

    ''' <summary>
    ''' Deletes the message board entry
    ''' </summary>
    Public Function DeleteMessageBoardEntry(ByVal messageId As Long, ByVal objectId As Long, ByVal objectType As Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType) As Boolean
        ' Forwards with the internal admin caller id and moderation off.
        Return Me.DeleteMessageBoardEntry(messageId, objectId, objectType, Jallavik.Cms.Common.EkConstants.InternalAdmin, False)
    End Function

    ''' <summary>
    ''' Keeps the caller's id and fixes isModerated to False.
    ''' </summary>
    Public Function DeleteMessageBoardEntry(ByVal messageId As Long, ByVal objectId As Long, ByVal objectType As Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType, ByVal callerUserId As Long) As Boolean
        Return Me.DeleteMessageBoardEntry(messageId, objectId, objectType, callerUserId, False)
    End Function

    ''' <summary>
    ''' The inner call receives isModerated before callerUserId, the reverse of this signature. For
    ''' example, callerUserId 7 with isModerated False arrives as (..., False, 7).
    ''' </summary>
    Public Function DeleteMessageBoardEntry(ByVal messageId As Long, ByVal objectId As Long, ByVal objectType As Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType, ByVal callerUserId As Long, ByVal isModerated As Boolean) As Boolean
        Try
            Me.messageBoardAPI = Me.MessageBoardAPIInstance
            Return Me.messageBoardAPI.DeleteMessageBoardEntry(messageId, objectId, objectType, isModerated, callerUserId)

        Finally
            Me.restoreActualUserID(CmsApi.InstanceType.MessageBoard)
        End Try
    End Function

    ''' <summary>
    ''' Deletes the message board entries of the given object
    ''' </summary>
    Public Function DeleteMessageBoardEntries(ByVal objectId As Long, ByVal objectType As Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType) As Boolean
        ' Removes every entry on the object, not a single message, using the internal admin caller id and
        ' moderation off.
        Return Me.DeleteMessageBoardEntries(objectId, objectType, Jallavik.Cms.Common.EkConstants.InternalAdmin, False)
    End Function

    ''' <summary>
    ''' Keeps the caller's id and fixes isModerated to False.
    ''' </summary>
    Public Function DeleteMessageBoardEntries(ByVal objectId As Long, ByVal objectType As Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType, ByVal callerUserId As Long) As Boolean
        Return Me.DeleteMessageBoardEntries(objectId, objectType, callerUserId, False)
    End Function

    ''' <summary>
    ''' The inner DeleteMessageBoardEntries receives isModerated before callerUserId, the reverse of
    ''' this signature.
    ''' </summary>
    Public Function DeleteMessageBoardEntries(ByVal objectId As Long, ByVal objectType As Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType, ByVal callerUserId As Long, ByVal isModerated As Boolean) As Boolean
        Try
            Me.messageBoardAPI = Me.MessageBoardAPIInstance
            Return Me.messageBoardAPI.DeleteMessageBoardEntries(objectId, objectType, isModerated, callerUserId)

        Finally
            Me.restoreActualUserID(CmsApi.InstanceType.MessageBoard)
        End Try
    End Function


    ''' <summary>
    ''' Deletes the message board entries of the given user on the given object
    ''' </summary>
    Public Function DeleteMessageBoardEntriesByUser(ByVal objectId As Long, ByVal objectType As Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType, ByVal userId As Long) As Boolean
        ' userId is the author whose entries are removed; the caller defaults to the internal admin with
        ' moderation off.
        Return Me.DeleteMessageBoardEntriesByUser(objectId, objectType, userId, Jallavik.Cms.Common.EkConstants.InternalAdmin, False)
    End Function

    ''' <summary>
    ''' Keeps the caller's id and fixes isModerated to False.
    ''' </summary>
    Public Function DeleteMessageBoardEntriesByUser(ByVal objectId As Long, ByVal objectType As Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType, ByVal userId As Long, ByVal callerUserId As Long) As Boolean
        Return Me.DeleteMessageBoardEntriesByUser(objectId, objectType, userId, callerUserId, False)
    End Function

    ''' <summary>
    ''' The inner call receives userId, then isModerated, then callerUserId, so the last two are
    ''' swapped relative to this signature.
    ''' </summary>
    Public Function DeleteMessageBoardEntriesByUser(ByVal objectId As Long, ByVal objectType As Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType, ByVal userId As Long, ByVal callerUserId As Long, ByVal isModerated As Boolean) As Boolean
        Try
            Me.messageBoardAPI = Me.MessageBoardAPIInstance
            Return Me.messageBoardAPI.DeleteMessageBoardEntriesByUser(objectId, objectType, userId, isModerated, callerUserId)

        Finally
            Me.restoreActualUserID(CmsApi.InstanceType.MessageBoard)
        End Try
    End Function

    ''' <summary>
    ''' Forwards with the internal admin caller id and moderation off; the returned data comes from the inner
    ''' API after the update.
    ''' </summary>
    Public Function UpdateMessageText(ByVal messageId As Long, ByVal objectId As Long, ByVal objectType As Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType, ByVal messageText As String) As MessageBoardData
        Return Me.UpdateMessageText(messageId, objectId, objectType, messageText, Jallavik.Cms.Common.EkConstants.InternalAdmin, False)
    End Function

    ''' <summary>
    ''' Keeps the caller's id and fixes isModerated to False.
    ''' </summary>
    Public Function UpdateMessageText(ByVal messageId As Long, ByVal objectId As Long, ByVal objectType As Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType, ByVal messageText As String, ByVal callerUserId As Long) As MessageBoardData
        Return Me.UpdateMessageText(messageId, objectId, objectType, messageText, callerUserId, False)
    End Function

    ''' <summary>
    ''' The inner UpdateMessageText receives isModerated before callerUserId, the reverse of this
    ''' signature.
    ''' </summary>
    Public Function UpdateMessageText(ByVal messageId As Long, ByVal objectId As Long, ByVal objectType As Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType, ByVal messageText As String, ByVal callerUserId As Long, ByVal isModerated As Boolean) As MessageBoardData
        Try
            Me.messageBoardAPI = Me.MessageBoardAPIInstance
            Return Me.messageBoardAPI.UpdateMessageText(messageId, objectId, objectType, messageText, isModerated, callerUserId)

        Finally
            Me.restoreActualUserID(CmsApi.InstanceType.MessageBoard)
        End Try
    End Function


    Public Function ApproveMessage(ByVal messageId As Long, ByVal objectId As Long, ByVal objectType As Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType) As MessageBoardData
        ' Forwards with the internal admin caller id and moderation off.
        Return Me.ApproveMessage(messageId, objectId, objectType, Jallavik.Cms.Common.EkConstants.InternalAdmin, False)
    End Function

    ''' <summary>
    ''' Keeps the caller's id and fixes isModerated to False.
    ''' </summary>
    Public Function ApproveMessage(ByVal messageId As Long, ByVal objectId As Long, ByVal objectType As Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType, ByVal callerUserId As Long) As MessageBoardData
        Return Me.ApproveMessage(messageId, objectId, objectType, callerUserId, False)
    End Function

    ''' <summary>
    ''' The inner ApproveMessage receives isModerated before callerUserId, the reverse of this
    ''' signature. For example, callerUserId 7 with isModerated True arrives as (..., True, 7).
    ''' </summary>
    Public Function ApproveMessage(ByVal messageId As Long, ByVal objectId As Long, ByVal objectType As Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType, ByVal callerUserId As Long, ByVal isModerated As Boolean) As MessageBoardData
        Try
            Me.messageBoardAPI = Me.MessageBoardAPIInstance
            Return Me.messageBoardAPI.ApproveMessage(messageId, objectId, objectType, isModerated, callerUserId)

        Finally
            Me.restoreActualUserID(CmsApi.InstanceType.MessageBoard)
        End Try
    End Function


    ''' <summary>
    ''' Has a single overload with no caller id or moderation flag. The given userId is the only
    ''' user value passed to the inner check.
    ''' </summary>
    Public Function IsUserMessageBoardAdmin(ByVal objectId As Long, ByVal objectType As Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType, ByVal userId As Long) As Boolean
        Try
            Me.messageBoardAPI = Me.MessageBoardAPIInstance
            Return Me.messageBoardAPI.IsUserMessageBoardAdmin(objectId, objectType, userId)

        Finally
            Me.restoreActualUserID(CmsApi.InstanceType.MessageBoard)
        End Try
    End Function

    ''' <summary>
    ''' Passes all six values through unchanged and in order. The spam control type and the Integer
    ''' interval come only from the caller, with no default overload.
    ''' </summary>
    Public Function IsSpam(ByVal objectId As Long, ByVal objectType As Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType, ByVal userId As Long, ByVal messageText As String, ByVal spamControlType As Jallavik.Cms.Common.EkEnumeration.MessageBoardSpamControlType, ByVal interval As Integer) As Boolean
        Try
            Me.messageBoardAPI = Me.MessageBoardAPIInstance
            Return Me.messageBoardAPI.IsSpam(objectId, objectType, userId, messageText, spamControlType, interval)
        Finally
            Me.restoreActualUserID(CmsApi.InstanceType.MessageBoard)
        End Try
    End Function

    ''' <summary>
    ''' A Sub, so nothing comes back from the inner EnableModeration. callerUserId has no internal
    ''' admin default here.
    ''' </summary>
    Public Sub EnableModeration(ByVal objectId As Long, ByVal objectType As Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType, ByVal callerUserId As Long)
        Try
            Me.messageBoardAPI = Me.MessageBoardAPIInstance
            Me.messageBoardAPI.EnableModeration(objectId, objectType, callerUserId)
        Finally
            Me.restoreActualUserID(CmsApi.InstanceType.MessageBoard)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors EnableModeration: the same three values in the same order, with no return value.
    ''' </summary>
    Public Sub DisableModeration(ByVal objectId As Long, ByVal objectType As Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType, ByVal callerUserId As Long)
        Try
            Me.messageBoardAPI = Me.MessageBoardAPIInstance
            Me.messageBoardAPI.DisableModeration(objectId, objectType, callerUserId)
        Finally
            Me.restoreActualUserID(CmsApi.InstanceType.MessageBoard)
        End Try
    End Sub

    ''' <summary>
    ''' Takes no caller id. The moderation state is read from the inner API rather than supplied,
    ''' unlike the isModerated parameters the other members pass through.
    ''' </summary>
    Public Function IsModerated(ByVal objectId As Long, ByVal objectType As Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType) As Boolean
        Try
            Me.messageBoardAPI = Me.MessageBoardAPIInstance
            Return Me.messageBoardAPI.IsModerated(objectId, objectType)
        Finally
            Me.restoreActualUserID(CmsApi.InstanceType.MessageBoard)
        End Try
    End Function

End Class
End Namespace
