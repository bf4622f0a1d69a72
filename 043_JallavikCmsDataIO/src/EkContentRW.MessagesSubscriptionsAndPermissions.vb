Imports Jallavik.Cms.Extensibility

''' <summary>
''' Private messages (private_message_tbl, one private_message_recipient_tbl row per recipient),
''' subscriptions (subscriptions_tbl; an object's subscription ids and its subscription
''' properties are dynamic_data_tbl rows: definitions 1 and 2 for folders, 3 and 4 for content),
''' declined approvals (approval_status_tbl, content_decline_tbl), and the permission rows
''' (permissions_tbl) with the permission strategies' events.
''' </summary>
Partial Public Class EkContentRW

#Region "Private messages"
    ''' <summary>
    ''' Maps one row of either message query (MessageSelect or the derived table in
    ''' GetPrivateMessageList) to a PrivateMessageData, so both queries must expose these column
    ''' names. Recipients are not read here; each caller fills them afterwards through
    ''' ReadRecipients.
    ''' </summary>
    Private Shared Function ReadPrivateMessage(ByVal r As IDataRecord) As PrivateMessageData
        ' ext_values is read with Num and narrowed with CInt, so a stored value outside the
        ' Integer range raises an OverflowException here. from_user_name comes from a LEFT JOIN,
        ' so a sender with no users row still gives a message.
        Dim data As New PrivateMessageData With {.FromUserID = Num(r, "from_user_id"), .FromUserDisplayName = Text(r, "from_user_name"), .FromUserDeleted = Flag(r, "from_user_deleted"), .DateCreated = DateOf(r, "date_created"), .Subject = Text(r, "subject"), .Message = Text(r, "message"), .Ext_Values = CInt(Num(r, "ext_values")), .FolderID = Num(r, "folder_id")}
        ' The id is applied through SetID after the initializer rather than being set inside it.
        data.SetID(Num(r, "message_id"))
        Return data
    End Function

    ''' <summary>
    ''' The trailing space lets callers append a WHERE clause directly. The LEFT JOIN keeps messages
    ''' whose sender no longer has a users row.
    ''' </summary>
    Private Const MessageSelect As String = "SELECT m.message_id, m.from_user_id, u.user_name AS from_user_name, m.from_user_deleted, m.date_created, m.subject, m.message, m.ext_values, m.folder_id FROM private_message_tbl m LEFT JOIN users u ON u.user_id = m.from_user_id "

    ''' <summary>
    ''' Runs one query per message and returns only recipient rows not flagged deleted.
    ''' PrivateMessageID is taken from the captured messageId argument rather than read from the
    ''' row.
    ''' </summary>
    Private Function ReadRecipients(ByVal messageId As Long) As PrivateMessageRecipientData()
        Return ReadList(Function(r)
                            Dim recipient As New PrivateMessageRecipientData With {.PrivateMessageID = messageId, .ToUserID = Num(r, "to_user_id"), .ToUserDisplayName = Text(r, "user_name"), .Read = Flag(r, "is_read"), .FolderID = Num(r, "folder_id"), .Ext_Values = CInt(Num(r, "ext_values"))}
                            recipient.SetID(Num(r, "recipient_id"))
                            Return recipient
                        End Function, "SELECT r.recipient_id, r.to_user_id, u.user_name, r.is_read, r.folder_id, r.ext_values FROM private_message_recipient_tbl r LEFT JOIN users u ON u.user_id = r.to_user_id WHERE r.message_id = @id AND r.deleted = 0", "@id", messageId).ToArray()
    End Function

    ''' <summary>Stores the message and its recipients under new ids; gives the message as stored.</summary>
    Public Function AddPrivateMessage(ByVal message As PrivateMessageData) As PrivateMessageData
        ' The id comes from GetTableMaxID and is written onto the caller's own object before the
        ' insert. The same id is then used as message_id for every recipient row below.
        message.SetID(GetTableMaxID("private_message_tbl", 1))
        ' A new message always starts with from_user_deleted = 0 and the server's UTC time. A
        ' Nothing subject or body is stored as an empty string.
        ExecLibrarySql("INSERT INTO private_message_tbl (message_id, from_user_id, from_user_deleted, date_created, subject, message, ext_values, folder_id) VALUES (@id, @from, 0, GETUTCDATE(), @subject, @message, @ext, @folder)",
            "@id", message.ID, "@from", message.FromUserID, "@subject", If(message.Subject, ""), "@message", If(message.Message, ""), "@ext", message.Ext_Values, "@folder", message.FolderID)
        ' A Nothing Recipients array is treated as empty, so the message row is still stored, just
        ' with no recipient rows. Each recipient gets its own id, and its PrivateMessageID is
        ' overwritten with the new message id.
        For Each recipient As PrivateMessageRecipientData In If(message.Recipients, New PrivateMessageRecipientData() {})
            recipient.SetID(GetTableMaxID("private_message_recipient_tbl", 1))
            recipient.PrivateMessageID = message.ID
            ' Every recipient row starts as unread and not deleted, whatever the recipient object
            ' carried.
            ExecLibrarySql("INSERT INTO private_message_recipient_tbl (recipient_id, message_id, to_user_id, is_read, folder_id, ext_values, deleted) VALUES (@id, @message, @to, 0, @folder, @ext, 0)",
                "@id", recipient.Id, "@message", message.ID, "@to", recipient.ToUserID, "@folder", recipient.FolderID, "@ext", recipient.Ext_Values)
        Next
        ' Reads the message back as its sender. With folder 0 the sent-items branch is off, but
        ' the branch for messageId > 0 and from_user_id = @user matches. For example, message 57
        ' from user 3 is found by (3, 0, 57, 1, 1, 0) even if user 3 is not a recipient. Gives
        ' Nothing if no row comes back.
        Return GetPrivateMessages(message.FromUserID, 0, message.ID, 1, 1, 0).FirstOrDefault()
    End Function

    ''' <summary>
    ''' The user's messages (sent ones when folderId is 1, received ones otherwise; just messageId
    ''' when it is above 0), newest first, one page of pageSize.
    ''' </summary>
    Public Function GetPrivateMessages(ByVal userId As Long, ByVal folderId As Long, ByVal messageId As Long, ByVal pageSize As Integer, ByVal page As Integer, ByVal extValues As Integer) As PrivateMessageData()
        ' The WHERE clause has three branches. Folder 1 gives the user's sent messages not hidden
        ' by DeletePrivateMessage. Any other folder gives messages with a live recipient row for
        ' the user. The third branch matches a message the user sent, only when messageId is above
        ' 0. A messageId of 0 disables the id filter.
        Dim messages As List(Of PrivateMessageData) = ReadList(AddressOf ReadPrivateMessage, MessageSelect &
            "WHERE (@message_id = 0 OR m.message_id = @message_id) AND ((@folder = 1 AND m.from_user_id = @user AND m.from_user_deleted = 0) OR (@folder <> 1 AND EXISTS (SELECT 1 FROM private_message_recipient_tbl r WHERE r.message_id = m.message_id AND r.to_user_id = @user AND r.deleted = 0)) OR (@message_id > 0 AND m.from_user_id = @user)) ORDER BY m.date_created DESC",
            "@message_id", messageId, "@folder", folderId, "@user", userId)
        ' Paging happens in memory after every matching row has been read. For example, pageSize
        ' 10 and page 3 skip 20 rows and take 10. Page 0 or 1 starts at the first row, and a
        ' pageSize of 0 or less returns everything.
        If pageSize > 0 Then messages = messages.Skip(Math.Max(0, page - 1) * pageSize).Take(pageSize).ToList()
        ' Recipients are loaded only for the rows left after paging, one query per message.
        For Each message As PrivateMessageData In messages
            message.Recipients = ReadRecipients(message.ID)
        Next
        Return messages.ToArray()
    End Function

    ''' <summary>
    ''' Maps each filterable property to a column of the derived table "messages", which
    ''' criteria.PopulateCommand uses to build the command. That table joins every non-deleted
    ''' recipient row, so a message with no live recipient never appears. A message with several
    ''' recipients can come back once per recipient unless the criteria narrow it, for example by
    ''' RecipientUserId.
    ''' </summary>
    Public Function GetPrivateMessageList(ByVal criteria As Criteria(Of PrivateMessageProperty)) As List(Of PrivateMessageData)
        Dim columns As New Dictionary(Of PrivateMessageProperty, String) From {{PrivateMessageProperty.Id, "message_id"}, {PrivateMessageProperty.FromUserId, "from_user_id"}, {PrivateMessageProperty.Date, "date_created"}, {PrivateMessageProperty.Subject, "subject"}, {PrivateMessageProperty.FolderId, "folder_id"}, {PrivateMessageProperty.RecipientUserId, "to_user_id"}, {PrivateMessageProperty.IsRead, "is_read"}}
        Dim messages As New List(Of PrivateMessageData)
        ' The command is created from the connection before it is opened. Both are disposed when
        ' the block ends.
        Using conn As New SqlClient.SqlConnection(m_objRI.ConnectionString), command As SqlClient.SqlCommand = conn.CreateCommand()
            criteria.PopulateCommand(command, columns, "(SELECT m.message_id, m.from_user_id, u.user_name AS from_user_name, m.from_user_deleted, m.date_created, m.subject, m.message, m.ext_values, m.folder_id, r.to_user_id, r.is_read FROM private_message_tbl m INNER JOIN private_message_recipient_tbl r ON r.message_id = m.message_id AND r.deleted = 0 LEFT JOIN users u ON u.user_id = m.from_user_id) AS messages")
            conn.Open()
            ' The first result set holds the message rows in the shape ReadPrivateMessage reads.
            Using reader As SqlClient.SqlDataReader = command.ExecuteReader()
                While reader.Read()
                    messages.Add(ReadPrivateMessage(reader))
                End While
                ' A second result set, when the command has one, carries the total row count for
                ' paging. It is stored only when the criteria carry PagingInfo.
                If reader.NextResult() AndAlso reader.Read() AndAlso criteria.PagingInfo IsNot Nothing Then criteria.PagingInfo.TotalRecords = reader.GetInt32(0)
            End Using
        End Using
        ' Recipients are read only after the reader and connection are disposed, each through its
        ' own ReadRecipients query.
        For Each message As PrivateMessageData In messages
            message.Recipients = ReadRecipients(message.ID)
        Next
        Return messages
    End Function

    ''' <summary>Removes the message from the user's sent items, or from the user's received ones.</summary>
    Public Sub DeletePrivateMessage(ByVal messageId As Long, ByVal userId As Long, ByVal fromSentItems As Boolean)
        ' Deletion is a flag per side. The sender's flag hides the message from sent items, and a
        ' recipient's flag hides only that user's copy. The message row and the other recipients'
        ' rows stay, and a user who is neither sender nor recipient changes nothing.
        If fromSentItems Then
            ExecLibrarySql("UPDATE private_message_tbl SET from_user_deleted = 1 WHERE message_id = @id AND from_user_id = @user", "@id", messageId, "@user", userId)
        Else
            ExecLibrarySql("UPDATE private_message_recipient_tbl SET deleted = 1 WHERE message_id = @id AND to_user_id = @user", "@id", messageId, "@user", userId)
        End If
    End Sub

    ''' <summary>
    ''' Touches only the user's own recipient row. It does so even when that row is flagged deleted.
    ''' </summary>
    Public Sub MarkAsRead(ByVal userId As Long, ByVal messageId As Long)
        ExecLibrarySql("UPDATE private_message_recipient_tbl SET is_read = 1 WHERE message_id = @id AND to_user_id = @user", "@id", messageId, "@user", userId)
    End Sub

    ''' <summary>
    ''' Mirrors MarkAsRead, setting is_read back to 0 on the same row.
    ''' </summary>
    Public Sub MarkAsUnread(ByVal userId As Long, ByVal messageId As Long)
        ExecLibrarySql("UPDATE private_message_recipient_tbl SET is_read = 0 WHERE message_id = @id AND to_user_id = @user", "@id", messageId, "@user", userId)
    End Sub

    Public Function GetUnreadMessageCountForUser(ByVal userId As Long) As Integer
        ' Counts recipient rows rather than distinct messages, and skips rows hidden by
        ' DeletePrivateMessage. The count from ScalarLong is narrowed with CInt.
        Return CInt(ScalarLong("SELECT COUNT(*) FROM private_message_recipient_tbl WHERE to_user_id = @user AND is_read = 0 AND deleted = 0", "@user", userId))
    End Function

    ''' <summary>The ids of the user's messages (received, or sent when toUser is False) just before and after the message; True when either exists.</summary>
    Public Function GetAjacentPrivateMessagesForUser(ByVal userId As Long, ByVal messageId As Long, ByVal toUser As Boolean, ByRef previousMsgId As Long, ByRef nextMsgId As Long) As Boolean
        ' Picks the ownership test. Received means a live recipient row for the user; sent means
        ' the user is the sender and has not hidden it. The string is built from constants only,
        ' with the user passed as a parameter.
        Dim mine As String = If(toUser, "EXISTS (SELECT 1 FROM private_message_recipient_tbl r WHERE r.message_id = m.message_id AND r.to_user_id = @user AND r.deleted = 0)", "m.from_user_id = @user AND m.from_user_deleted = 0")
        ' Neighbours follow message_id order, not the date_created order GetPrivateMessages uses.
        ' For example, if the user has messages 4, 7 and 9 and messageId is 7, previous is 4 and
        ' next is 9.
        previousMsgId = ScalarLong("SELECT TOP 1 m.message_id FROM private_message_tbl m WHERE " & mine & " AND m.message_id < @id ORDER BY m.message_id DESC", "@user", userId, "@id", messageId)
        nextMsgId = ScalarLong("SELECT TOP 1 m.message_id FROM private_message_tbl m WHERE " & mine & " AND m.message_id > @id ORDER BY m.message_id", "@user", userId, "@id", messageId)
        ' True when either lookup gave an id above 0.
        Return previousMsgId > 0 OrElse nextMsgId > 0
    End Function

    ''' <summary>Sends one message to every member of the user group.</summary>
    Public Sub SendMessageToGroup(ByVal groupId As Long, ByVal fromUserId As Long, ByVal text As String, ByVal subject As String, ByVal extValues As Integer)
        ' One message object is shared by the whole group, so exactly one message row is stored,
        ' with one recipient row per member. FolderID is left at its default.
        Dim message As New PrivateMessageData With {.FromUserID = fromUserId, .Message = text, .Subject = subject, .Ext_Values = extValues}
        ' Members come from user_to_group_tbl for the group. An empty group still stores a
        ' message, just with no recipients.
        For Each userId As Long In ReadList(Function(r) Num(r, "user_id"), "SELECT user_id FROM user_to_group_tbl WHERE usergroup_id = @group", "@group", groupId)
            message.AddRecipient(New PrivateMessageRecipientData With {.ToUserID = userId, .Ext_Values = extValues})
        Next
        ' The stored copy returned by AddPrivateMessage is not used here.
        AddPrivateMessage(message)
    End Sub

    ''' <summary>The default email templates of a type (each a Collection: ID, Subject, Text, LanguageID).</summary>
    Public Function GetDefaultSubscriptionMessageByType(ByVal type As EkEnumeration.EmailMessageTypes) As Collection
        ' The initializer pairs are Collection.Add(item, key), so each template is a Collection
        ' keyed ID, Subject, Text and LanguageID. Default templates in the current content
        ' language sort first, and those in other languages follow.
        Return ReadLibraryRows(Function(r) New Collection From {{Num(r, "emailmessages_id"), "ID"}, {Text(r, "message_subject"), "Subject"}, {Text(r, "text_body"), "Text"}, {CInt(Num(r, "message_language")), "LanguageID"}},
            "SELECT emailmessages_id, message_subject, text_body, message_language FROM email_messages_tbl WHERE message_type = @type AND isDefault = 1 ORDER BY CASE WHEN message_language = @language THEN 0 ELSE 1 END", "@type", CLng(type), "@language", m_objRI.ContentLanguage)
    End Function
