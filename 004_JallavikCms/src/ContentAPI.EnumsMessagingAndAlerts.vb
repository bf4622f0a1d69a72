Imports Jallavik.Cms.Search
Imports Jallavik.Cms.Common
Imports System
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Data.SqlClient
Imports Jallavik.Cms.DataIO
Imports System.Text.RegularExpressions
Imports Jallavik.Cms.ContentAPI
Imports Jallavik.Cms.Instrumentation
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Search.SearchFramework
Imports Jallavik.Cms.DataTransfer
Imports Jallavik.Cms.Interfaces.Context

Imports SearchContentProperty = Jallavik.Cms.Common.SearchContentProperty
Imports System.Text
Imports System.Linq

Partial Public Class ContentAPI
    Inherits Jallavik.Cms.CommonApi

#Region "enums"

    Public Enum PermissionRequestType As Integer
        All
        Assigned
        UnAssigned
    End Enum

    ''' <summary>
    ''' PermissionUserType is specific to the call GetUserPermissions which will be deleted any time soon
    ''' and should not be used going forward. 
    ''' </summary>
    Public Enum PermissionUserType As Integer
        All
        Cms
        Membership
    End Enum

    Public Enum PermissionResultType As Integer
        Common
        All
        Folder
        Content
        Task
    End Enum

    ''' <summary>
    ''' used to define the user and group permissions
    ''' </summary>
    Public Enum userPermissions As Integer
        ''' <summary>
        ''' Values are powers of two so they can be combined as flags, e.g. Add Or Edit = 3, Add
        ''' Or Edit Or View = 11.
        ''' </summary>
        None = 0
        Add = 1
        Edit = 2
        Delete = 4
        View = 8
        Admin = 16
        Read = 32
    End Enum
    ''' <summary>
    ''' Defines whether a result is for published or staged content.
    ''' </summary>
    Public Enum ContentResultType As Integer
        ''' <summary>
        ''' The numeric values are fixed explicitly, so reordering members does not change them.
        ''' </summary>
        Published = 0
        [Staged] = 1
    End Enum
    ''' <summary>
    ''' Defines whether a result is for a form or archive.
    ''' </summary>
    Public Enum FormResultType As Integer
        Form = 0
        Archive = 1
    End Enum


    ''' <summary>
    ''' Defines how the Graphic bar will be displayed.
    ''' </summary>
    Public Enum RatingGraphDisplayType As Integer
        Horizontal = 0
        Vertical = 1
        None = 2
    End Enum
#End Region

#Region "Messaging"

    ''' <summary>
    ''' Gets a count of unread private messages for user.
    ''' </summary>
    Public Function GetUnreadMessageCountForUser(ByVal userId As Int64) As Int32
        Dim message As Jallavik.Cms.Content.PrivateMessage = New Jallavik.Cms.Content.PrivateMessage(Me.RequestInformationRef)
        Try
            Return message.GetUnreadMessageCountForUser(userId)
        Catch ex As Exception
            GetUnreadMessageCountForUser = 0
            EkException.LogException(ex)
            Throw
        Finally
            message = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Gets a count of unread private messages for user performing the request.
    ''' </summary>
    Public Function GetUnreadMessageCountForCurrentUser() As Integer
        ' Uses the user id of the current request.
        Return GetUnreadMessageCountForUser(Me.RequestInformationRef.UserId)
    End Function
    ''' <summary>
    ''' Gets adjacent private messages (prev/next) for the specified message.
    ''' </summary>
    ''' <param name="userID">The userId who is requesting messages.</param>
    ''' <param name="messageID">The message that p/n shuold be gotten for.</param>
    ''' <param name="toUser">=True if we are comparing toUserId, = False if comparing fromUserID.</param>
    ''' <returns>True if the requester may access the messages.</returns>
    Public Function GetAjacentPrivateMessagesForUser(ByVal userID As Int64, ByVal messageID As Int64, ByVal toUser As Boolean, ByRef previousMsgID As Int64, ByRef nextMsgID As Int64) As Boolean
        Dim retValue As Boolean = False
        Dim message As Jallavik.Cms.Content.PrivateMessage = New Jallavik.Cms.Content.PrivateMessage(Me.RequestInformationRef)
        Try
            ' previousMsgID and nextMsgID are ByRef and are filled by this call.
            retValue = message.GetAjacentPrivateMessagesForUser(userID, messageID, toUser, previousMsgID, nextMsgID)
            Return retValue
        Catch ex As Exception
            retValue = False
            EkException.LogException(ex)
            Throw
        Finally
            message = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Gets adjacent private messages (prev/next) for the specified message.
    ''' Requests the information for the current user.
    ''' </summary>
    ''' <param name="messageID">The message whose P/N should be obtained.</param>
    ''' <param name="toUser">=True if we are comparing toUserId, = False if comparing fromUserID.</param>
    ''' <returns>True if the requester may access the messages.</returns>
    Public Function GetAjacentPrivateMessagesForCurrentUser(ByVal messageID As Int64, ByVal toUser As Boolean, ByRef previousMsgID As Int64, ByRef nextMsgID As Int64) As Boolean
        ' Uses the user id of the current request.
        Return GetAjacentPrivateMessagesForUser(Me.RequestInformationRef.UserId, messageID, toUser, previousMsgID, nextMsgID)
    End Function
#End Region

#Region "Subscription Alerts"
    ''' <summary>
    ''' Calls into the subscription subsystem to process alerts for the passed content.
    ''' </summary>
    Public Sub SendAlertForContent(ByVal ContentID As Int64)
        EkContentRef.NotifySubscriptionSubsystem(ContentID)
    End Sub
