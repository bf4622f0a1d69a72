' Provides discussion board features through the content API object: reading boards, categories,
' forums, topics and replies; adding and deleting boards, forums, topics and replies; setting
' notification watches; and listing recently active topics and users. Every method other than the
' constructor stores ContentApiInstance in contentAPI and calls restoreActualUserID for the
' Content instance type in a Finally block, whether the forwarded work returns or throws. The
' two-argument GetDiscussionBoardString delegates to its three-argument form. The subscribe and
' unsubscribe methods pair a write with a read of the same watch.
Imports System.Web.UI
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkEnumeration
Imports Jallavik.Cms.Content

Namespace API.Content
    ''' <summary>
    ''' Forums consist of many levels of nested folders used to organize forum topics.
    ''' The root of the folder hierarchy is referred to as a "board".  Within a board
    ''' reside forum folders.  Subscribers to a forum can add threads to the forum itself.
    ''' The discussion thread contains responses.
    ''' </summary>
    ''' <seealso cref="Jallavik.Cms.Framework.Content.ThreadedDiscussionManager"/>
    Public Class ThreadedDiscussion
        Inherits Content

        ''' <summary>
        ''' Only chains to the parameterless base constructor; no state is set up here.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

#Region "Data Accessors"

        ''' <summary>
        ''' Categories here and forums below are both looked up by board id, through BoardCategories
        ''' and BoardForums respectively.
        ''' </summary>
        Public Function GetBoardCategories(ByVal boardID As Long) As DiscussionCategory()
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.BoardCategories(boardID)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        Public Function GetBoardForums(ByVal boardID As Long) As DiscussionForum()
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.BoardForums(boardID)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        ''' <summary>
        ''' Two GetDiscussionBoard overloads exist. A String argument goes to GetDiscussionBoard; a
        ''' Long goes to GetDiscussionBoardbyID.
        ''' </summary>
        Public Function GetDiscussionBoard(ByVal boardpath As String) As DiscussionBoard
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.GetDiscussionBoard(boardpath)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        Public Function GetDiscussionBoard(ByVal boardID As Long) As DiscussionBoard
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.GetDiscussionBoardbyID(boardID)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        ''' <summary>
        ''' The page argument is forwarded as given; the overload below passes Nothing for it.
        ''' </summary>
        Public Overloads Function GetDiscussionBoardString(ByVal boardID As Long, ByVal URLpath As String, ByVal page As Page) As String
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.GetDiscussionBoardStringbyID(boardID, URLpath, page)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        ''' <summary>
        ''' Calls the three-argument overload, which assigns contentAPI again and runs its own
        ''' Finally. As a result, restoreActualUserID runs twice per call: once in the inner
        ''' overload and once here.
        ''' </summary>
        Public Overloads Function GetDiscussionBoardString(ByVal boardID As Long, ByVal URLpath As String) As String
            Try
                contentAPI = ContentApiInstance
                Return GetDiscussionBoardString(boardID, URLpath, Nothing)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        ''' <summary>
        ''' GetForum and GetTopic both return a DiscussionBoard, so forum and topic details come
        ''' back in the same type as a board.
        ''' </summary>
        Public Function GetForum(ByVal forumid As Long) As DiscussionBoard
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.GetForum(forumid)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        ''' <summary>
        ''' Returns an untyped ArrayList; its element types are whatever GetRepliesForTopics puts in
        ''' it.
        ''' </summary>
        Public Function GetRepliesForTopics(ByVal ForumID As Long) As ArrayList
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.GetRepliesForTopics(ForumID)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        Public Function GetTopic(ByVal topicid As Long) As DiscussionBoard
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.GetTopic(topicid)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        ''' <summary>
        ''' Searches replies across several forums in one call. The forum ids, terms and SearchTypes
        ''' mode are forwarded together, and the result is an EkTasks object rather than a
        ''' discussion type.
        ''' </summary>
        Public Function SearchReplies(ByVal ForumIDs() As Long, ByVal SearchTerms() As String, ByVal stType As Jallavik.Cms.Common.EkEnumeration.SearchTypes) As Jallavik.Cms.Content.EkTasks
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.SearchReplies(ForumIDs, SearchTerms, stType)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

#End Region