#End Region

#Region "Subscriptions"
    ''' <summary>
    ''' The shared shape of every subscription reader: keys ID, Name, Enabled and ContentLanguage.
    ''' Lookups by key in a Visual Basic Collection ignore case.
    ''' </summary>
    Private Shared Function SubscriptionRow(ByVal r As IDataRecord) As Collection
        Return New Collection From {{Num(r, "id"), "ID"}, {Text(r, "name"), "Name"}, {Flag(r, "enable"), "Enabled"}, {CInt(Num(r, "content_language")), "ContentLanguage"}}
    End Function

    Public Function GetSubscriptionByID(ByVal id As Long) As Collection
        ' Looks only in the current content language, so the same id stored under another language
        ' is not found.
        Return ReadLibraryRow(AddressOf SubscriptionRow, "SELECT id, name, enable, content_language FROM subscriptions_tbl WHERE id = @id AND content_language = @language", "@id", id, "@language", m_objRI.ContentLanguage)
    End Function

    Public Function GetSubscriptionByName(ByVal name As String) As Collection
        ' A Nothing name is searched as an empty string, in the current content language only.
        Return ReadLibraryRow(AddressOf SubscriptionRow, "SELECT id, name, enable, content_language FROM subscriptions_tbl WHERE name = @name AND content_language = @language", "@name", If(name, ""), "@language", m_objRI.ContentLanguage)
    End Function

    ''' <summary>Adds the subscription (SubscriptionName, Enabled) under a new id.</summary>
    Public Function AddSubscription(ByVal subscription As Collection) As Boolean
        ' The input keys are SubscriptionName and Enabled, not the Name key the readers give. ""
        ' and True are passed to Value as their defaults, and the new row gets the current content
        ' language.
        Dim id As Long = GetTableMaxID("subscriptions_tbl", 1)
        Return ExecLibrarySql("INSERT INTO subscriptions_tbl (id, name, enable, content_language) VALUES (@id, @name, @enable, @language)", "@id", id, "@name", Convert.ToString(Value(subscription, "SubscriptionName", "")), "@enable", CBool(Value(subscription, "Enabled", True)), "@language", m_objRI.ContentLanguage) > 0
    End Function

    Public Function UpdateSubscription(ByVal subscription As Collection) As Boolean
        ' subscription("ID") must be present, since Collection indexing raises an error for a
        ' missing key. Only the row in the current content language is updated.
        Return ExecLibrarySql("UPDATE subscriptions_tbl SET name = @name, enable = @enable WHERE id = @id AND content_language = @language", "@id", CLng(subscription("ID")), "@name", Convert.ToString(Value(subscription, "SubscriptionName", "")), "@enable", CBool(Value(subscription, "Enabled", True)), "@language", m_objRI.ContentLanguage) > 0
    End Function

    Public Function DeleteSubscription(ByVal id As Long) As Boolean
        ' Unlike the other subscription methods, this has no language filter, so the id is removed
        ' in every language. Objects' id lists in dynamic_data_tbl keep the id, and
        ' SubscriptionsFor simply finds no row for it.
        Return ExecLibrarySql("DELETE FROM subscriptions_tbl WHERE id = @id", "@id", id) > 0
    End Function

    Private Shared Function SubscriptionDefinition(ByVal objectType As EkEnumeration.CMSObjectTypes, ByVal properties As Boolean) As Integer
        ' Chooses the dynamic_data_tbl definition: Folder gives 1 for the id list and 2 for
        ' properties. Any other object type gives 3 and 4. For example, (Content, True) is 3 + 1 =
        ' 4.
        Return If(objectType = EkEnumeration.CMSObjectTypes.Folder, 1, 3) + If(properties, 1, 0)
    End Function

    Private Function ObjectSubscriptionIds(ByVal objectId As Long, ByVal objectType As EkEnumeration.CMSObjectTypes) As String
        ' The stored value is a semicolon-separated list of subscription ids for the current
        ' content language, for example "5;12;30".
        Return EkFunctions.ReadDbString(ExecLibraryScalar("SELECT value_string FROM dynamic_data_tbl WHERE object_id = @id AND content_language = @language AND definition_id = @definition", "@id", objectId, "@language", m_objRI.ContentLanguage, "@definition", SubscriptionDefinition(objectType, False)))
    End Function

    Private Sub SaveDynamicData(ByVal objectId As Long, ByVal definition As Integer, ByVal valueString As String)
        ' Runs an update or insert in one batch, so this path keeps at most one row per object,
        ' language and definition.
        ExecLibrarySql("IF EXISTS (SELECT 1 FROM dynamic_data_tbl WHERE object_id = @id AND content_language = @language AND definition_id = @definition) UPDATE dynamic_data_tbl SET value_string = @value WHERE object_id = @id AND content_language = @language AND definition_id = @definition ELSE INSERT INTO dynamic_data_tbl (object_id, content_language, definition_id, value_string) VALUES (@id, @language, @definition, @value)",
            "@id", objectId, "@language", m_objRI.ContentLanguage, "@definition", definition, "@value", valueString)
    End Sub

    ''' <summary>Subscribes the object to the subscriptions (each a Collection with ID) besides those it has.</summary>
    Public Function AddSubscriptionsForObject(ByVal objectId As Long, ByVal objectType As EkEnumeration.CMSObjectTypes, ByVal subscriptions As Collection) As Boolean
        ' Empty segments are dropped, so "" gives an empty list and ";5;;12" gives 5 and 12. Ids
        ' are compared as strings, so "05" and "5" count as different ids.
        Dim ids As New List(Of String)(ObjectSubscriptionIds(objectId, objectType).Split(";"c).Where(Function(s) s.Length > 0))
        ' Each element must be a Collection with an ID key. Ids already present are skipped, and
        ' new ones are appended after the existing ones.
        For Each subscription As Collection In subscriptions
            Dim id As String = Convert.ToString(subscription("ID"))
            If Not ids.Contains(id) Then ids.Add(id)
        Next
        ' For example, a stored "5;12" plus subscriptions 12 and 30 is saved as "5;12;30".
        SaveDynamicData(objectId, SubscriptionDefinition(objectType, False), String.Join(";", ids))
        Return True
    End Function

    Public Function ClearSubscriptionsForObject(ByVal objectId As Long, ByVal objectType As EkEnumeration.CMSObjectTypes) As Boolean
        ' Removes only the id list. The properties row (definition 2 or 4) stays.
        ExecLibrarySql("DELETE FROM dynamic_data_tbl WHERE object_id = @id AND content_language = @language AND definition_id = @definition", "@id", objectId, "@language", m_objRI.ContentLanguage, "@definition", SubscriptionDefinition(objectType, False))
        Return True
    End Function

    Public Function ClearAllPropertiesandSubscritionsfromObject(ByVal objectId As Long, ByVal objectType As EkEnumeration.CMSObjectTypes) As Boolean
        ' Removes both the id list and the properties row of the object in the current content
        ' language, as one DELETE.
        ExecLibrarySql("DELETE FROM dynamic_data_tbl WHERE object_id = @id AND content_language = @language AND definition_id IN (@subscriptions, @properties)", "@id", objectId, "@language", m_objRI.ContentLanguage, "@subscriptions", SubscriptionDefinition(objectType, False), "@properties", SubscriptionDefinition(objectType, True))
        Return True
    End Function

    ''' <summary>Drops the subscriptions of the content items listed (ContentBase items) of the folder.</summary>
    Public Function DeleteSubscriptionsForContentinFolder(ByVal folderId As Long, ByVal contents As EkContentCol) As Boolean
        ' Each item of the collection is treated as a ContentBase. Its id list and properties are
        ' cleared as content, one DELETE per item.
        For Each item As ContentBase In contents
            ClearAllPropertiesandSubscritionsfromObject(item.Id, EkEnumeration.CMSObjectTypes.Content)
        Next
        Return True
    End Function

    Private Function SubscriptionsFor(ByVal objectId As Long, ByVal objectType As EkEnumeration.CMSObjectTypes) As Collection
        ' Semicolons are turned into commas before the list reaches dbo.splitid, so "5;12" is
        ' passed as "5,12". Rows are read in the current content language and ordered by name.
        Return ReadLibraryRows(AddressOf SubscriptionRow, "SELECT id, name, enable, content_language FROM subscriptions_tbl WHERE content_language = @language AND id IN (SELECT id FROM dbo.splitid(REPLACE(@ids, ';', ','), ',')) ORDER BY name", "@language", m_objRI.ContentLanguage, "@ids", ObjectSubscriptionIds(objectId, objectType))
    End Function

    Public Function GetSubscriptionsForContent(ByVal contentId As Long) As Collection
        Return SubscriptionsFor(contentId, EkEnumeration.CMSObjectTypes.Content)
    End Function

    Public Function GetSubscriptionsForFolder(ByVal folderId As Long) As Collection
        Return SubscriptionsFor(folderId, EkEnumeration.CMSObjectTypes.Folder)
    End Function

    ''' <summary>
    ''' The position of each name is its position in the stored string. This order must match the
    ''' values array in UpdateSubscriptionPropertiesForObject, since inserting a name in the middle
    ''' would shift the meaning of every stored string.
    ''' </summary>
    Private Shared ReadOnly SubscriptionPropertyNames As String() = {"BreakInheritance", "NotificationType", "SuspendNextNotification", "SendNextNotification", "Subject", "URL", "EmailFrom", "FileLocation", "WebLocation", "OptOutID", "DefaultMessageID", "SummaryID", "ContentID", "UseContentTitle", "UnsubscribeID", "UseContentLink"}

    ''' <summary>The object's subscription properties under their names (BreakInheritance ... UseContentLink); empty when it has none.</summary>
    Public Function GetSubscriptionPropertiesForObject(ByVal objectId As Long, ByVal objectType As EkEnumeration.CMSObjectTypes) As Collection
        Dim result As New Collection
        ' Reads the properties row: definition 2 for folders, 4 for other types.
        Dim valueString As String = EkFunctions.ReadDbString(ExecLibraryScalar("SELECT value_string FROM dynamic_data_tbl WHERE object_id = @id AND content_language = @language AND definition_id = @definition", "@id", objectId, "@language", m_objRI.ContentLanguage, "@definition", SubscriptionDefinition(objectType, True)))
        ' An object without stored properties gives an empty Collection rather than Nothing.
        If valueString.Length = 0 Then Return result
        Dim values As String() = valueString.Split(";"c)
        ' Pairs values and names up to the shorter of the two. For example, "1;0;0" gives
        ' BreakInheritance "1", NotificationType "0" and SuspendNextNotification "0". Extra values
        ' beyond the sixteen names are ignored, and the values stay strings.
        For i As Integer = 0 To Math.Min(values.Length, SubscriptionPropertyNames.Length) - 1
            result.Add(values(i), SubscriptionPropertyNames(i))
        Next
        Return result
    End Function

    ''' <summary>Stores the object's subscription properties (in the order GetSubscriptionPropertiesForObject reads them).</summary>
    Public Function UpdateSubscriptionPropertiesForObject(ByVal objectId As Long, ByVal objectType As EkEnumeration.CMSObjectTypes, ByVal data As SubscriptionPropertiesData) As Boolean
        ' The first three flags become 0 or 1 through Convert.ToInt32, and NotificationType
        ' becomes its Integer value through CInt. The order follows SubscriptionPropertyNames.
        Dim values As Object() = {Convert.ToInt32(data.BreakInheritance), CInt(data.NotificationType), Convert.ToInt32(data.SuspendNextNotification), Convert.ToInt32(data.SendNextNotification), data.Subject, data.URL, data.EmailFrom, data.FileLocation, data.WebLocation, data.OptOutID, data.DefaultMessageID, data.SummaryID, data.ContentID, data.UseContentTitle, data.UnsubscribeID, data.UseContentLink}
        ' Convert.ToString turns Nothing into "", and any semicolon inside a value becomes a comma
        ' so it cannot split into an extra field. A subject "A;B" therefore reads back as "A,B".
        SaveDynamicData(objectId, SubscriptionDefinition(objectType, True), String.Join(";", values.Select(Function(v) Convert.ToString(v).Replace(";", ","))))
        Return True
    End Function
