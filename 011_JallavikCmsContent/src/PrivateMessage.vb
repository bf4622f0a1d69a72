Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO

''' <summary>
''' Wraps the inherited PrivateMessageData fields with request-bound operations. The request
''' information given to the constructor or to SetRI sets up the two content helpers that every
''' database call here uses. An instance made with the parameterless constructor has neither helper,
''' so its data-access methods need SetRI first.
''' </summary>
<Serializable()> _
Public Class PrivateMessage
    Inherits PrivateMessageData
    Implements Jallavik.Cms.DataIO.IPermission


#Region "Constructor"
    ''' <summary>
    ''' Leaves m_RequestInfo and both helpers unset. StepUp uses this constructor to build plain
    ''' message holders.
    ''' </summary>
    Public Sub New()
    End Sub
    Public Sub New(ByVal RI As EkRequestInformation)
        m_RequestInfo = RI
        ' Validation runs before the caller id, site path and XML path are copied out of the
        ' request info.
        EkRequestInformation.ValidateRI(m_RequestInfo)
        m_iCallerId = m_RequestInfo.CallerId
        m_strSite = m_RequestInfo.SitePath
        ' Appends a slash only when the trimmed path does not already end in one. For example,
        ' "xml" becomes "xml/" and "xml/" stays as it is.
        m_strXmlPath = m_RequestInfo.XmlPath + IIf(Right(Trim(m_RequestInfo.XmlPath), 1) = "/", "", "/")
        ' EkContent is used only to email recipients in Send. EkContentRW does all message
        ' storage, lookups, deletes and read flags.
        m_refContent = New EkContent(m_RequestInfo)
        m_refContentRW = New EkContentRW(m_RequestInfo)

    End Sub
#End Region