#End Region

    Public Sub SendMessageToGroup(ByVal GroupId As Int64, ByVal FromUserId As Int64, ByVal MessageText As String, ByVal Subject As String)
        Dim _messageApi As New Jallavik.Cms.Content.PrivateMessage(Me.RequestInformationRef)
        _messageApi.SendMessageToGroup(GroupId, FromUserId, MessageText, Subject)
    End Sub

    Public Function DistributeCommunityContent(contentId As Long, targetFolderId As Long, languageId As Integer) As Long
        ' Passes empty collections rather than Nothing, so the metadata update and taxonomy
        ' assignment still run with no items.
        Return DistributeCommunityContent(contentId, targetFolderId, languageId, New Collection(Of Long)(), New Collection(Of ContentMetaData)())
    End Function

    Public Function DistributeCommunityContent(contentId As Long, targetFolderId As Long, languageId As Integer, taxonomyIdCollection As IEnumerable(Of Long), metaDataCollection As IEnumerable(Of ContentMetaData)) As Long
        Dim savedLanguageId As Integer = Me.RequestInformationRef.ContentLanguage
        Try
            ' Every call below runs with languageId as the request's content language; the
            ' Finally block sets it back to the saved language whether the copy succeeds or
            ' throws.
            Me.RequestInformationRef.ContentLanguage = languageId

            Dim newContentId As Long = Me.EkContentRef.CopyContentByID(contentId, languageId, targetFolderId, True)
            ' Metadata and taxonomy are changed on the copy only between this check-out and
            ' the check-in below, and the copy is checked in before it is submitted for
            ' publication.
            Me.CheckOutContentById(newContentId)

            ' Nothing skips the metadata update; an empty collection still calls it.
            If metaDataCollection IsNot Nothing Then
                Me.UpdateContentMetaData(newContentId, metaDataCollection)
            End If

            ' Assign TaxonomyItems
            If taxonomyIdCollection IsNot Nothing Then
                ' Builds a comma-separated id list, e.g. ids 4, 9 and 12 give "4,9,12". An
                ' empty collection gives an empty string and AddTaxonomyItem is still called;
                ' Nothing skips the call.
                Dim taxonomyIds As New StringBuilder
                For Each taxonomyId As Long In taxonomyIdCollection
                    If taxonomyIds.Length > 0 Then
                        taxonomyIds.Append(",")
                    End If
                    taxonomyIds.Append(taxonomyId)
                Next

                Dim assignTxRequest As New TaxonomyContentRequest()
                assignTxRequest.ContentId = newContentId
                assignTxRequest.TaxonomyList = taxonomyIds.ToString()
                Me.AddTaxonomyItem(assignTxRequest)
            End If
            Me.CheckInContentById(newContentId)

            ' Records the link from the source item to its copy for this language.
            Me.EkContentRef.AddDistributionRelationship(contentId, newContentId, languageId)

            Me.EkContentRef.SubmitForPublicationv2_0(newContentId, targetFolderId, "")

            Return newContentId
        Catch ex As Exception
            EkException.LogException(ex)
            Throw
        Finally
            Me.RequestInformationRef.ContentLanguage = savedLanguageId
        End Try
    End Function

    Public Function GetDestinationContentId(sourceContentId As Long) As Long
        Return EkContentRef.GetDestinationContentId(sourceContentId)
    End Function

    Public Function GetDestinationContentId(sharepointListId As Guid, sharepointItemId As Long) As Long
        Return EkContentRef.GetDestinationContentId(sharepointListId, sharepointItemId)
    End Function

    Public Function GetSourceContentId(destinationContentId As Long) As Long
        Return EkContentRef.GetSourceContentId(destinationContentId)
    End Function

    Public Function GetSourceSharepointId(destinationContentId As Long) As Guid
        Return EkContentRef.GetSourceSharepointId(destinationContentId)
    End Function

    Public Function GetFolderIdForContentId(ByVal contentId As Long) As Long
        Return EkContentRef.GetFolderIdForContentId(contentId)
    End Function

    Public Function GetList(criteria As Jallavik.Cms.Common.Criteria(Of Jallavik.Cms.Common.ContentProperty)) As List(Of ContentData)
        ' Defaults to no folder recursion and no filtering of content the user cannot read.
        Return Me.GetList(criteria, False, False)
    End Function

    Public Function GetList(criteria As Jallavik.Cms.Common.Criteria(Of Jallavik.Cms.Common.ContentProperty), folderRecursive As Boolean) As List(Of ContentData)
        ' Content the user cannot read is not filtered out by this overload.
        Return Me.GetList(criteria, folderRecursive, False)
    End Function

    Public Function GetList(criteria As Jallavik.Cms.Common.Criteria(Of Jallavik.Cms.Common.ContentProperty), folderRecursive As Boolean, filterNonReadableContent As Boolean) As List(Of ContentData)
        Dim contentManager As New Jallavik.Cms.Content.EkContent(Me.RequestInformationRef)
        Return contentManager.GetContentList(criteria, folderRecursive, filterNonReadableContent)
    End Function

End Class