#End Region

#Region "Approvals"
    ''' <summary>Sends the content back to its author: its approval chain state is cleared.</summary>
    Public Sub DeclineApproval(ByVal contentId As Long)
        ' Two statements in one batch, both limited to the current content language. The approval
        ' rows are deleted and content_status is set to 'I'.
        ExecLibrarySql("DELETE FROM approval_status_tbl WHERE content_id = @id AND content_language = @language; UPDATE content SET content_status = 'I' WHERE content_id = @id AND content_language = @language", "@id", contentId, "@language", m_objRI.ContentLanguage)
    End Sub

    Public Sub AddDeclinationReason(ByVal contentId As Long, ByVal languageId As Integer, ByVal userId As Long, ByVal reason As String)
        ' Unlike DeclineApproval, the language is taken from the caller. A Nothing reason is
        ' stored as an empty string and the time is the server's UTC time.
        ExecLibrarySql("INSERT INTO content_decline_tbl (content_id, content_language, user_id, reason, date_created) VALUES (@id, @language, @user, @reason, GETUTCDATE())", "@id", contentId, "@language", languageId, "@user", userId, "@reason", If(reason, ""))
    End Sub
#End Region

#Region "Permissions"
    ''' <summary>
    ''' Maps the flag names used in permission rows to permissions_tbl columns; OverwriteLib is
    ''' stored in extra1_pvlg. Insert and update build their column lists and parameters in the same
    ''' loop over this map, so names and values always line up.
    ''' </summary>
    Private Shared ReadOnly PermissionColumns As New Dictionary(Of String, String) From {
        {"ReadOnly", "read_only_pvlg"}, {"Add", "add_pvlg"}, {"Edit", "edit_pvlg"}, {"Delete", "delete_pvlg"}, {"Restore", "restore_pvlg"},
        {"ReadOnlyLib", "lib_read_only"}, {"AddToHyperlinkLib", "add_lib_hyper"}, {"AddToImageLib", "add_lib_image"}, {"AddToFileLib", "add_lib_file"},
        {"OverwriteLib", "extra1_pvlg"}, {"AddFolders", "add_folders"}, {"EditFolders", "edit_folders"}, {"DeleteFolders", "delete_folders"},
        {"Collections", "navigation"}, {"EditProperties", "edit_properties"}, {"EditApprovals", "edit_approvals"}, {"EditQlinks", "edit_qlinks"}, {"TransverseFolder", "transverse_folder"}}

    ''' <summary>The value under the key (any case) of a permission row, a Hashtable or a keyed Collection.</summary>
    Private Shared Function Key(ByVal row As Object, ByVal name As String) As Object
        ' A Collection is looked up by key, which in a Visual Basic Collection ignores case. A
        ' missing key gives Nothing.
        Dim keyed As Collection = TryCast(row, Collection)
        If keyed IsNot Nothing Then Return If(keyed.Contains(name), keyed(name), Nothing)
        ' Anything that is neither a Collection nor a Hashtable makes this cast fail.
        Dim table As Hashtable = CType(row, Hashtable)
        ' Hashtable keys are compared as strings ignoring case, and the first matching key wins.
        For Each k As Object In table.Keys
            If String.Equals(Convert.ToString(k), name, StringComparison.OrdinalIgnoreCase) Then Return table(k)
        Next
        Return Nothing
    End Function

    Private Shared Function IdOrNull(ByVal value As Object) As Object
        Dim id As Long
        ' Only a value that parses to a Long above 0 is kept. For example, "12" gives 12, while 0,
        ' -3, "" or a missing key give DBNull.
        Return If(Long.TryParse(Convert.ToString(value), id) AndAlso id > 0, CObj(id), DBNull.Value)
    End Function

    ''' <summary>The where-clause naming the row's item (FolderId or ContentId) and holder (UserID or UserGroupID).</summary>
    Private Shared Function PermissionRow(ByVal row As Object, ByVal parameters As List(Of Object)) As String
        ' The parameters are added as flat name/value pairs, the form ExecLibrarySql is called
        ' with throughout.
        parameters.AddRange({"@folder", IdOrNull(Key(row, "FolderId")), "@content", IdOrNull(Key(row, "ContentId")), "@user", IdOrNull(Key(row, "UserID")), "@group", IdOrNull(Key(row, "UserGroupID"))})
        ' ISNULL maps every missing id to -1 on both sides, so NULL matches NULL. For example,
        ' FolderId 5 and UserID 3 match only the row with folder_id 5, user_id 3, and content_id
        ' and usergroup_id NULL.
        Return "ISNULL(folder_id, -1) = ISNULL(@folder, -1) AND ISNULL(content_id, -1) = ISNULL(@content, -1) AND ISNULL(user_id, -1) = ISNULL(@user, -1) AND ISNULL(usergroup_id, -1) = ISNULL(@group, -1)"
    End Function

    ''' <summary>Adds a permission row from a Hashtable (as GetItemPermissions gives) or a keyed Collection (its flags by name).</summary>
    Public Function AddItemPermission(ByVal row As Object) As Boolean
        Dim parameters As New List(Of Object)
        ' Called only for the four id parameters; the where-clause it returns is not needed for an
        ' insert.
        PermissionRow(row, parameters)
        Dim columns As New List(Of String)
        For Each pair In PermissionColumns
            columns.Add(pair.Value)
            ' A flag absent from the row is written as False, and every column in
            ' PermissionColumns is always written.
            parameters.AddRange({"@" & pair.Value, EkFunctions.ReadDbBool(If(Key(row, pair.Key), False))})
        Next
        ' No check for an existing row with the same item and holder is made first. True when the
        ' insert affected a row.
        Return ExecLibrarySql("INSERT INTO permissions_tbl (folder_id, content_id, user_id, usergroup_id, " & String.Join(", ", columns) & ") VALUES (@folder, @content, @user, @group, " & String.Join(", ", columns.Select(Function(c) "@" & c)) & ")", parameters.ToArray()) > 0
    End Function

    Public Function DeleteItemPermission(ByVal row As Hashtable) As Boolean
        Dim parameters As New List(Of Object)
        ' Deletes every row matching the exact item and holder combination.
        ' DeleteItemPermissionv2_0 does the same for a Collection row.
        Return ExecLibrarySql("DELETE FROM permissions_tbl WHERE " & PermissionRow(row, parameters), parameters.ToArray()) > 0
    End Function

    Public Function DeleteItemPermissionv2_0(ByVal row As Collection) As Boolean
        Dim parameters As New List(Of Object)
        Return ExecLibrarySql("DELETE FROM permissions_tbl WHERE " & PermissionRow(row, parameters), parameters.ToArray()) > 0
    End Function

    ''' <summary>Writes the flags the row (FolderId or ContentId, UserID or UserGroupID, the flags by name) carries.</summary>
    Public Function UpdateItemPermissionv2_0(ByVal row As Collection) As Boolean
        Dim parameters As New List(Of Object)
        Dim where As String = PermissionRow(row, parameters)
        Dim sets As New List(Of String)
        For Each pair In PermissionColumns
            Dim flag As Object = Key(row, pair.Key)
            ' A flag the row lacks is left unchanged in the table, so callers can update a subset.
            ' A key present with the value Nothing is skipped the same way.
            If flag Is Nothing Then Continue For
            sets.Add(pair.Value & " = @" & pair.Value)
            parameters.AddRange({"@" & pair.Value, EkFunctions.ReadDbBool(flag)})
        Next
        ' With no flags to write, no query runs and the result is False.
        If sets.Count = 0 Then Return False
        Return ExecLibrarySql("UPDATE permissions_tbl SET " & String.Join(", ", sets) & " WHERE " & where, parameters.ToArray()) > 0
    End Function

    ''' <summary>Deletes every permission row a user or group (objectType) holds.</summary>
    Public Sub DeleteObjectPermission(ByVal id As Long, ByVal objectType As EkEnumeration.CMSObjectTypes)
        ' Any objectType other than UserGroup is treated as a user id.
        ExecLibrarySql(If(objectType = EkEnumeration.CMSObjectTypes.UserGroup, "DELETE FROM permissions_tbl WHERE usergroup_id = @id", "DELETE FROM permissions_tbl WHERE user_id = @id"), "@id", id)
    End Sub

    ''' <summary>
    ''' Carries only six flags into PermissionData, each defaulting to False when absent. No item or
    ''' holder ids are copied.
    ''' </summary>
    Private Shared Function ToPermissionData(ByVal row As Object) As PermissionData
        Dim data As New PermissionData()
        data.CanAdd = EkFunctions.ReadDbBool(If(Key(row, "Add"), False))
        data.CanEdit = EkFunctions.ReadDbBool(If(Key(row, "Edit"), False))
        data.CanDelete = EkFunctions.ReadDbBool(If(Key(row, "Delete"), False))
        data.CanRestore = EkFunctions.ReadDbBool(If(Key(row, "Restore"), False))
        data.IsReadOnly = EkFunctions.ReadDbBool(If(Key(row, "ReadOnly"), False))
        data.CanEditApprovals = EkFunctions.ReadDbBool(If(Key(row, "EditApprovals"), False))
        Return data
    End Function

    Public Sub OnBeforeUpdatePermission(ByVal row As Collection)
        ' Each strategy gets its own args and its own PermissionData built from the row. The
        ' cancel check runs right after that strategy, before the next one is called.
        For Each strategy As PermissionStrategy In GetStrategies(Of PermissionStrategy)("Permission")
            Dim args As CmsEventArgs = StrategyArgs(0)
            strategy.OnBeforeUpdatePermissionData(ToPermissionData(row), args)
            strategy.CheckCancelAction("OnBeforeUpdatePermission", args)
        Next
    End Sub

    Public Sub OnAfterUpdatePermission(ByVal row As Collection)
        ' The after event has no cancel check, and each strategy again gets fresh args with id 0.
        For Each strategy As PermissionStrategy In GetStrategies(Of PermissionStrategy)("Permission")
            strategy.OnAfterUpdatePermissionData(ToPermissionData(row), StrategyArgs(0))
        Next
    End Sub

    Public Sub OnBeforeDeletePermission(ByVal row As Collection)
        ' Same sequence as OnBeforeUpdatePermission, with the delete hooks and their own cancel
        ' action name.
        For Each strategy As PermissionStrategy In GetStrategies(Of PermissionStrategy)("Permission")
            Dim args As CmsEventArgs = StrategyArgs(0)
            strategy.OnBeforeDeletePermissionData(ToPermissionData(row), args)
            strategy.CheckCancelAction("OnBeforeDeletePermission", args)
        Next
    End Sub

    Public Sub OnAfterDeletePermission(ByVal row As Collection)
        ' The after delete event calls every strategy without a cancel check.
        For Each strategy As PermissionStrategy In GetStrategies(Of PermissionStrategy)("Permission")
            strategy.OnAfterDeletePermissionData(ToPermissionData(row), StrategyArgs(0))
        Next
    End Sub

    Public Sub OnBeforeUpdateItemInheritance(ByVal itemId As Long, ByVal requestType As String, ByVal enable As Boolean)
        ' Here the args carry the item id instead of 0, and the cancel check follows each strategy
        ' in turn.
        For Each strategy As PermissionStrategy In GetStrategies(Of PermissionStrategy)("Permission")
            Dim args As CmsEventArgs = StrategyArgs(itemId)
            strategy.OnBeforeUpdateItemInheritance(itemId, requestType, enable, args)
            strategy.CheckCancelAction("OnBeforeUpdateItemInheritance", args)
        Next
    End Sub

    Public Sub OnAfterUpdateItemInheritance(ByVal itemId As Long, ByVal requestType As String, ByVal enable As Boolean)
        ' Every strategy is told of the change with args built from the item id, and no cancel
        ' check is made.
        For Each strategy As PermissionStrategy In GetStrategies(Of PermissionStrategy)("Permission")
            strategy.OnAfterUpdateItemInheritance(itemId, requestType, enable, StrategyArgs(itemId))
        Next
    End Sub

    Public Sub OnBeforeUpdatePrivateSetting(ByVal itemId As Long, ByVal requestType As String, ByVal enable As Boolean)
        ' Same before-and-check sequence as the inheritance event, under its own action name.
        For Each strategy As PermissionStrategy In GetStrategies(Of PermissionStrategy)("Permission")
            Dim args As CmsEventArgs = StrategyArgs(itemId)
            strategy.OnBeforeUpdatePrivateSetting(itemId, requestType, enable, args)
            strategy.CheckCancelAction("OnBeforeUpdatePrivateSetting", args)
        Next
    End Sub

    Public Sub OnAfterUpdatePrivateSetting(ByVal itemId As Long, ByVal requestType As String, ByVal enable As Boolean)
        ' Calls each strategy's after hook with args built from the item id.
        For Each strategy As PermissionStrategy In GetStrategies(Of PermissionStrategy)("Permission")
            strategy.OnAfterUpdatePrivateSetting(itemId, requestType, enable, StrategyArgs(itemId))
        Next
    End Sub

    ''' <summary>Hands the smart form configuration whose index changed to the XML configuration strategies.</summary>
    Public Sub OnAfterUpdateXmlIndex(ByVal xmlConfigId As Long, ByVal transaction As System.Data.Common.DbTransaction)
        ' Only Id is set on the configuration handed to strategies. Each strategy gets new args
        ' that carry the caller's transaction.
        Dim config As New XmlConfigData With {.Id = xmlConfigId}
        For Each strategy As XmlConfigurationStrategy In GetStrategies(Of XmlConfigurationStrategy)("XmlConfiguration")
            strategy.OnAfterUpdateXmlIndex(config, New CmsEventArgs(xmlConfigId, m_RequestInfo, transaction))
        Next
    End Sub
#End Region

End Class