#Region "Member Definitions"
    ''' <summary>
    ''' Shared request context for all data calls. It is set only here and in SetRI.
    ''' </summary>
    Private m_RequestInfo As EkRequestInformation = Nothing
    ''' <summary>
    ''' Captured once at setup. IsAllowed checks this value against InternalAdmin, while the delete
    ''' and read methods use m_RequestInfo.UserId instead.
    ''' </summary>
    Private m_iCallerId As Long = 0
    Private m_strSite As String = ""
    Private m_strXmlPath As String = ""
    Private m_intUserOperationMode As Integer = 0
    Private m_refMsg As Common.EkMessageHelper = Nothing
    Private m_MultiProcessed As Boolean = False

    Private m_refContent As EkContent
    Private m_refContentRW As EkContentRW
#End Region

#Region "Send Message"
    ''' <summary>
    ''' Send a Private Message to 1 or more users.
    ''' </summary>
    ''' <param name="users">users, if any, to send message to</param>
    ''' <remarks></remarks>
    Public Sub Send(ByVal users As UserData())
        ' A fresh data object is filled from this instance and handed to the writer, so only the
        ' fields copied below and the recipients built from users are saved.
        Dim pmData As New PrivateMessageData()
        Dim fromUser As New Collection

        Try
            ' Looks up the sender by FromUserID. An empty result means the sender is unknown, and
            ' the method throws before anything is saved or mailed.
            fromUser = New DataIO.EkUserRW(m_RequestInfo).GetUserByID(Me.FromUserID, False, False)

            'set fromuserid and name
            If fromUser.Count = 0 Then
                Throw New Common.CmsException("An invalid FromUserId was supplied.")
            Else
                pmData.Id = Me.Id
                pmData.Ext_Values = Me.Ext_Values
                pmData.FromUserID = Me.FromUserID
                ' Falls back to FirstName when DisplayName is empty. The name goes into both
                ' objects because the default email body and ReplaceTokens read
                ' Me.FromUserDisplayName.
                If fromUser("DisplayName") <> "" Then
                    pmData.FromUserDisplayName = fromUser("DisplayName")
                    Me.FromUserDisplayName = fromUser("DisplayName")
                Else
                    pmData.FromUserDisplayName = fromUser("FirstName")
                    Me.FromUserDisplayName = fromUser("FirstName")
                End If

                pmData.Message = Me.Message
                pmData.Subject = Me.Subject
                ' The creation time is stamped in UTC here and replaces any DateCreated the
                ' instance held.
                pmData.DateCreated = Date.UtcNow

                'add the recipients
                For i As Integer = 0 To users.Length - 1
                    Dim prd As New PrivateMessageRecipientData
                    prd.Ext_Values = 0
                    prd.Read = False
                    prd.ToUserID = users(i).Id

                    pmData.AddRecipient(prd)
                Next

                'save message
                pmData = m_refContentRW.AddPrivateMessage(pmData)
                ' Copies the record the writer returned back into this instance. The email loop
                ' below then reads Id and Recipients from the saved message, not from the input.
                SetValues(pmData)

                Dim message As New Collection
                ' Fallback subject and HTML body, used when no default subscription message exists
                ' for the PrivateMessageIsReceived type.
                Dim msg As String = "You have a new private message."
                Dim smsg As String = "From: " & Me.FromUserDisplayName & "<br />Subject: " & Me.Subject & "<br/><br />" & Me.Message
                'send emails
                message = m_refContentRW.GetDefaultSubscriptionMessageByType(Common.EkEnumeration.EmailMessageTypes.PrivateMessageIsReceived)
                ' Only the first returned entry is used, and its Subject and Text become templates
                ' whose tokens are filled in per recipient.
                If message.Count > 0 Then
                    msg = message(1)("Subject")
                    smsg = message(1)("Text")
                End If

                ' Each recipient gets a separate email, with tokens filled from that recipient's
                ' entry. A failure for one recipient is logged at Information level and does not
                ' stop the rest or undo the saved message.
                For i2 As Integer = 0 To Me.Recipients.Length - 1
                    Try
                        ' The body is passed before the subject in this call.
                        m_refContent.peMailUserMessageV_2(Me.Recipients(i2).ToUserID, Me.ReplaceTokens(smsg, Me.Recipients(i2)), Me.ReplaceTokens(msg, Me.Recipients(i2)), False)
                    Catch ex As Exception
                        EkException.WriteToEventLog(ex.Message, EventLogEntryType.Information)
                    End Try
                Next
            End If
        Catch ex As Exception
            ' Any other failure, including the unknown-sender exception above, is passed to
            ' EkException.ThrowException.
            EkException.ThrowException(ex)
        Finally
            fromUser = Nothing
        End Try
    End Sub
    ''' <summary>
    '''  Send a group message to a group
    ''' </summary>
    ''' <param name="GroupId">The group id</param>
    ''' <param name="FromUserId">the from id</param>
    ''' <param name="MessageText">The message text</param>
    ''' <param name="Subject">The subject line</param>
    ''' <remarks></remarks>
    Public Sub SendMessageToGroup(ByVal GroupId As Long, ByVal FromUserId As Long, ByVal MessageText As String, ByVal Subject As String)
        ' The message goes to the writer only when the security check allows this sender to
        ' message this group. Otherwise the call returns quietly with no error.
        If (ObjectFactory.GetCmsSecurity().CanSendMessageToGroup(GroupId, FromUserId)) Then
            m_refContentRW.SendMessageToGroup(GroupId, FromUserId, MessageText, Subject, 0)
        End If
    End Sub
#End Region


