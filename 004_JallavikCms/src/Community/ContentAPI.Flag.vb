Option Strict On
Option Explicit On

Imports System.Globalization
Imports System.Xml
Imports System.Xml.XPath
Imports System.Text
Imports System.Collections.ObjectModel
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Framework.Content
Imports Jallavik.Cms.Framework.Extensions
Imports Jallavik.Cms.Content.EkXslTransform
Imports Jallavik.Cms.Organization
Imports Jallavik.Cms.Workarea.ContentCommon.Requests


Namespace Community
#Region "MessageBoard"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Create an <see cref="T:Jallavik.Cms.Community.MessageBoardAPI" /> object.
    ''' </summary>
    ''' <example>
    ''' <code>
    ''' Dim oApi As New Jallavik.Cms.Community.MessageBoardAPI
    ''' </code>
    ''' </example>
    ''' -----------------------------------------------------------------------------
    Public Class MessageBoardAPI
        Inherits CommonApi

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Adds a message to a message board. MessageText can contain 2000 characters at most.
        ''' </summary>
        ''' <param name="objectId">Type: <see cref="T:System.Int64" /><br /><br />The Id of the item to which the message board belongs, for example if this is a blog message board, then the objectId is blogId.</param>
        ''' <param name="objectType">Type: <see cref="T:Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType" /><br /><br />Message board Object type, eg,Blog, Calendar, Custom type, etc.</param>
        ''' <param name="messageText">Type: <see cref="T:System.String" /><br /><br />Text to be added to the message board.</param>
        ''' <param name="isModerated">Type: <see cref="T:System.Boolean" /><br /><br />If true, the entry must be moderated before being displayed.</param>
        ''' <param name="callerUserId">Type: <see cref="T:System.Int64" /><br /><br />User Id to be added to message board record as post author.</param>
        ''' -----------------------------------------------------------------------------
        Public Function AddMessageBoardEntry(ByVal objectId As Int64, ByVal objectType As EkEnumeration.MessageBoardObjectType, ByVal messageText As String, ByVal isModerated As Boolean, ByVal callerUserId As Int64) As MessageBoardData
            ' No length check is made here on messageText, and the text is passed as given.
            Return EkMessageBoardRef.CreateMessageBoardRecord(objectId, objectType, messageText, isModerated, callerUserId)
        End Function
        ''' -----------------------------------------------------------------------------
        ''' <summary>
        '''  Retrieves message for a given message board with a specific Id. 
        ''' </summary>
        ''' <param name="MessageId">Type: <see cref="T:System.Int64" /><br /><br />Messageboard Entry Id.</param>
        ''' <param name="objectId">Type: <see cref="T:System.Int64" /><br /><br />Message board object Id, this can be id of blog, calendar,custom type item to which message board belongs.</param>
        ''' <param name="objectType">Type: <see cref="T:Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType" /><br /><br />Message board object Type, eg,Blog, Calendar, Custom type, etc.</param>
        ''' <param name="isModerated">Type: <see cref="T:System.Boolean" /></param>
        ''' <param name="callerUserId">Type: <see cref="T:System.Int64" /></param>
        ''' <returns>Type: <see cref="T:Jallavik.Cms.MessageBoardData" /><br /><br />Messageboard Entry that matches search criteria.</returns>
        ''' -----------------------------------------------------------------------------
        Public Function GetMessageBoardEntry(ByVal MessageId As Int64, ByVal objectId As Int64, ByVal objectType As EkEnumeration.MessageBoardObjectType, ByVal isModerated As Boolean, ByVal callerUserId As Int64) As MessageBoardData
            Return EkMessageBoardRef.GetMessageBoardEntry(MessageId, objectId, objectType, isModerated, callerUserId)
        End Function

        ''' <summary>
        '''   Return all messages in a message board
        ''' </summary>
        ''' <param name="ObjectId">object on which the message board is displayed</param>
        ''' <param name="ObjectType">Type of the object on which the message board is diisplayed</param>
        ''' <param name="paging">For paging parameters</param>
        ''' <param name="callerUserId">Id of the calling user</param>
        ''' <param name="isModerated">If the message board is modrated or not</param>
        ''' <returns>Collection of message board entries</returns>
        Public Function GetAllMessageBoardEntries(ByVal ObjectId As Int64, ByVal ObjectType As EkEnumeration.MessageBoardObjectType, ByVal paging As PagingInfo, ByVal callerUserId As Int64, ByVal isModerated As Boolean) As Collection(Of MessageBoardData)
            ' Entries always come back by DateCreated descending, so the newest are first. The
            ' caller controls only paging.
            Return EkMessageBoardRef.GetMessageBoardEntries(ObjectId, ObjectType, EkEnumeration.MessageBoardOrderBy.DateCreated, EkEnumeration.OrderByDirection.Descending, paging, isModerated, callerUserId)
        End Function

        ''' <summary>
        ''' This uses the same newest-first ordering as GetAllMessageBoardEntries, restricted to
        ''' entries by UserIdToSelect. callerUserId is the requesting user, not the author filter.
        ''' </summary>
        Public Function GetAllMessageBoardEntriesByUser(ByVal ObjectId As Int64, ByVal ObjectType As EkEnumeration.MessageBoardObjectType, ByVal UserIdToSelect As Int64, ByVal paging As PagingInfo, ByVal callerUserId As Int64, ByVal isModerated As Boolean) As Collection(Of MessageBoardData)
            Return EkMessageBoardRef.GetMessageBoardEntries(ObjectId, ObjectType, UserIdToSelect, EkEnumeration.MessageBoardOrderBy.DateCreated, EkEnumeration.OrderByDirection.Descending, paging, isModerated, callerUserId)
        End Function

        ''' <summary>
        '''   Returns the number of records for the specific message board.
        ''' </summary>
        ''' <param name="ObjectId">object on which the message board is displayed</param>
        ''' <param name="ObjectType">Type of the object on which the message board is diisplayed</param>
        ''' <param name="isModerated">If the message board is modrated or not</param>
        ''' <returns>Number of records displayed in the message board</returns>
        Public Function GetRecordCount(ByVal ObjectId As Int64, ByVal ObjectType As EkEnumeration.MessageBoardObjectType, ByVal callerUserId As Int64, ByVal isModerated As Boolean) As Integer
            ' CType on a Boolean follows VB rules, so True becomes -1 and False becomes 0 in the
            ' third argument. The fourth argument is True for any nonzero caller id, so a caller
            ' id of 0 is the only one that yields False.
            Return EkMessageBoardRef.GetRecordCount(ObjectId, ObjectType, CType(isModerated, Int64), (Not callerUserId = 0))
        End Function
        ''' <summary>
        ''' This has the same body as GetRecordCount, with the same Boolean to -1/0 conversion and
        ''' the same nonzero-caller test.
        ''' </summary>
        Public Function GetRowCount(ByVal ObjectId As Int64, ByVal ObjectType As EkEnumeration.MessageBoardObjectType, ByVal callerUserId As Int64, ByVal isModerated As Boolean) As Integer
            Return EkMessageBoardRef.GetRecordCount(ObjectId, ObjectType, CType(isModerated, Int64), (Not callerUserId = 0))
        End Function

        ''' <summary>
        ''' Get replies for a message
        ''' </summary>
        Public Function GetMessageReplies(ByVal messageId As Int64, ByVal callerUserId As Int64, ByVal isModerated As Boolean) As Collection(Of MessageBoardData)
            ' The argument order here is isModerated then callerUserId, the reverse of this
            ' method's own parameter order, so keep them paired by name when editing.
            Return EkMessageBoardRef.GetMessageReplies(messageId, isModerated, callerUserId)
        End Function

        ''' <summary>
        ''' Get a collection of all unmoderated messages from a message board for a specific object.
        ''' </summary>
        ''' <param name="ObjectId">ID of the message board's parent object.</param>
        ''' <param name="ObjectType">Type of parent object.</param>
        ''' <param name="paging">For paging parameters</param>
        ''' <returns>Collection of message board entries</returns>
        ''' <remarks>Permissions are verified by Admin(Permssion) or minimum Community Moderator rights.</remarks>
        Public Function GetUnApprovedList(ByVal ObjectId As Int64, ByVal ObjectType As EkEnumeration.MessageBoardObjectType, ByVal paging As PagingInfo, ByVal callerUserId As Int64) As Collection(Of MessageBoardData)
            Return EkMessageBoardRef.GetUnApprovedList(ObjectId, ObjectType, paging, callerUserId)
        End Function

        ''' <summary>
        ''' Get a collection of all unmoderated messages from a message board of a specific object type.
        ''' </summary>
        ''' <param name="ObjectType">Type of parent objects.</param>
        ''' <param name="paging">For paging parameters</param>
        ''' <returns>Collection of message board entries</returns>
        ''' <remarks>Permissions are verified by Admin(Permssion) or minimum Community Moderator rights.</remarks>
        Public Function GetUnApprovedList(ByVal ObjectType As EkEnumeration.MessageBoardObjectType, ByVal paging As PagingInfo, ByVal callerUserId As Int64) As Collection(Of MessageBoardData)
            Return EkMessageBoardRef.GetUnApprovedList(ObjectType, paging, callerUserId)
        End Function

        ''' <summary>
        ''' Get a collection of all unmoderated messages from a message board.
        ''' </summary>
        ''' <param name="paging">For paging parameters</param>
        ''' <returns>Collection of message board entries</returns>
        ''' <remarks>Permissions are verified by Admin(Permssion) or minimum Community Moderator rights.</remarks>
        Public Function GetUnApprovedList(ByVal paging As PagingInfo, ByVal callerUserId As Int64) As Collection(Of MessageBoardData)
            Return EkMessageBoardRef.GetUnApprovedList(paging, callerUserId)
        End Function

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Single message board entry.
        ''' </summary>
        ''' <param name="MessageId">Type: <see cref="T:System.Int64" /><br /><br />ID of messageboard entry.</param>
        ''' <param name="isModerated">Type: <see cref="T:System.Boolean" /></param>
        ''' <param name="callerUserId">Type: <see cref="T:System.Int64" /></param>
        ''' <returns>Type: <see cref="T:Jallavik.Cms.MessageBoardData" /><br /><br />Messageboard Entry for given Item Ids.</returns>
        ''' -----------------------------------------------------------------------------
        Public Function GetMessageBoardEntry(ByVal MessageId As Int64, ByVal isModerated As Boolean, ByVal callerUserId As Int64) As MessageBoardData
            ' This overload identifies the entry by MessageId alone, with no object id or type.
            Return EkMessageBoardRef.GetMessageBoardEntry(MessageId, isModerated, callerUserId)
        End Function

        ''' <summary>
        ''' Delete a single message entry for deleting a user's reply&#xD;&#xA;
        ''' </summary>
        ''' <param name="objectId">Object on which the message board is attached</param>
        ''' <param name="objectType">Type of the object on which the message board is attached</param>
        ''' <param name="isModerated">is the message board moderated</param>
        ''' <param name="callerUserId">id of the user making the request</param>
        ''' <returns>BOolean indicating success (true) or otherwise (false)</returns>
        Public Function DeleteMessageBoardEntry(ByVal messageId As Int64, ByVal ObjectId As Int64, ByVal ObjectType As EkEnumeration.MessageBoardObjectType, ByVal isModerated As Boolean, ByVal callerUserId As Int64) As Boolean
            ' messageId and the object id and type are all passed on, so the entry is addressed
            ' within the given object's board.
            Return EkMessageBoardRef.DeleteMessageBoardRecord(messageId, ObjectId, ObjectType, isModerated, callerUserId)
        End Function

        ''' <summary>
        ''' Deletes the entries for the given object
        ''' </summary>
        ''' <param name="ObjectId">object on which the message board is attached</param>
        ''' <param name="ObjectType">Type of the object on which the message board is attached</param>
        ''' <returns>BOolean indicating success (true) or otherwise (false)</returns>
        Public Function DeleteMessageBoardEntries(ByVal ObjectId As Int64, ByVal ObjectType As EkEnumeration.MessageBoardObjectType, ByVal isModerated As Boolean, ByVal callerUserId As Int64) As Boolean
            ' The overload without a user argument deletes every user's entries; the caller's id
            ' fills only the caller argument. DeleteMessageBoardEntriesByUser uses the other overload with a
            ' separate userId in the user position.
            Return EkMessageBoardRef.DeleteMessageBoardRecords(ObjectId, ObjectType, isModerated, callerUserId)
        End Function

        ''' <summary>
        ''' Deletes the entries for the given object by user
        ''' </summary>
        ''' <param name="ObjectId">object on which the message board is attached</param>
        ''' <param name="ObjectType">Type of the object on which the message board is attached</param>
        ''' <param name="userId">ID of user, whose entries are to be deleted</param>
        ''' <returns>BOolean indicating success (true) or otherwise (false)</returns>
        Public Function DeleteMessageBoardEntriesByUser(ByVal ObjectId As Int64, ByVal ObjectType As EkEnumeration.MessageBoardObjectType, ByVal userId As Int64, ByVal isModerated As Boolean, ByVal callerUserId As Int64) As Boolean
            ' Unlike DeleteMessageBoardEntries, the user whose entries are removed is given
            ' separately from the caller.
            Return EkMessageBoardRef.DeleteMessageBoardRecords(ObjectId, ObjectType, userId, isModerated, callerUserId)
        End Function

        ''' <summary>
        ''' Delete Messages.
        ''' </summary>
        ''' <param name="MessageIdList">Type: <see cref="T:System.Collections.Generic.List" /><br /><br />List of Message ids that are to be deleted.</param>
        ''' <param name="callerUserId">Type: <see cref="T:System.Int64" /></param>
        Public Sub DeleteMessages(ByVal MessageIdList As List(Of Int64), ByVal callerUserId As Int64)
            EkMessageBoardRef.DeleteMessages(MessageIdList, callerUserId)
        End Sub

        Public Function UpdateMessageText(ByVal messageId As Int64, ByVal objectId As Int64, ByVal objectType As EkEnumeration.MessageBoardObjectType, ByVal messageText As String, ByVal isModerated As Boolean, ByVal callerUserId As Int64) As MessageBoardData
            Return EkMessageBoardRef.UpdateMessageText(messageId, objectId, objectType, messageText, isModerated, callerUserId)
        End Function

        ''' <summary>
        '''   Approves the message given 'messageId'.
        ''' </summary>
        ''' <param name="messageId">Message board entry to be approved.</param>
        ''' <param name="objectId">Object on which its message board should be approved</param>
        ''' <param name="objectType">Type of the object on which the message board should be approved</param>
        ''' <param name="callerUserId">Id of the caller.</param>
        ''' <returns>Message board data corresponding to the specified message</returns>
        Public Function ApproveMessage(ByVal messageId As Int64, ByVal objectId As Int64, ByVal objectType As EkEnumeration.MessageBoardObjectType, ByVal isModerated As Boolean, ByVal callerUserId As Int64) As MessageBoardData
            Return EkMessageBoardRef.ApproveMessage(messageId, objectId, objectType, isModerated, callerUserId)
        End Function

        ''' <summary>
        '''   Approves all the messages listed in 'MessageIdList'.
        ''' </summary>
        ''' <param name="MessageIdList">
        ''' <para>Type: <see cref="T:System.Collections.Generic.List" />
        ''' </para>
        '''   <br /><br />Collection of message board ids to be approved.</param>
        ''' <param name="callerUserId">Id of the user concerned</param>
        ''' <remarks>MessageBoard will verify user privileges(admin or moderator) before processing</remarks>
        Public Sub ApproveMessages(ByVal MessageIdList As List(Of Int64), ByVal callerUserId As Int64)
            ' This overload takes only ids and the caller. Per its remarks, privileges are checked
            ' further down.
            EkMessageBoardRef.ApproveMessages(MessageIdList, callerUserId)
        End Sub

        ''' <summary>
        '''   Approves all the messages listed in 'MessageIdList'.
        ''' </summary>
        ''' <param name="MessageIdList">Collection of message board ids to be approved.</param>
        ''' <param name="ObjectId">Id of the message board's parent object.</param>
        ''' <param name="ObjectType">Type of parent object.</param>
        ''' <param name="callerUserId">Id of the current user.</param>
        ''' <remarks>Application is responsible to provide user authorization</remarks>
        Public Sub ApproveMessages(ByVal MessageIdList As List(Of Int64), ByVal ObjectId As Int64, ByVal ObjectType As EkEnumeration.MessageBoardObjectType, ByVal callerUserId As Int64)
            ' Per its remarks, the application must authorize the caller before using this
            ' overload.
            EkMessageBoardRef.ApproveMessages(MessageIdList, ObjectId, ObjectType, callerUserId)
        End Sub

        ''' <summary>
        '''   Approves all the messages in a message board for the given object.
        ''' </summary>
        ''' <param name="ObjectId">Id of the message board's parent object.</param>
        ''' <param name="ObjectType">Type of parent object.</param>
        ''' <param name="callerUserId">Id of the current user.</param>
        ''' <remarks>Application is responsible to provide user authorization</remarks>
        Public Sub ApproveMessages(ByVal ObjectId As Int64, ByVal ObjectType As EkEnumeration.MessageBoardObjectType, ByVal callerUserId As Int64)
            ' This approves every message on the object's board, not a chosen list.
            EkMessageBoardRef.ApproveMessages(ObjectId, ObjectType, callerUserId)
        End Sub

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Check whether a specific user has Admin role for the message board attached to the object
        ''' </summary>
        ''' <param name="objectId">Object on which the message board is displayed</param>
        ''' <param name="objectType">Type of the object on which the message board is displayed</param>
        ''' <param name="userId">Id of the user whose role is being determined</param>
        ''' <returns>Boolean value indicating whether user is Admin(true) or not(false)</returns>
        ''' <remarks>Caller user's role is validated against Admin(Permission) or minimum Community Moderator</remarks>
        ''' -----------------------------------------------------------------------------
        Public Function IsUserMessageBoardAdmin(ByVal objectId As Int64, ByVal objectType As EkEnumeration.MessageBoardObjectType, ByVal userId As Int64) As Boolean
            Return EkMessageBoardRef.IsUserMessageBoardAdmin(objectId, objectType, userId)
        End Function

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Determines if a caller's input appears to be spam.
        ''' </summary>
        ''' <param name="objectId">Object ID</param>
        ''' <param name="objectType">Object Type</param>
        ''' <param name="userId">User ID</param>
        ''' <param name="messageText">Input to be examined as spam</param>
        ''' <param name="spamControlType">Type of spam control</param>
        ''' <param name="interval">How often posting occurs</param>
        ''' <returns>Whether interaction is APPEARS to be spam (result not definitive)</returns>
        ''' -----------------------------------------------------------------------------
        Public Function IsSpam(ByVal objectId As Int64, ByVal objectType As EkEnumeration.MessageBoardObjectType, ByVal userId As Int64, ByVal messageText As String, ByVal spamControlType As EkEnumeration.MessageBoardSpamControlType, ByVal interval As Integer) As Boolean
            Return EkMessageBoardRef.IsSpam(objectId, objectType, userId, messageText, spamControlType, interval)
        End Function

        ''' <summary>
        '''   Enable Moderation
        ''' </summary>
        ''' <param name="objectId">Type: <see cref="T:System.Int64" /><br /><br />ID of the object.</param>
        ''' <param name="objectType">Type: <see cref="T:Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType" /><br /><br />Type of an object to be moderated.</param>
        ''' <param name="callerUserId">Type: <see cref="T:System.Int64" /></param>
        Public Sub EnableModeration(ByVal objectId As Int64, ByVal objectType As EkEnumeration.MessageBoardObjectType, ByVal callerUserId As Int64)
            EkMessageBoardRef.EnableModeration(objectId, objectType, callerUserId)
        End Sub

        ''' <summary>
        '''   Disable Moderation
        ''' </summary>
        ''' <param name="objectId">Type: <see cref="T:System.Int64" /><br /><br />ID of the object.</param>
        ''' <param name="objectType">Type: <see cref="T:Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType" /><br /><br />Type of an object to be moderated.</param>
        ''' <param name="callerUserId">Type: <see cref="T:System.Int64" /></param>
        Public Sub DisableModeration(ByVal objectId As Int64, ByVal objectType As EkEnumeration.MessageBoardObjectType, ByVal callerUserId As Int64)
            EkMessageBoardRef.DisableModeration(objectId, objectType, callerUserId)
        End Sub
        ''' <summary>
        ''' Get Moderation
        ''' </summary>
        ''' <param name="objectId">Type: <see cref="T:System.Int64" /><br /><br />ID of the object.</param>
        ''' <param name="objectType">Type: <see cref="T:Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType" /><br /><br />Type of an object to be moderated.</param>
        Public Function IsModerated(ByVal objectId As Int64, ByVal objectType As EkEnumeration.MessageBoardObjectType) As Boolean
            Return EkMessageBoardRef.IsModerated(objectId, objectType)
        End Function

        ''' <summary>
        '''   Moderate or not
        ''' </summary>
        ''' <param name="objectId">Type: <see cref="T:System.Int64" /><br /><br />ID of the object.</param>
        ''' <param name="objectType">Type: <see cref="T:Jallavik.Cms.Common.EkEnumeration.MessageBoardObjectType" /><br /><br />Type of an object to be moderated.</param>
        ''' <param name="callerUserId">Type: <see cref="T:System.Int64" /></param>
        ''' <param name="value">Type: <see cref="T:System.Boolean" /><br /><br />Moderation value.</param>
        ''' <remarks>Only moderator can Add,update or delete it.</remarks>
        Public Sub Moderate(ByVal objectId As Int64, ByVal objectType As EkEnumeration.MessageBoardObjectType, ByVal callerUserId As Int64, ByVal value As Boolean)
            ' True turns moderation on and False turns it off, with the same calls as
            ' EnableModeration and DisableModeration.
            If value Then
                EkMessageBoardRef.EnableModeration(objectId, objectType, callerUserId)
            Else
                EkMessageBoardRef.DisableModeration(objectId, objectType, callerUserId)
            End If
        End Sub

    End Class