#Region "Data Mutators"
        ''' <summary>
        ''' Ids of 0 or below are ignored: DeleteBoard(0) does nothing except the Finally restore.
        ''' The delete is invoked on ContentApiInstance itself rather than on the contentAPI member
        ''' assigned just above.
        ''' </summary>
        Public Sub DeleteBoard(ByVal BoardID As Long)
            Try
                contentAPI = ContentApiInstance
                If (BoardID > 0) Then
                    ContentApiInstance.DeleteBoard(BoardID)
                End If
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Sub

        ''' <summary>
        ''' Unlike DeleteBoard, there is no id range check here; every value, including 0 or
        ''' negatives, is passed to DeleteForum.
        ''' </summary>
        Public Sub DeleteForum(ByVal forumID As Long)
            Try
                contentAPI = ContentApiInstance
                ContentApiInstance.DeleteForum(forumID)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Sub

        ''' <summary>
        ''' deleted starts as True, so a non-positive id returns True without deleting anything. For
        ''' example, DeleteTopic(-1) yields True. Only a positive id reports the outcome of
        ''' DeleteContentItemById.
        ''' </summary>
        Public Function DeleteTopic(ByVal topicid As Long) As Boolean
            Dim deleted As Boolean = True
            Try
                contentAPI = ContentApiInstance
                If topicid > 0 Then
                    deleted = contentAPI.DeleteContentItemById(topicid)
                End If
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
            Return deleted
        End Function

        ''' <summary>
        ''' Takes an explicit LanguageId. The three-argument form below calls a separate
        ''' AddDiscussionTopic overload that has no language parameter.
        ''' </summary>
        Public Overloads Function AddTopic(ByVal ForumID As Long, ByVal Title As String, ByVal Message As String, ByVal LanguageId As Integer) As Long
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.AddDiscussionTopic(ForumID, Title, Message, LanguageId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        Public Overloads Function AddTopic(ByVal ForumID As Long, ByVal Title As String, ByVal Message As String) As Long
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.AddDiscussionTopic(ForumID, Title, Message)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        ''' <summary>
        ''' Board settings and the Categories string array all go to AddBoard in a single call; the
        ''' Long it returns is passed back unchanged.
        ''' </summary>
        Public Function AddBoard(ByVal ParentID As Long, ByVal Name As String, ByVal Title As String, ByVal RequiresAuthentication As Boolean, ByVal StyleSheet As String, ByVal Categories() As String) As Long
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.AddBoard(ParentID, Name, Title, RequiresAuthentication, StyleSheet, Categories)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        Public Function AddForum(ByVal BoardID As Long, ByVal Name As String, ByVal Description As String, ByVal ModeratePosts As Boolean, ByVal LockForum As Boolean, ByVal SortOrder As Integer, ByVal CategoryID As Long) As Long
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.AddForum(BoardID, Name, Description, ModeratePosts, LockForum, SortOrder, CategoryID)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        ''' <summary>
        ''' The caller supplies PostDate. The overload below fills it with Date.UtcNow instead.
        ''' </summary>
        Public Overloads Function AddReply(ByVal TopicID As Long, ByVal Message As String, ByVal ForUserID As Long, ByVal ReplyToPost As Long, ByVal PostDate As DateTime, ByVal Approved As Boolean, ByVal Anonymous As Boolean, ByVal IPAddress As String, ByVal FileAttachments() As FileAttachment) As Long
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.AddDiscussionReply(TopicID, Message, ForUserID, ReplyToPost, PostDate, Approved, Anonymous, IPAddress, FileAttachments)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        Public Overloads Function AddReply(ByVal TopicID As Long, ByVal Message As String, ByVal ForUserID As Long, ByVal ReplyToPost As Long, ByVal Approved As Boolean, ByVal Anonymous As Boolean, ByVal IPAddress As String, ByVal FileAttachments() As FileAttachment) As Long
            Try
                contentAPI = ContentApiInstance
                ' Date.UtcNow is read once, just before forwarding, so the reply is stamped in UTC
                ' at the moment of the call rather than in server local time.
                Return contentAPI.AddDiscussionReply(TopicID, Message, ForUserID, ReplyToPost, Date.UtcNow, Approved, Anonymous, IPAddress, FileAttachments)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        ''' <summary>
        ''' AddWatch must run before GetWatch. The write records WatchType for this topic, the user
        ''' and the fixed 0 argument. The read uses the same four key values, so the caller gets the
        ''' watch as stored after the write, not merely the input it passed.
        ''' </summary>
        Public Function SubscribeToTopic(ByVal TopicID As Long, ByVal ForUserID As Long, ByVal WatchType As Jallavik.Cms.Common.EkEnumeration.NotificationType) As ObjectWatch
            Try
                contentAPI = ContentApiInstance
                contentAPI.AddWatch(TopicID, CMSObjectTypes.DiscussionTopic, ForUserID, 0, WatchType)
                Return contentAPI.GetWatch(TopicID, CMSObjectTypes.DiscussionTopic, ForUserID, 0)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        ''' <summary>
        ''' Same write-then-read pair as SubscribeToTopic, keyed with
        ''' CMSObjectTypes.DiscussionForum.
        ''' </summary>
        Public Function SubscribeToForum(ByVal ForumID As Long, ByVal ForUserID As Long, ByVal WatchType As Jallavik.Cms.Common.EkEnumeration.NotificationType) As ObjectWatch
            Try
                contentAPI = ContentApiInstance
                contentAPI.AddWatch(ForumID, CMSObjectTypes.DiscussionForum, ForUserID, 0, WatchType)
                Return contentAPI.GetWatch(ForumID, CMSObjectTypes.DiscussionForum, ForUserID, 0)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        ''' <summary>
        ''' Same write-then-read pair as SubscribeToTopic, keyed with
        ''' CMSObjectTypes.DiscussionBoard.
        ''' </summary>
        Public Function SubscribeToBoard(ByVal BoardID As Long, ByVal ForUserID As Long, ByVal WatchType As Jallavik.Cms.Common.EkEnumeration.NotificationType) As ObjectWatch
            Try
                contentAPI = ContentApiInstance
                contentAPI.AddWatch(BoardID, CMSObjectTypes.DiscussionBoard, ForUserID, 0, WatchType)
                Return contentAPI.GetWatch(BoardID, CMSObjectTypes.DiscussionBoard, ForUserID, 0)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        ''' <summary>
        ''' Unsubscribing uses AddWatch, not a removal call: it writes NotificationType.None for the
        ''' same key, then reads the watch back. The returned object is whatever GetWatch reports
        ''' after that write.
        ''' </summary>
        Public Function UnSubscribeToTopic(ByVal TopicID As Long, ByVal ForUserID As Long) As ObjectWatch
            Try
                contentAPI = ContentApiInstance
                contentAPI.AddWatch(TopicID, CMSObjectTypes.DiscussionTopic, ForUserID, 0, NotificationType.None)
                Return contentAPI.GetWatch(TopicID, CMSObjectTypes.DiscussionTopic, ForUserID, 0)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        ''' <summary>
        ''' Same None-write-then-read pair as UnSubscribeToTopic, keyed with
        ''' CMSObjectTypes.DiscussionForum.
        ''' </summary>
        Public Function UnSubscribeToForum(ByVal ForumID As Long, ByVal ForUserID As Long) As ObjectWatch
            Try
                contentAPI = ContentApiInstance
                contentAPI.AddWatch(ForumID, CMSObjectTypes.DiscussionForum, ForUserID, 0, NotificationType.None)
                Return contentAPI.GetWatch(ForumID, CMSObjectTypes.DiscussionForum, ForUserID, 0)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        ''' <summary>
        ''' Same None-write-then-read pair as UnSubscribeToTopic, keyed with
        ''' CMSObjectTypes.DiscussionBoard.
        ''' </summary>
        Public Function UnSubscribeToBoard(ByVal BoardID As Long, ByVal ForUserID As Long) As ObjectWatch
            Try
                contentAPI = ContentApiInstance
                contentAPI.AddWatch(BoardID, CMSObjectTypes.DiscussionBoard, ForUserID, 0, NotificationType.None)
                Return contentAPI.GetWatch(BoardID, CMSObjectTypes.DiscussionBoard, ForUserID, 0)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function
#End Region

#Region "Active Content"

        ''' <summary>
        ''' Two GetActiveTopics overloads exist. This one takes only a count limit; the later one
        ''' also passes a TimeSpan window. MaxNumber is forwarded without a bounds check.
        ''' </summary>
        Public Function GetActiveTopics(ByVal boardId As Long, ByVal MaxNumber As Integer) As DiscussionTopic()
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.GetActiveTopics(boardId, MaxNumber)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        ''' <summary>
        ''' Lists users for a board, limited by MaxNumber and the timeSpan window, and returned as
        ''' UserData records.
        ''' </summary>
        Public Function GetActiveUsers(ByVal boardId As Long, ByVal MaxNumber As Integer, ByVal timeSpan As TimeSpan) As UserData()
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.GetActiveUsers(boardId, MaxNumber, timeSpan)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        Public Function GetActiveTopics(ByVal boardId As Long, ByVal MaxNumber As Integer, ByVal timeSpan As TimeSpan) As DiscussionTopic()
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.GetActiveTopics(boardId, MaxNumber, timeSpan)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        ''' <summary>
        ''' Like GetActiveTopics, but takes a single forum id instead of a board id.
        ''' </summary>
        Public Function GetActiveTopicsForForum(ByVal forumId As Long, ByVal MaxNumber As Integer) As DiscussionTopic()
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.GetActiveTopicsForForum(forumId, MaxNumber)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

#End Region 'Active Content

    End Class
End Namespace