#Region "Retrieval"

    ''' <summary>
    ''' Sets the id first, then queries as the current request user with folder 0, page size 50 and
    ''' page 1. If nothing comes back, the instance keeps its earlier fields under the new id.
    ''' </summary>
    Public Sub GetByMessageID(ByVal ID As Long)
        Dim OutData() As PrivateMessageData = Array.CreateInstance(GetType(PrivateMessageData), 0)

        Me.SetID(ID)

        OutData = m_refContentRW.GetPrivateMessages(m_RequestInfo.UserId, _
                                                        0, Me.Id, 50, 1, 0)

        If OutData.Length >= 1 Then
            ' Unlike Get, this accepts any number of rows and uses the first.
            Me.SetValues(OutData(0))
        End If
    End Sub

    Public Function GetList(ByVal criteria As Jallavik.Cms.Common.Criteria(Of PrivateMessageProperty)) As System.Collections.Generic.List(Of PrivateMessageData)
        ' Criteria are passed to the writer unchanged.
        Return m_refContentRW.GetPrivateMessageList(criteria)
    End Function
    
    Public Function GetMessagesForUser(ByVal user_id As Long) As PrivateMessage()
        ' Uses folder -1 and message id 0, the same values GetMessagesForMe uses with no
        ' arguments.
        Return Me.GetMessagesForUser(user_id, -1, 0)
    End Function

    Public Function GetMessageForUser(ByVal user_id As Long, ByVal messageid As Long) As PrivateMessage
        ' Returns the first match, or Nothing when the lookup yields no rows.
        Dim msgs() As PrivateMessage = Me.GetMessagesForUser(user_id, -1, messageid)
        If msgs.Length = 0 Then Return Nothing
        Return msgs(0)
    End Function
    Public Function GetMessageForUser(ByVal messageid As Long) As PrivateMessage
        ' Uses the current request user's id.
        Return Me.GetMessageForUser(Me.m_RequestInfo.UserId, messageid)
    End Function

    ''' <summary>
    ''' Get all messages for a particular folder
    ''' </summary>
    ''' <param name="user_id">The user id</param>
    ''' <param name="folderid">TThe folder id</param>
    ''' <returns>PrivateMessage() of messages</returns>
    ''' <remarks></remarks>
    Public Function GetMessagesForUser(ByVal user_id As Long, ByVal folderid As Long, ByVal messageid As Long) As PrivateMessage()
        ' Starts as an empty array, so callers get a zero-length array rather than Nothing when no
        ' rows come back.
        Dim OutData() As PrivateMessage = Array.CreateInstance(GetType(PrivateMessage), 0)
        Dim pm_data() As Jallavik.Cms.PrivateMessageData = Array.CreateInstance(GetType(PrivateMessageData), 0)
        ' Only page 1 is requested, with this page size, and later pages are never fetched.
        Dim PageSize As Integer = 50

        Dim al As New ArrayList

        Try
            pm_data = m_refContentRW.GetPrivateMessages(user_id, folderid, messageid, PageSize, 1, 0)
            Dim inc As Integer
            For inc = 0 To pm_data.Length - 1
                Dim pm As New PrivateMessage
                ' StepUp builds each item with the parameterless constructor. The returned
                ' messages therefore carry data only and need SetRI before calling data methods
                ' such as MarkAsRead or DeleteMessage.
                pm = StepUp(pm_data(inc))
                al.Add(pm)
            Next inc

            If al.Count > 0 Then
                OutData = al.ToArray(GetType(PrivateMessage))
            End If
        Catch ex As Exception
            ' Failures are passed to EkException.ThrowException.
            EkException.ThrowException(ex)
        End Try

        Return OutData
    End Function
    Public Function GetMessagesForMe() As PrivateMessage()
        ' These overloads fill in the current request user's id.
        Return Me.GetMessagesForUser(Me.m_RequestInfo.UserId, -1, 0)
    End Function
    Public Function GetMessagesForMe(ByVal folderid As Long) As PrivateMessage()
        Return Me.GetMessagesForUser(Me.m_RequestInfo.UserId, folderid, 0)
    End Function
    Public Function GetMessagesForMe(ByVal folderid As Long, ByVal messageid As Long) As PrivateMessage()
        Return Me.GetMessagesForUser(Me.m_RequestInfo.UserId, folderid, messageid)

    End Function

    ''' <summary>
    ''' Errors are logged and then rethrown, so the caller still receives the exception.
    ''' </summary>
    Public Function GetUnreadMessageCountForUser(ByVal userId As Long) As Integer
        Dim retVal As Integer
        Try
            retVal = m_refContentRW.GetUnreadMessageCountForUser(userId)
        Catch ex As Exception
            retVal = 0
            EkException.LogException(ex)
            Throw
        End Try

        Return retVal
    End Function

    ''' <summary>
    ''' previousMsgID and nextMsgID are ByRef and are filled in by the writer. The Boolean result
    ''' also comes from the writer, and errors are logged and rethrown.
    ''' </summary>
    Public Function GetAjacentPrivateMessagesForUser(ByVal userID As Long, ByVal messageID As Long, ByVal toUser As Boolean, ByRef previousMsgID As Long, ByRef nextMsgID As Long) As Boolean
        Dim retVal As Boolean = False
        Try
            retVal = m_refContentRW.GetAjacentPrivateMessagesForUser(userID, messageID, toUser, previousMsgID, nextMsgID)
        Catch ex As Exception
            retVal = False
            EkException.LogException(ex)
            Throw
        End Try

        Return retVal
    End Function
    Public Sub UpdatePrivateMessage(ByVal pMsg As PrivateMessage)
        Dim pMsgData As New PrivateMessageData
        Try
            pMsgData = StepDown(pMsg)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

    End Sub
    ''' <summary>
    ''' Sets the id and then reloads every field through Get.
    ''' </summary>
    Public Sub GetByID(ByVal ID As Long)
        Me.SetID(ID)
        Me.Get()
    End Sub
    ''' <summary>
    ''' Get Single Private Message.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub [Get]()
        ' Runs the same query as GetByMessageID.
        Dim OutData() As PrivateMessageData = Array.CreateInstance(GetType(PrivateMessageData), 0)

        OutData = m_refContentRW.GetPrivateMessages(m_RequestInfo.UserId, _
                                                        0, Me.Id, 50, 1, 0)

        ' Values are copied only when exactly one row comes back. No rows or several rows leave
        ' everything except the id unchanged.
        If OutData.Length = 1 Then
            Me.SetValues(OutData(0))
        End If
    End Sub
    ''' <summary>
    ''' Delete by messageid
    ''' </summary>
    ''' <param name="messageid">MessageID</param>
    ''' <remarks></remarks>
    Public Sub DeleteMessagebyID(ByVal messageid As Long)
        ' Sets the id that DeleteMessage reloads and checks.
        Me.SetID(messageid)
        Me.DeleteMessage()
    End Sub
    ''' <summary>
    ''' Delete by messageid
    ''' </summary>
    ''' <param name="messageid">MessageID</param>
    ''' <remarks></remarks>
    Public Sub DeleteMessagebyID(ByVal messageid As Long, ByVal FromSentItems As Boolean)
        Me.SetID(messageid)
        Me.DeleteMessage(FromSentItems)
    End Sub
    ''' <summary>
    ''' Deletes a private message if the current user sent it, received it or is the built-in administrator.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DeleteMessage()
        ' Reloads the message as the current user sees it, so the sender and recipient checks
        ' below use stored data. If the reload finds nothing, the checks use whatever fields the
        ' instance already held.
        Me.Get()
        ' Deletion needs the current user to be the sender, a listed recipient, or the
        ' InternalAdmin id. Otherwise nothing is deleted and no error is raised. Or evaluates all
        ' three tests, so IsARecipient always runs.
        If (Me.m_RequestInfo.UserId = MyBase.FromUserID) Or (Me.IsARecipient(Me.m_RequestInfo.UserId)) Or (Me.m_RequestInfo.UserId = EkConstants.InternalAdmin) Then
            ' False is passed in the slot where the overload below passes FromSentItems.
            m_refContentRW.DeletePrivateMessage(MyBase.Id, m_RequestInfo.UserId, False)
        End If
    End Sub
    ''' <summary>
    ''' Deletes a private message if the current user sent it, received it or is the built-in administrator.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DeleteMessage(ByVal FromSentItems As Boolean)
        Me.Get()
        If (Me.m_RequestInfo.UserId = MyBase.FromUserID) Or (Me.IsARecipient(Me.m_RequestInfo.UserId)) Or (Me.m_RequestInfo.UserId = EkConstants.InternalAdmin) Then
            ' Same checks as above, with the caller's FromSentItems passed to the writer.
            m_refContentRW.DeletePrivateMessage(MyBase.Id, m_RequestInfo.UserId, FromSentItems)
        End If
    End Sub

    Public Sub DeleteMessageList(ByVal MessageIDs As Long())
        Dim index As Integer
        ' Nothing or an empty array does nothing. Each id is reloaded and rechecked on its own, so
        ' ids the user may not delete are skipped without error. Afterwards the instance holds the
        ' last id processed.
        If (MessageIDs IsNot Nothing) AndAlso (MessageIDs.Length > 0) Then

            For index = 0 To MessageIDs.Length - 1
                DeleteMessagebyID(MessageIDs(index))
            Next

        End If
    End Sub
    Public Sub DeleteMessageList(ByVal MessageIDs As Long(), ByVal FromSentItems As Boolean)
        Dim index As Integer
        ' Same as the overload above, passing FromSentItems through for every id.
        If (MessageIDs IsNot Nothing) AndAlso (MessageIDs.Length > 0) Then

            For index = 0 To MessageIDs.Length - 1
                DeleteMessagebyID(MessageIDs(index), FromSentItems)
            Next

        End If
    End Sub

    ''' <summary>
    ''' Linear scan of Recipients that stops at the first match. Ids of zero or less always give
    ''' False. Recipients must not be Nothing.
    ''' </summary>
    Public Function IsARecipient(ByVal uId As Long) As Boolean
        Dim i As Integer
        Dim retval As Boolean = False

        If uId > 0 Then
            For i = 0 To MyBase.Recipients.Length - 1
                If MyBase.Recipients(i).ToUserID = uId Then
                    retval = True
                    Exit For
                End If
            Next

        End If

        Return retval
    End Function

    ''' <summary>
    ''' True only when uId matches a recipient entry that is marked read. Ids of zero or less always
    ''' give False, even if such an entry exists.
    ''' </summary>
    Public Function IsReadByMe(ByVal uId As Long) As Boolean
        Dim i As Integer
        Dim retval As Boolean = False

        If uId > 0 Then
            For i = 0 To MyBase.Recipients.Length - 1
                If MyBase.Recipients(i).ToUserID = uId AndAlso MyBase.Recipients(i).Read Then
                    retval = True
                    Exit For
                End If
            Next

        End If

        Return retval
    End Function

    ''' <summary>
    ''' Joins display names with Seperator between them and none after the last. For names A, B and
    ''' C with the default separator, the result is "A;B;C". No recipients gives "".
    ''' </summary>
    Public Function GetFormattedRecipientList(Optional ByVal Seperator As String = ";") As String
        Dim retval As String = ""
        Dim index As Integer

        For index = 0 To MyBase.Recipients.Length - 1
            If index < MyBase.Recipients.Length - 1 Then
                retval &= (MyBase.Recipients(index).ToUserDisplayName & Seperator)
            Else
                retval &= (MyBase.Recipients(index).ToUserDisplayName)
            End If

        Next
        Return retval
    End Function

    Public Sub MarkAsRead()
        Dim i As Integer
        ' Messages with an id of zero or less are skipped. Otherwise the read flag is saved for
        ' the current user, and the matching local entries are updated so IsReadByMe agrees
        ' without a reload.
        If Not (MyBase.Id <= 0) Then
            m_refContentRW.MarkAsRead(m_RequestInfo.UserId, MyBase.Id)
            For i = 0 To MyBase.Recipients.Length - 1
                If MyBase.Recipients(i).ToUserID = m_RequestInfo.UserId Then
                    MyBase.Recipients(i).Read = True
                End If
            Next
        End If
    End Sub
    Public Sub MarkAsUnread()
        Dim i As Integer
        ' Mirrors MarkAsRead, clearing the flag in storage and then on every local entry for the
        ' current user.
        If Not (MyBase.Id <= 0) Then
            m_refContentRW.MarkAsUnread(m_RequestInfo.UserId, MyBase.Id)

            For i = 0 To MyBase.Recipients.Length - 1
                If MyBase.Recipients(i).ToUserID = m_RequestInfo.UserId Then
                    MyBase.Recipients(i).Read = False
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Repeats the constructor's setup and replaces both helpers. Objects from the parameterless
    ''' constructor, such as those returned by GetMessagesForUser, can use data methods once this is
    ''' called.
    ''' </summary>
    Public Sub SetRI(ByVal RI As EkRequestInformation)
        m_RequestInfo = RI
        EkRequestInformation.ValidateRI(m_RequestInfo)
        m_iCallerId = m_RequestInfo.CallerId
        m_strSite = m_RequestInfo.SitePath
        m_strXmlPath = m_RequestInfo.XmlPath + IIf(Right(Trim(m_RequestInfo.XmlPath), 1) = "/", "", "/")
        m_refContent = New EkContent(m_RequestInfo)
        m_refContentRW = New EkContentRW(m_RequestInfo)
    End Sub

    ''' <summary>
    ''' Maps PermissionType to one key of the hashtable returned by GetPermissions for the object,
    ''' language and request type. Names that are not listed give False.
    ''' </summary>
    Public Function IsAllowed(ByVal ObjectId As Long, ByVal ObjectLanguage As Integer, ByVal RequestType As String, ByVal PermissionType As String, Optional ByVal CallerId As Long = 0) As Boolean Implements DataIO.IPermission.IsAllowed
        Dim result = False
        Dim ekSite As Site.EkSite = Nothing
        Dim perms As Hashtable = Nothing

        Try
            ' EkSite is created before the admin check, so it is built even for the InternalAdmin
            ' caller.
            ekSite = New Site.EkSite(m_RequestInfo)

            ' The caller id captured at setup returns True before any permissions are read.
            If (m_iCallerId = EkConstants.InternalAdmin) Then
                Return True
            End If

            'set permissions
            perms = ekSite.GetPermissions(ObjectId, ObjectLanguage, RequestType)
            ' Matching ignores case, for example "ReadOnly" and "readonly" both reach the ReadOnly
            ' key. PermissionType must not be Nothing. A key missing from the hashtable yields
            ' Nothing, which Convert.ToBoolean turns into False.
            Select Case PermissionType.ToLowerInvariant
                Case "add"
                    Return Convert.ToBoolean(perms.Item("Add"))
                Case "edit"
                    Return Convert.ToBoolean(perms.Item("Edit"))
                Case "delete"
                    Return Convert.ToBoolean(perms.Item("Delete"))
                Case "restore"
                    Return Convert.ToBoolean(perms.Item("Restore"))
                Case "readonly"
                    Return Convert.ToBoolean(perms.Item("ReadOnly"))
                Case "readonlylib"
                    Return Convert.ToBoolean(perms.Item("ReadOnlyLib"))
                Case "addtoimagelib"
                    Return Convert.ToBoolean(perms.Item("AddToImageLib"))
                Case "addtofilelib"
                    Return Convert.ToBoolean(perms.Item("AddToFileLib"))
                Case "addtohyperlinklib"
                    Return Convert.ToBoolean(perms.Item("AddToHyperlinkLib"))
                Case "addtoquicklinklib"
                    Return Convert.ToBoolean(perms.Item("AddToQuicklinkLib"))
                Case "isloggedin"
                    Return Convert.ToBoolean(perms.Item("IsLoggedIn"))
                Case "isadmin"
                    Return Convert.ToBoolean(perms.Item("IsAdmin"))
                Case "overwritelib"
                    Return Convert.ToBoolean(perms.Item("OverwriteLib"))
                Case "addfolders"
                    Return Convert.ToBoolean(perms.Item("AddFolders"))
                Case "editfolders"
                    Return Convert.ToBoolean(perms.Item("EditFolders"))
                Case "deletefolders"
                    Return Convert.ToBoolean(perms.Item("DeleteFolders"))
                Case "hashtables"
                    Return Convert.ToBoolean(perms.Item("HashTables"))
                Case "transversefolder"
                    Return Convert.ToBoolean(perms.Item("TransverseFolder"))
                Case "createtask"
                    Return Convert.ToBoolean(perms.Item("CreateTask"))
                Case "redirecttask"
                    Return Convert.ToBoolean(perms.Item("RedirectTask"))
                Case "destructtask"
                    Return Convert.ToBoolean(perms.Item("DestructTask"))
                Case "collections"
                    Return Convert.ToBoolean(perms.Item("Collections"))
                Case "editapprovals"
                    Return Convert.ToBoolean(perms.Item("EditApprovals"))
                Case Else
                    Return False
            End Select

        Catch ex As Exception
            ' Failures go through EkException.ThrowException. The Finally block clears the locals
            ' even when a Case has already returned.
            EkException.ThrowException(ex)
        Finally
            ekSite = Nothing
            perms = Nothing
        End Try
    End Function

    Public Sub AddAssetForImageTool(ByVal OldFilename As String, ByVal NewFilename As String) Implements DataIO.IPermission.AddAssetForImageTool
        ' Hands the call to a new EkLibraryRW built from this request info.
        Call New EkLibraryRW(m_RequestInfo).AddAssetForImageTool(OldFilename, NewFilename)
    End Sub

    Public Sub DeleteAssetForImageTool(ByVal Filename As String) Implements DataIO.IPermission.DeleteAssetForImageTool
        ' Also hands the call to a new EkLibraryRW.
        Call New EkLibraryRW(m_RequestInfo).DeleteAssetForImageTool(Filename)
    End Sub