#End Region


#Region "ContentFlagging"
    ''' <summary>
    ''' Each public method here wraps one EkContentRef call and hands any exception to
    ''' EkException.ThrowException. Methods with return values start from 0 or Nothing, and return
    ''' that value when the call fails and ThrowException returns.
    ''' </summary>
    Public Class FlaggingAPI
        Inherits CommonApi

#Region "AddEditFlagging"

        'Add one entry in the tbl_flag_per_content 
        Public Sub AssignFlagToContent(ByVal contentid As Int64, ByVal flagid As Int64)
            Try
                EkContentRef.AssignFlagToContent(contentid, flagid)
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Update 1,.. n entries in the ObjectFlag table depending in the number of flags
        ''' </summary>
        ''' <remarks>
        ''' UniqueId of ObjectFlag table should be passed in. if there are n entries of a content then all would be updated.
        ''' </remarks>
        Public Sub UpdateFlagObject(ByVal objectFlag As ObjectFlagData)
            Try
                ' Per the remarks, ObjectFlagData must carry the table's unique id, and every
                ' matching entry of that content is updated.
                EkContentRef.UpdateFlagObject(objectFlag)
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try
        End Sub

        ''' <summary>
        ''' deletes 1 entry by unqiueid.
        ''' </summary>
        Public Sub RemoveFlagObject(ByVal flaguniqueid As Int64)
            Try
                EkContentRef.RemoveFlagObject(flaguniqueid)
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Delete all flag records by object id and created date.
        ''' </summary>
        Public Sub PurgeFlagEntries(ByVal objectid As Int64, ByVal startDate As Date, ByVal endDate As Date)
            Try
                ' Records for objectid created between startDate and endDate are deleted.
                EkContentRef.PurgeFlagEntries(objectid, startDate, endDate)
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Insert a record into the objectflag table.   Returns the unique id of the record
        ''' </summary>
        ''' <remarks>Objectflag requires: ObjectId, UserId, ObjectType, FlagId, SiteId, DateCreated</remarks>
        Public Function AddFlagObject(ByVal objectFlag As ObjectFlagData) As Int64
            ' If ThrowException returns instead of throwing, the method returns this initial 0
            ' rather than a record id.
            Dim uniqueid As Int64 = 0
            Try
                ' Per the remarks, ObjectId, UserId, ObjectType, FlagId, SiteId and DateCreated
                ' must be set on objectFlag before this call.
                uniqueid = EkContentRef.AddFlagObject(objectFlag)
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try
            Return uniqueid
        End Function

        ''' <summary>
        ''' This function returns the flagging history for the object.
        ''' </summary>
        Public Function GetContentFlagData(ByVal contentId As Int64, ByVal visitorId As String) As ContentFlagData
            Dim cfData As ContentFlagData = Nothing
            Try
                ' A user id of 0 is passed, so only the visitor id is supplied to identify the
                ' flagger.
                cfData = EkContentRef.GetContentFlagData(contentId, 0, visitorId)
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try
            Return cfData
        End Function

        ''' <summary>
        ''' Return one record by contentid, userid
        ''' </summary>
        Public Function GetContentFlagData(ByVal contentId As Int64, ByVal userId As Int64) As ContentFlagData
            Dim cfData As ContentFlagData = Nothing
            Try
                ' String.Empty is passed for the visitor id, so only the user id is supplied to
                ' identify the flagger.
                cfData = EkContentRef.GetContentFlagData(contentId, userId, String.Empty)
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try
            Return cfData
        End Function

        ''' <summary>
        ''' Return one record by contentid, userid and/or visitor id
        ''' </summary>
        Public Function GetContentFlagData(ByVal contentId As Int64, ByVal userId As Int64, ByVal visitorId As String) As ContentFlagData
            Dim cfData As ContentFlagData = Nothing
            Try
                cfData = EkContentRef.GetContentFlagData(contentId, userId, visitorId)
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try
            Return cfData
        End Function

        ''' <summary>
        ''' The languageId is passed with the ids. GetContentFlagXml supplies 0 when no "languageid"
        ''' attribute is given.
        ''' </summary>
        Public Function GetContentFlagData(ByVal contentId As Int64, ByVal userId As Int64, ByVal visitorId As String, ByVal languageId As Int32) As ContentFlagData
            Dim cfData As ContentFlagData = Nothing
            Try
                cfData = EkContentRef.GetContentFlagData(contentId, userId, visitorId, languageId)
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try
            Return cfData
        End Function

        ''' <summary>
        ''' Return all records by contentid in the folder. If folderid is zero, then all regardless of folders
        ''' </summary>
        Public Function GetAllFlagEntries(ByVal FolderId As Int64, ByVal ContentID As Int64, ByVal top As Integer, ByVal startDate As Date, ByVal endDate As Date, ByRef totalFlags As Integer) As ContentFlagData()
            Dim cdataArray As ContentFlagData() = Nothing
            Try
                Dim fRequest As New FlagRequest
                fRequest.Top = top
                fRequest.ObjectId = ContentID
                fRequest.StartDate = startDate
                fRequest.EndDate = endDate
                ' The summary states that a FolderId of 0 returns entries regardless of folder.
                fRequest.FolderId = FolderId
                cdataArray = EkContentRef.GetAllFlagEntries(fRequest)
                ' totalFlags is read from the request only after GetAllFlagEntries returns. If the
                ' call throws first, the ByRef argument keeps whatever value the caller passed in.
                totalFlags = fRequest.RecordsAffected
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try
            Return cdataArray
        End Function

        ''' <summary>
        ''' Return all records by contentid
        ''' </summary>
        Public Function GetAllFlagEntries(ByVal ContentID As Int64, ByVal top As Integer, ByVal startDate As Date, ByVal endDate As Date, ByRef totalFlags As Integer) As ContentFlagData()
            Dim cdataArray As ContentFlagData() = Nothing
            Try
                Dim fRequest As New FlagRequest
                fRequest.Top = top
                fRequest.ObjectId = ContentID
                fRequest.StartDate = startDate
                fRequest.EndDate = endDate
                cdataArray = EkContentRef.GetAllFlagEntries(fRequest)
                totalFlags = fRequest.RecordsAffected
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try
            Return cdataArray
        End Function

        ''' <summary>
        ''' Return all records by date range
        ''' </summary>
        Public Function GetAllFlagEntries(ByVal top As Integer, ByVal startDate As Date, ByVal endDate As Date, ByRef totalFlags As Integer) As ContentFlagData()
            ' ObjectId and FolderId are not set here, so the request carries only Top and the date
            ' range, with the other fields left at FlagRequest defaults.
            Dim cdataArray As ContentFlagData() = Nothing
            Try
                Dim fRequest As New FlagRequest
                fRequest.Top = top
                fRequest.StartDate = startDate
                fRequest.EndDate = endDate
                cdataArray = EkContentRef.GetAllFlagEntries(fRequest)
                totalFlags = fRequest.RecordsAffected
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try
            Return cdataArray
        End Function

        ''' <summary>
        '''  Return only one record by Id
        ''' </summary>
        Public Function GetFlagDataById(ByVal entryid As Int64) As ContentFlagData
            Dim cfData As ContentFlagData = Nothing
            Try
                cfData = EkContentRef.GetFlagDataById(entryid)
            Catch ex As Exception
                EkException.ThrowException(ex)
            End Try
            Return cfData
        End Function

        ''' <summary>
        '''  Return only one records by folderid
        ''' </summary>
        Public Function GetDefaultFolderFlagDef(ByVal folderid As Int64) As FolderFlagDefData
            Dim ffData As FolderFlagDefData
            Try
                ffData = EkContentRef.GetDefaultFolderFlagDef(folderid)
            Catch ex As Exception
                EkException.ThrowException(ex)
                ' This assignment runs only if ThrowException returns. In that case the caller
                ' gets Nothing.
                ffData = Nothing
            End Try
            Return ffData
        End Function


        ''' <summary>
        ''' GetFlaggedRank
        ''' </summary>
        Public Function GetFlaggedRank(ByVal ObjectId As Int64) As FlaggedRankData()
            Dim RankDataArr As FlaggedRankData()
            Try
                RankDataArr = EkContentRef.GetFlaggedRank(ObjectId)
            Catch ex As Exception
                EkException.ThrowException(ex)
                ' This runs only if ThrowException returns, in which case the caller gets Nothing
                ' instead of an array.
                RankDataArr = Nothing
            End Try
            Return RankDataArr
        End Function

        ''' <summary>
        ''' CustomParams is read for "languageid", "flagtext" and "flagimage" and written with
        ''' "xml". The returned string is the same XML that gets stored.
        ''' </summary>
        Public Function GetContentFlagXml(ByVal contentId As Int64, ByVal userId As Int64, ByVal visitorId As String, ByRef CustomParams As CustomAttributeList) As String
            Dim flagXml As String = String.Empty
            Dim flagdata As ContentFlagData = Nothing
            Dim FlagText As String = ""
            Dim FlagImage As String = ""
            Dim languageId As Int32 = 0

            ' The languageid value is converted with CType, so it must be convertible to Int32, or
            ' the conversion throws before any flag data is read. When it is absent, languageId
            ' stays 0.
            If CustomParams.GetItemByName("languageid").DoesAtrributeExist Then
                languageId = CType(CustomParams.GetItemByName("languageid").Value, Int32)
            End If
            flagdata = GetContentFlagData(contentId, userId, visitorId, languageId)
            If CustomParams.GetItemByName("flagtext").DoesAtrributeExist Then
                FlagText = CType(CustomParams.GetItemByName("flagtext").Value, String)
            End If
            If CustomParams.GetItemByName("flagimage").DoesAtrributeExist Then
                FlagImage = CType(CustomParams.GetItemByName("flagimage").Value, String)
            End If
            ' flagdata, its FlagDefinition and FlagDefinition.Items must all be non-null here,
            ' since they are dereferenced without a check. An empty Items array makes the loop run
            ' zero times.
            For itemIndx As Integer = 0 To flagdata.FlagDefinition.Items.Length - 1
                ' Item names are HTML-decoded in place on the returned data before serialization,
                ' so the XML carries plain names that the stylesheet then writes as option text.
                flagdata.FlagDefinition.Items(itemIndx).Name = EkFunctions.HtmlDecode(flagdata.FlagDefinition.Items(itemIndx).Name)
            Next
            flagXml = flagdata.ToXmlString
            ' String.Replace changes every "<Id>" in the serialized data, so FlagText and
            ' FlagImage land before each such tag. The XSLT reads them as ContentFlagData/FlagText
            ' and ContentFlagData/FlagImage, so the root's own Id must be among the matches. The
            ' match is case-sensitive, so item tags written "<ID>", which the XSLT selects, are
            ' left alone. Both values are HTML-encoded so that text such as "a<b" cannot break the
            ' XML.
            flagXml = flagXml.Replace("<Id>", "<FlagText>" & EkFunctions.HtmlEncode(FlagText) & "</FlagText><FlagImage>" & EkFunctions.HtmlEncode(FlagImage) & "</FlagImage><Id>")
            ' CustomParams is ByRef, and the built XML is stored under "xml". The key is added
            ' first when missing, so the caller sees the XML after the call.
            If Not CustomParams.GetItemByName("xml").DoesAtrributeExist Then CustomParams.Add("xml")
            CustomParams.GetItemByName("xml").Value = flagXml

            Return flagXml
        End Function


        ''' <summary>
        ''' contentID and scUniqueID are passed to the stylesheet builder only when the dropdown
        ''' stylesheet is chosen.
        ''' </summary>
        Public Function GetContentFlaggingString(ByVal contentID As Int64, ByVal scUniqueID As String, ByVal ShowMode As String, ByVal urlpath As String, ByVal urlparams As System.Collections.Specialized.NameValueCollection, ByRef CustomParams As CustomAttributeList) As String
            Dim sbFlaggingString As New System.Text.StringBuilder
            Dim ReturnString As String = ""

            ' Any "postback" attribute overrides the ShowMode argument with "addedit".
            If (CustomParams.GetItemByName("postback").DoesAtrributeExist) Then
                ShowMode = "addedit"
            End If
            Dim lShowMode As String = ShowMode.ToLower
            Dim viewerNotes As String = ""
            Dim userId As Int64 = 0
            ' The "visitorid" attribute supplies the visitor id that GetContentFlagXml uses. If it
            ' is absent, an empty string is passed.
            If CustomParams.GetItemByName("visitorid").DoesAtrributeExist Then
                viewerNotes = CType(CustomParams.GetItemByName("visitorid").Value, String)
            End If
            If CustomParams.GetItemByName("userid").DoesAtrributeExist Then
                ' The "userid" value is converted with CType to Int64, so it must be numeric. If
                ' the attribute is absent, userId stays 0.
                userId = CType(CustomParams.GetItemByName("userid").Value, Int64)
            End If
            ' GetContentFlagXml also writes the "xml" entry into CustomParams, so this call
            ' changes the caller's list before any transform runs.
            sbFlaggingString.Append(GetContentFlagXml(contentID, userId, viewerNotes, CustomParams))
            If CustomParams.GetItemByName("xslt").DoesAtrributeExist Then
                Dim xslt As String = CType(CustomParams.GetItemByName("xslt").Value, String)
                ' Only the name "dropdown with comments", in any letter case, is swapped for the
                ' generated stylesheet. Any other "xslt" value goes to TransformXsltPackage
                ' unchanged.
                If xslt.ToLower = "dropdown with comments" Then
                    xslt = ContentFlaggingXSLT(contentID, scUniqueID, xslt)
                End If
                ReturnString = TransformXsltPackage(sbFlaggingString.ToString, xslt, False)
                ' The stylesheet actually used is stored back under "xsl". For the dropdown case
                ' that is the generated markup rather than the name the caller supplied.
                If Not CustomParams.GetItemByName("xsl").DoesAtrributeExist Then CustomParams.Add("xsl")
                CustomParams.GetItemByName("xsl").Value = xslt
            Else
                ' With no "xslt" attribute, the raw flag XML is returned untransformed.
                ReturnString = sbFlaggingString.ToString
            End If

            Return ReturnString
        End Function

        ''' <summary>
        ''' This builds an XSLT 1.0 stylesheet as a string. The [[ekkey]], [[ekapppath]],
        ''' [[ekimgpath]], [[eklang]] and [[ekcontentid]] tokens are emitted literally, and this
        ''' method substitutes none of them.
        ''' </summary>
        Private Function ContentFlaggingXSLT(ByVal contentID As Int64, ByVal scUniqueID As String, ByVal xslt As String) As String
            Dim sb As New System.Text.StringBuilder

            Dim XSLTFile As String = xslt.ToLower
            sb.Append(" <xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform"">  ").Append(System.Environment.NewLine)
            sb.Append("   <xsl:template match=""/""> ").Append(System.Environment.NewLine)
            sb.Append(" <script type=""text/javascript"" src=""[[ekapppath]]java/flaggingdef.js""></script> ").Append(System.Environment.NewLine)
            sb.Append("     <input type=""hidden"" name=""[[ekkey]]ekrelected"" id=""[[ekkey]]ekrelected""> ").Append(System.Environment.NewLine)
            sb.Append("       <xsl:attribute name=""value""> ").Append(System.Environment.NewLine)
            sb.Append("         <xsl:choose> ").Append(System.Environment.NewLine)
            ' The hidden field takes myflag only when flagged is the string '1'. Any other value,
            ' including a missing element, produces 0.
            sb.Append("           <xsl:when test=""ContentFlagData/flagged='1'""><xsl:value-of select=""ContentFlagData/myflag""/></xsl:when> ").Append(System.Environment.NewLine)
            sb.Append("           <xsl:otherwise>0</xsl:otherwise> ").Append(System.Environment.NewLine)
            sb.Append("         </xsl:choose> ").Append(System.Environment.NewLine)
            sb.Append("       </xsl:attribute> ").Append(System.Environment.NewLine)
            sb.Append("     </input> ").Append(System.Environment.NewLine)
            sb.Append("     <input type=""hidden"" name=""ekkey"" id=""ekkey"" value=""[[ekkey]]"" /> ").Append(System.Environment.NewLine)
            sb.Append("     <input type=""hidden"" name=""[[ekkey]]_lang"" id=""[[ekkey]]_lang"" value=""[[eklang]]"" /> ").Append(System.Environment.NewLine)
            sb.Append("     <input type=""hidden"" name=""ekapppath"" id=""ekapppath"" value=""[[ekapppath]]"" /> ").Append(System.Environment.NewLine)
            sb.Append("     <input type=""hidden"" name=""ekimgpath"" id=""ekimgpath"" value=""[[ekimgpath]]"" /> ").Append(System.Environment.NewLine)
            sb.Append("     <input type=""hidden"" name=""[[ekkey]]_israted"" id=""[[ekkey]]_israted""> ").Append(System.Environment.NewLine)
            sb.Append("       <xsl:attribute name=""value""> ").Append(System.Environment.NewLine)
            sb.Append("         <xsl:choose> ").Append(System.Environment.NewLine)
            ' This mirrors the field above, giving 1 when flagged is '1' and 0 otherwise.
            sb.Append("           <xsl:when test=""ContentFlagData/flagged='1'"">1</xsl:when> ").Append(System.Environment.NewLine)
            sb.Append("           <xsl:otherwise>0</xsl:otherwise> ").Append(System.Environment.NewLine)
            sb.Append("         </xsl:choose> ").Append(System.Environment.NewLine)
            sb.Append("       </xsl:attribute> ").Append(System.Environment.NewLine)
            sb.Append("     </input> ").Append(System.Environment.NewLine)
            sb.Append("     <input type=""hidden"" name=""[[ekkey]]ekcontentid"" id=""[[ekkey]]ekcontentid"" value=""[[ekcontentid]]"" /> ").Append(System.Environment.NewLine)
            sb.Append("      ").Append(System.Environment.NewLine)
            sb.Append("     <div id=""[[ekkey]]_flagItPanel"" class=""flagitpanel"" style=""display:none;""> ").Append(System.Environment.NewLine)
            sb.Append("         <span class=""flagTopLabel""> ").Append(System.Environment.NewLine)
            ' Message text is inserted unescaped into the stylesheet. It must therefore be
            ' well-formed XML text, because a bare "&" or "<" would stop the stylesheet from
            ' loading.
            sb.Append("           " & EkMsgRef.GetMessage("lbl flag control top") & " ").Append(System.Environment.NewLine)
            sb.Append("         </span> ").Append(System.Environment.NewLine)
            sb.Append("         <br /> ").Append(System.Environment.NewLine)
            sb.Append("         <span class=""flagDesc""> ").Append(System.Environment.NewLine)
            sb.Append("           " & EkMsgRef.GetMessage("lbl flag control desc") & " ").Append(System.Environment.NewLine)
            sb.Append("         </span> ").Append(System.Environment.NewLine)
            sb.Append("         <br/> ").Append(System.Environment.NewLine)
            sb.Append("         <select name=""[[ekkey]]_flagReason"" id=""[[ekkey]]_flagReason""> ").Append(System.Environment.NewLine)
            ' The placeholder option has an empty value, so clicking the flag button with no
            ' reason chosen passes "" to fhdlr.
            sb.Append("           <option value="""">(Select a reason)</option> ").Append(System.Environment.NewLine)
            sb.Append("           <xsl:for-each select=""ContentFlagData/FlagDefinition/Items/FlagItemData""> ").Append(System.Environment.NewLine)
            sb.Append("             <option> ").Append(System.Environment.NewLine)
            sb.Append("               <xsl:attribute name=""value""><xsl:value-of select=""ID""/></xsl:attribute> ").Append(System.Environment.NewLine)
            ' Each item's ID is compared with the root FlagId, so the reason already chosen is
            ' preselected. If nothing matches, the placeholder stays selected.
            sb.Append("               <xsl:if test=""/ContentFlagData/FlagId=ID""> ").Append(System.Environment.NewLine)
            sb.Append("                 <xsl:attribute name=""selected"">selected</xsl:attribute>   ").Append(System.Environment.NewLine)
            sb.Append("               </xsl:if> ").Append(System.Environment.NewLine)
            sb.Append("               <xsl:value-of select=""Name""/> ").Append(System.Environment.NewLine)
            sb.Append("             </option> ").Append(System.Environment.NewLine)
            sb.Append("           </xsl:for-each> ").Append(System.Environment.NewLine)
            sb.Append("         </select> ").Append(System.Environment.NewLine)
            sb.Append("         <br /> ").Append(System.Environment.NewLine)
            sb.Append("         <br /> ").Append(System.Environment.NewLine)
            sb.Append("         <span class=""standardLabel""> ").Append(System.Environment.NewLine)
            sb.Append("          " & EkMsgRef.GetMessage("lbl comments (optional)") & "<br />").Append(System.Environment.NewLine)
            sb.Append("         </span> ").Append(System.Environment.NewLine)
            ' The comment box is prefilled with the existing FlagComment, so a repeat visit edits
            ' the earlier comment.
            sb.Append("         <textarea name=""[[ekkey]]_flagMessage"" id=""[[ekkey]]_flagMessage"" cols=""40"" rows=""4"" ><xsl:value-of select=""ContentFlagData/FlagComment""/></textarea> ").Append(System.Environment.NewLine)
            sb.Append("         <br /> ").Append(System.Environment.NewLine)
            ' fhdlr receives the key token and the value of the option selected at click time. The
            ' flagging script provides the handler.
            sb.Append("         <a href=""javascript:fhdlr('[[ekkey]]', document.getElementById('[[ekkey]]_flagReason').options[document.getElementById('[[ekkey]]_flagReason').selectedIndex].value ,'click');"" class=""buttonD_92"">" & EkMsgRef.GetMessage("flag label") & "</a> ").Append(System.Environment.NewLine)
            sb.Append("         &#160;&#160;<a href=""javascript:toggleVisibility('[[ekkey]]_flagItPanel');"">" & EkMsgRef.GetMessage("close title") & "</a> ").Append(System.Environment.NewLine)
            sb.Append("       <div id=""[[ekkey]]flagItError"" class=""ekflagredText"" style=""display: none;""></div> ").Append(System.Environment.NewLine)
            sb.Append("       <div id=""[[ekkey]]flagItMsg"" class=""ekflagText"" style=""display: none;""></div> ").Append(System.Environment.NewLine)
            sb.Append("     </div> ").Append(System.Environment.NewLine)
            ' The link shows the image when FlagImage is non-empty. Otherwise it shows FlagText,
            ' and if that is also empty it shows the literal "Flag". These elements come from the
            ' Replace in GetContentFlagXml.
            sb.Append("     <a href=""javascript:toggleVisibility('[[ekkey]]_flagItPanel');"" name=""flag""><xsl:choose><xsl:when test=""ContentFlagData/FlagImage=''""><xsl:choose><xsl:when test=""ContentFlagData/FlagText=''"">Flag</xsl:when><xsl:otherwise><xsl:value-of select=""ContentFlagData/FlagText""/></xsl:otherwise></xsl:choose></xsl:when><xsl:otherwise><img border=""0""><xsl:attribute name=""src""><xsl:value-of select=""ContentFlagData/FlagImage""/></xsl:attribute></img></xsl:otherwise></xsl:choose></a> ").Append(System.Environment.NewLine)
            sb.Append("   </xsl:template> ").Append(System.Environment.NewLine)
            sb.Append(" </xsl:stylesheet> ").Append(System.Environment.NewLine)

            Return sb.ToString
        End Function

#End Region

#Region "Registration"

#End Region

    End Class


#End Region

End Namespace