#End Region

#Region "Data Transfer Methods - Class to DataObject"
    ''' <summary>
    ''' Overwrites every field shown, including the id, from pMsgData. Recipients is an array, so
    ''' assigning it shares the same array between both objects. Later MarkAsRead changes are
    ''' therefore visible through pMsgData too.
    ''' </summary>
    Public Sub SetValues(ByVal pMsgData As PrivateMessageData)
        MyBase.DateCreated = pMsgData.DateCreated
        MyBase.Ext_Values = pMsgData.Ext_Values
        MyBase.FolderID = pMsgData.FolderID
        MyBase.FromUserDisplayName = pMsgData.FromUserDisplayName
        MyBase.FromUserID = pMsgData.FromUserID
        MyBase.FromUserDeleted = pMsgData.FromUserDeleted
        MyBase.SetID(pMsgData.Id)
        MyBase.Message = pMsgData.Message
        MyBase.Recipients = pMsgData.Recipients
        MyBase.Subject = pMsgData.Subject
    End Sub

    ''' <summary>
    ''' Copies the fields into a new instance that has no request info. As in SetValues, the
    ''' Recipients array is shared rather than copied.
    ''' </summary>
    Protected Function StepUp(ByVal pMsgData As PrivateMessageData) As PrivateMessage
        Dim pMsg As New PrivateMessage
        Try
            pMsg.DateCreated = pMsgData.DateCreated
            pMsg.Ext_Values = pMsgData.Ext_Values
            pMsg.FolderID = pMsgData.FolderID
            pMsg.FromUserDisplayName = pMsgData.FromUserDisplayName
            pMsg.FromUserID = pMsgData.FromUserID
            pMsg.FromUserDeleted = pMsgData.FromUserDeleted
            pMsg.SetID(pMsgData.Id)
            pMsg.Message = pMsgData.Message
            pMsg.Recipients = pMsgData.Recipients
            pMsg.Subject = pMsgData.Subject
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return pMsg
    End Function
    ''' <summary>
    ''' Reverse of StepUp, copying the same fields into a new data object and sharing the Recipients
    ''' array.
    ''' </summary>
    Protected Function StepDown(ByVal pMsg As PrivateMessage) As PrivateMessageData
        Dim pMsgData As New PrivateMessageData
        Try
            pMsgData.DateCreated = pMsg.DateCreated
            pMsgData.Ext_Values = pMsg.Ext_Values
            pMsgData.FolderID = pMsg.FolderID
            pMsgData.FromUserDisplayName = pMsg.FromUserDisplayName
            pMsgData.FromUserID = pMsg.FromUserID
            pMsgData.FromUserDeleted = pMsg.FromUserDeleted
            pMsgData.SetID(pMsg.Id)
            pMsgData.Message = pMsg.Message
            pMsgData.Recipients = pMsg.Recipients
            pMsgData.Subject = pMsg.Subject
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return pMsgData
    End Function
    'appFromUserDeleted@, @appFromUserDisplayName@, @appFromUserID@, @appPrivateMessageID@, @appSubject@, @appMessage@, @appToUserMessageID@, @appToUserDisplayName@, @appToUserID@
    Protected Function ReplaceTokens(ByVal sText As String, ByVal Recip As PrivateMessageRecipientData) As String

        ' Replaces tokens one after another, taking sender and message values from this instance
        ' and the three to-user values from Recip. Numeric and Boolean values are converted to
        ' text by Replace. Because the replacements run in sequence, a token inside an already
        ' inserted value, such as the subject, is also replaced by a later step.
        sText = Replace(sText, "@appFromUserDeleted@", Me.FromUserDeleted)
        sText = Replace(sText, "@appFromUserDisplayName@", Me.FromUserDisplayName)
        sText = Replace(sText, "@appFromUserID@", Me.FromUserID)
        sText = Replace(sText, "@appPrivateMessageID@", Me.Id)
        sText = Replace(sText, "@appSubject@", Me.Subject)
        sText = Replace(sText, "@appMessage@", Me.Message)
        sText = Replace(sText, "@appToUserMessageID@", Recip.Id)
        sText = Replace(sText, "@appToUserDisplayName@", Recip.ToUserDisplayName)
        sText = Replace(sText, "@appToUserID@", Recip.ToUserID)

        Return sText
    End Function

#End Region

End Class
