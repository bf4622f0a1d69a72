''' <summary>
''' Discussion boards: boards (board_tbl), forums (forum_tbl), categories (category_tbl), topics
''' (topic_tbl over content), replies (tasks of type 13), and the board moderation lists: restricted
''' IPs (restricted_ip_tbl), replace words and emoticons (replace_word_tbl), user ranks
''' (user_rank_tbl), each tied to boards and users through applies_to_tbl.
''' </summary>
Partial Public Class EkContentRW

    ''' <summary>
    ''' The literal 13 in ReplySelect must stay equal to this value, because the queries that use
    ''' ReplySelect and those that pass ReplyType have to pick out the same reply rows.
    ''' </summary>
    Private Const ReplyType As Integer = 13

#Region "Applies to"
    ''' <summary>Ties an object (obj) to a target, e.g. a replace word to a board or a user to a rank.</summary>
    Public Sub AddAppliesTo(ByVal targetId As Long, ByVal targetType As EkEnumeration.CMSObjectTypes, ByVal objId As Long, ByVal objType As EkEnumeration.CMSObjectTypes)
        ' The IF NOT EXISTS guard makes the call repeatable: linking the same four values twice
        ' still leaves one row. Both enum values are stored as integers, so the enum numbering
        ' must not change while links exist.
        ExecLibrarySql("IF NOT EXISTS (SELECT 1 FROM applies_to_tbl WHERE target_id = @target AND target_type = @target_type AND obj_id = @obj AND obj_type = @obj_type) INSERT INTO applies_to_tbl (target_id, target_type, obj_id, obj_type) VALUES (@target, @target_type, @obj, @obj_type)", "@target", targetId, "@target_type", CInt(targetType), "@obj", objId, "@obj_type", CInt(objType))
    End Sub

    Public Sub DeleteAppliesTo(ByVal targetId As Long, ByVal targetType As EkEnumeration.CMSObjectTypes, ByVal objId As Long, ByVal objType As EkEnumeration.CMSObjectTypes)
        ' All four values must match, so this removes at most the one link AddAppliesTo would have
        ' made for the same arguments.
        ExecLibrarySql("DELETE FROM applies_to_tbl WHERE target_id = @target AND target_type = @target_type AND obj_id = @obj AND obj_type = @obj_type", "@target", targetId, "@target_type", CInt(targetType), "@obj", objId, "@obj_type", CInt(objType))
    End Sub

    Public Sub DeleteAppliesToByObject(ByVal objId As Long, ByVal objType As EkEnumeration.CMSObjectTypes)
        ' Every link where the id is the object is removed, whatever its target. Rows that hold
        ' the id as a target stay, which is why DeleteUserRank builds its own statement for ranks.
        ExecLibrarySql("DELETE FROM applies_to_tbl WHERE obj_id = @obj AND obj_type = @obj_type", "@obj", objId, "@obj_type", CInt(objType))
    End Sub

    Private Function BoardsOf(ByVal objId As Long, ByVal objType As EkEnumeration.CMSObjectTypes) As FolderData()
        ' Only links whose target_type is DiscussionBoard are returned. The LEFT JOIN keeps a link
        ' whose folder row is gone, so such a link still yields an entry, with its name read from
        ' a NULL column.
        Return ReadList(Function(r) New FolderData With {.Id = Num(r, "target_id"), .Name = Text(r, "folder_name")}, "SELECT a.target_id, f.folder_name FROM applies_to_tbl a LEFT JOIN content_folder_tbl f ON f.folder_id = a.target_id WHERE a.obj_id = @obj AND a.obj_type = @obj_type AND a.target_type = @board", "@obj", objId, "@obj_type", CInt(objType), "@board", CInt(EkEnumeration.CMSObjectTypes.DiscussionBoard)).ToArray()
    End Function
#End Region

#Region "Restricted IPs"
    ''' <summary>The id of the restriction on exactly this mask, 0 when there is none.</summary>
    Public Function IsIpRestricted(ByVal ipMask As String) As Long
        ' The mask is compared for equality, not as a pattern, and Nothing is sent as an empty
        ' string. When several rows share a mask, TOP 1 returns one of their ids.
        Return ScalarLong("SELECT TOP 1 restricted_ip_id FROM restricted_ip_tbl WHERE ip_mask = @mask", "@mask", If(ipMask, ""))
    End Function

    Public Function AddEditRestrictedIP(ByVal restriction As RestrictedIP) As RestrictedIP
        ' An id of 0 or less marks a new restriction. The id is taken from GetTableMaxID and set
        ' on the object before the insert, so the row and the returned object carry the same id.
        If restriction.RestrictedID <= 0 Then
            restriction.SetRestrictedID(GetTableMaxID("restricted_ip_tbl", 1))
            ' restricted_since is stamped in UTC only here, on insert. The update branch changes
            ' the mask alone and keeps the original date.
            ExecLibrarySql("INSERT INTO restricted_ip_tbl (restricted_ip_id, ip_mask, restricted_since) VALUES (@id, @mask, GETUTCDATE())", "@id", restriction.RestrictedID, "@mask", If(restriction.IPMask, ""))
        Else
            ExecLibrarySql("UPDATE restricted_ip_tbl SET ip_mask = @mask WHERE restricted_ip_id = @id", "@id", restriction.RestrictedID, "@mask", If(restriction.IPMask, ""))
        End If
        ' The caller's object is returned, now holding its assigned id.
        Return restriction
    End Function

    Public Sub DeleteRestrictedIP(ByVal id As Long)
        ' The links are removed first, then the restriction row. These are two separate
        ' statements, so no applies_to_tbl row is left naming the deleted id as a RestrictedIP
        ' object.
        DeleteAppliesToByObject(id, EkEnumeration.CMSObjectTypes.RestrictedIP)
        ExecLibrarySql("DELETE FROM restricted_ip_tbl WHERE restricted_ip_id = @id", "@id", id)
    End Sub

    Private Function ReadRestrictedIPs(ByVal where As String, ByVal ParamArray parameters() As Object) As RestrictedIP()
        ' The where text is joined straight into the SQL, so callers pass fixed clauses and give
        ' values as name/value pairs in parameters. Rows come back ordered by mask.
        Dim list As List(Of RestrictedIP) = ReadList(Function(r)
                                                                        Dim item As New RestrictedIP With {.IPMask = Text(r, "ip_mask")}
                                                                        item.SetRestrictedID(Num(r, "restricted_ip_id"))
                                                                        item.SetRestrictedSince(DateOf(r, "restricted_since"))
                                                                        Return item
                                                                    End Function, "SELECT r.restricted_ip_id, r.ip_mask, r.restricted_since FROM restricted_ip_tbl r " & where & " ORDER BY r.ip_mask", parameters)
        ' After ReadList has returned the full list, one BoardsOf query runs per restriction.
        ' Reading n restrictions therefore costs n+1 queries.
        For Each item As RestrictedIP In list
            item.AppliesTo = BoardsOf(item.RestrictedID, EkEnumeration.CMSObjectTypes.RestrictedIP)
        Next
        Return list.ToArray()
    End Function

    ''' <summary>The restriction (all when id is 0) with the boards it applies to.</summary>
    Public Function SelectRestrictedIP(ByVal id As Long) As RestrictedIP()
        ' The @id = 0 test turns the filter off, so 0 returns every restriction, and an id with no
        ' row returns an empty array.
        Return ReadRestrictedIPs("WHERE (@id = 0 OR r.restricted_ip_id = @id)", "@id", id)
    End Function

    Public Function SelectRestrictedIPByBoard(ByVal boardId As Long) As RestrictedIP()
        ' A restriction is included when some link has it as a RestrictedIP object and has
        ' target_id equal to boardId. The target's type is not checked.
        Return ReadRestrictedIPs("WHERE r.restricted_ip_id IN (SELECT obj_id FROM applies_to_tbl WHERE target_id = @board AND obj_type = @type)", "@board", boardId, "@type", CInt(EkEnumeration.CMSObjectTypes.RestrictedIP))
    End Function
#End Region

#Region "Replace words and emoticons"
    Public Function AddEditReplaceWord(ByVal word As ReplaceWord, ByVal isEmoticon As Boolean) As ReplaceWord
        ' An id of 0 or less means insert with a new id from GetTableMaxID; any other id updates
        ' that row. A Nothing old or new word is stored as an empty string.
        If word.ID <= 0 Then
            word.SetID(GetTableMaxID("replace_word_tbl", 1))
            ' The kind stored comes from isEmoticon, not from word.IsEmoticon, so the argument
            ' decides whether the row is a word or an emoticon.
            ExecLibrarySql("INSERT INTO replace_word_tbl (replace_word_id, old_word, new_word, language_id, is_regex, is_emoticon) VALUES (@id, @old, @new, @language, @regex, @emoticon)", "@id", word.ID, "@old", If(word.OldWord, ""), "@new", If(word.NewWord, ""), "@language", word.LanguageID, "@regex", word.IsRegex, "@emoticon", isEmoticon)
        Else
            ExecLibrarySql("UPDATE replace_word_tbl SET old_word = @old, new_word = @new, language_id = @language, is_regex = @regex, is_emoticon = @emoticon WHERE replace_word_id = @id", "@id", word.ID, "@old", If(word.OldWord, ""), "@new", If(word.NewWord, ""), "@language", word.LanguageID, "@regex", word.IsRegex, "@emoticon", isEmoticon)
        End If
        ' The flag is copied back so that the returned object matches the row just written.
        word.IsEmoticon = isEmoticon
        Return word
    End Function

    Public Sub DeleteReplaceWord(ByVal id As Long)
        ' As with restricted IPs, the board links go first and then the word row.
        DeleteAppliesToByObject(id, EkEnumeration.CMSObjectTypes.ReplaceWord)
        ExecLibrarySql("DELETE FROM replace_word_tbl WHERE replace_word_id = @id", "@id", id)
    End Sub

    Private Function ReadReplaceWords(ByVal where As String, ByVal ParamArray parameters() As Object) As ReplaceWord()
        ' The LEFT JOIN to language_type keeps words whose language has no row there. Rows are
        ' ordered by the old word, and each one then gets its own BoardsOf query.
        Dim list As List(Of ReplaceWord) = ReadList(AddressOf ReadReplaceWord,
            "SELECT w.replace_word_id, w.old_word, w.new_word, w.language_id, l.language_name, w.is_regex, w.is_emoticon FROM replace_word_tbl w LEFT JOIN language_type l ON l.language_id = w.language_id " & where & " ORDER BY w.old_word", parameters)
        For Each item As ReplaceWord In list
            item.AppliesTo = BoardsOf(item.ID, EkEnumeration.CMSObjectTypes.ReplaceWord)
        Next
        Return list.ToArray()
    End Function

    ''' <summary>The word (all when id is 0) of the kind asked, with the boards it applies to.</summary>
    Public Function SelectReplaceWord(ByVal id As Long, ByVal isEmoticon As Boolean) As ReplaceWord()
        ' Emoticons and replace words are kept apart by is_emoticon. Asking for an id with the
        ' other kind's flag therefore returns an empty array, and id 0 returns all of the kind
        ' asked.
        Return ReadReplaceWords("WHERE (@id = 0 OR w.replace_word_id = @id) AND w.is_emoticon = @emoticon", "@id", id, "@emoticon", isEmoticon)
    End Function

    Public Function SelectEmoticons() As ReplaceWord()
        ' Id 0 with the emoticon flag returns every emoticon, ordered by its old word.
        Return SelectReplaceWord(0, True)
    End Function

    ''' <summary>The replace words of a board (in a language when languageId is above 0).</summary>
    Public Function SelectReplaceWordByBoard(ByVal boardId As Long, ByVal languageId As Integer) As ReplaceWord()
        ' Emoticons are always left out. languageId 0 accepts every language. As in
        ' SelectRestrictedIPByBoard, only target_id and obj_type are matched against the link.
        Return ReadReplaceWords("WHERE w.is_emoticon = 0 AND (@language = 0 OR w.language_id = @language) AND w.replace_word_id IN (SELECT obj_id FROM applies_to_tbl WHERE target_id = @board AND obj_type = @type)", "@board", boardId, "@language", languageId, "@type", CInt(EkEnumeration.CMSObjectTypes.ReplaceWord))
    End Function
#End Region

    Private Shared Function ReadReplaceWord(ByVal r As IDataRecord) As ReplaceWord
        ' The column names must match the select list in ReadReplaceWords. The id is set through
        ' SetID after the initializer, not inside it.
        Dim word As New ReplaceWord With {.OldWord = Text(r, "old_word"), .NewWord = Text(r, "new_word"), .LanguageID = CInt(Num(r, "language_id")), .LanguageName = Text(r, "language_name"), .IsRegex = Flag(r, "is_regex"), .IsEmoticon = Flag(r, "is_emoticon")}
        word.SetID(Num(r, "replace_word_id"))
        Return word
    End Function

    Private Shared Function ReadUserRank(ByVal r As IDataRecord) As UserRank
        ' This maps the columns selected in ReadUserRanks, so a column added there must also be
        ' read here.
        Dim rank As New UserRank With {.Name = Text(r, "rank_name"), .Posts = CInt(Num(r, "posts")), .IconImage = Text(r, "icon_image"), .StartGroup = Flag(r, "start_group")}
        rank.SetID(Num(r, "user_rank_id"))
        Return rank
    End Function

#Region "User ranks"
    Public Function AddEditUserRank(ByVal rank As UserRank) As UserRank
        ' This uses the same insert-or-update rule as the other moderation lists: an id of 0 or
        ' less gets a new id from GetTableMaxID. The rank's board and user links are not touched
        ' here.
        If rank.ID <= 0 Then
            rank.SetID(GetTableMaxID("user_rank_tbl", 1))
            ExecLibrarySql("INSERT INTO user_rank_tbl (user_rank_id, rank_name, posts, icon_image, start_group) VALUES (@id, @name, @posts, @icon, @start)", "@id", rank.ID, "@name", If(rank.Name, ""), "@posts", rank.Posts, "@icon", If(rank.IconImage, ""), "@start", rank.StartGroup)
        Else
            ExecLibrarySql("UPDATE user_rank_tbl SET rank_name = @name, posts = @posts, icon_image = @icon, start_group = @start WHERE user_rank_id = @id", "@id", rank.ID, "@name", If(rank.Name, ""), "@posts", rank.Posts, "@icon", If(rank.IconImage, ""), "@start", rank.StartGroup)
        End If
        Return rank
    End Function

    Public Sub DeleteUserRank(ByVal id As Long)
        ' A rank is the object in rank-to-board links and the target in user-to-rank links, so
        ' both directions are deleted. This happens in the same batch and before the rank row
        ' itself.
        ExecLibrarySql("DELETE FROM applies_to_tbl WHERE (obj_id = @id AND obj_type = @rank) OR (target_id = @id AND target_type = @rank); DELETE FROM user_rank_tbl WHERE user_rank_id = @id", "@id", id, "@rank", CInt(EkEnumeration.CMSObjectTypes.UserRank))
    End Sub

    Private Function ReadUserRanks(ByVal where As String, ByVal ParamArray parameters() As Object) As UserRank()
        ' Ordering by posts ascending lists ranks from the lowest post threshold up. Ranks with
        ' equal post counts have no fixed order.
        Dim list As List(Of UserRank) = ReadList(AddressOf ReadUserRank,
            "SELECT k.user_rank_id, k.rank_name, k.posts, k.icon_image, k.start_group FROM user_rank_tbl k " & where & " ORDER BY k.posts", parameters)
        For Each item As UserRank In list
            item.AppliesTo = BoardsOf(item.ID, EkEnumeration.CMSObjectTypes.UserRank)
        Next
        Return list.ToArray()
    End Function

    ''' <summary>The rank (all when id is 0), fewest posts first.</summary>
    Public Function SelectUserRank(ByVal id As Long) As UserRank()
        ' Id 0 returns every rank; any other id returns at most that rank.
        Return ReadUserRanks("WHERE (@id = 0 OR k.user_rank_id = @id)", "@id", id)
    End Function

    ''' <summary>A board's ranks, fewest posts first.</summary>
    Public Function SelectUserRankByBoard(ByVal boardId As Long) As UserRank()
        ' A rank belongs to a board when a link holds it as a UserRank object with target_id equal
        ' to boardId.
        Return ReadUserRanks("WHERE k.user_rank_id IN (SELECT obj_id FROM applies_to_tbl WHERE target_id = @board AND obj_type = @type)", "@board", boardId, "@type", CInt(EkEnumeration.CMSObjectTypes.UserRank))
    End Function

    ''' <summary>The rank the user holds on the board, 0 when none.</summary>
    Public Function SelectRankforUser(ByVal boardId As Long, ByVal userId As Long) As Long
        ' The inner query finds the ranks linked to the board. The outer one picks the user's
        ' user-to-rank link among them. When more than one qualifies, no order is given, so any of
        ' them may be returned.
        Return ScalarLong("SELECT TOP 1 a.target_id FROM applies_to_tbl a WHERE a.obj_id = @user AND a.obj_type = @user_type AND a.target_type = @rank AND a.target_id IN (SELECT obj_id FROM applies_to_tbl WHERE target_id = @board AND obj_type = @rank)", "@user", userId, "@user_type", CInt(EkEnumeration.CMSObjectTypes.User), "@rank", CInt(EkEnumeration.CMSObjectTypes.UserRank), "@board", boardId)
    End Function

    ''' <summary>The users of a rank (rankId above 0), or the one user (userId) on a board, with their rank names.</summary>
    Public Function SelectUsersByRank(ByVal rankId As Long, ByVal userId As Long, ByVal boardId As Long) As UserData()
        ' Each filter is switched off by 0. For example, rankId 0, userId 5 and boardId 9 return
        ' user 5 only if they hold some rank linked to board 9. DISTINCT keeps a user who matches
        ' through several links to a single row.
        Return ReadList(Function(r) New UserData With {.Id = Num(r, "user_id"), .Username = Text(r, "user_name"), .FirstName = Text(r, "first_name"), .LastName = Text(r, "last_name"), .DisplayName = Text(r, "display_name"), .Email = Text(r, "email_address1")},
            "SELECT DISTINCT u.user_id, u.user_name, u.first_name, u.last_name, u.display_name, u.email_address1 FROM users u INNER JOIN applies_to_tbl a ON a.obj_id = u.user_id AND a.obj_type = @user_type AND a.target_type = @rank WHERE (@rank_id = 0 OR a.target_id = @rank_id) AND (@user_id = 0 OR u.user_id = @user_id) AND (@board = 0 OR a.target_id IN (SELECT obj_id FROM applies_to_tbl WHERE target_id = @board AND obj_type = @rank))",
            "@user_type", CInt(EkEnumeration.CMSObjectTypes.User), "@rank", CInt(EkEnumeration.CMSObjectTypes.UserRank), "@rank_id", rankId, "@user_id", userId, "@board", boardId).ToArray()
    End Function

    ''' <summary>The board of the topic and how many replies the user posted on it.</summary>
    Public Sub GetNumberofPosts(ByVal userId As Long, ByRef boardId As Long, ByRef posts As Integer, ByVal topicId As Long)
        ' The board is the parent folder of the folder that holds the topic. This must run first,
        ' because the count below is filtered by it.
        boardId = ScalarLong("SELECT TOP 1 forum.parent_id FROM content c INNER JOIN content_folder_tbl forum ON forum.folder_id = c.folder_id WHERE c.content_id = @topic", "@topic", topicId)
        ' Replies are counted across every topic in every forum of the board, not only the given
        ' topic. The join on both content id and language ties each reply to its language row.
        posts = CInt(ScalarLong("SELECT COUNT(*) FROM tasks t INNER JOIN content c ON c.content_id = t.content_id AND c.content_language = t.content_language INNER JOIN content_folder_tbl forum ON forum.folder_id = c.folder_id WHERE t.task_type_id = @reply AND t.created_by = @user AND forum.parent_id = @board", "@reply", ReplyType, "@user", userId, "@board", boardId))
    End Sub
#End Region

#Region "Boards, forums, categories"
    ''' <summary>The board (a folder with its board_tbl settings), with its categories and, when asked, its forums.</summary>
    Public Function GetBoard(ByVal boardId As Long, ByVal withForums As Boolean) As DiscussionBoard
        ' The INNER JOIN to board_tbl means a folder without board settings yields no row. Name
        ' and Title are both filled from folder_name.
        Dim board As DiscussionBoard = ReadList(Function(r) New DiscussionBoard With {.Id = Num(r, "folder_id"), .Name = Text(r, "folder_name"), .Title = Text(r, "folder_name"), .Description = Text(r, "folder_description"), .ParentId = Num(r, "parent_id"), .StyleSheet = Text(r, "style_sheet"), .ModerateComments = Flag(r, "moderate_comments"), .RequireAuthentication = Flag(r, "require_auth"), .TermsAndConditions = Text(r, "terms"), .AcceptedHTML = Text(r, "acceptedhtml"), .AcceptedExtensions = Text(r, "acceptedextensions"), .MaxFileSize = CInt(Num(r, "max_file_size")), .LockBoard = Flag(r, "lock_board")},
            "SELECT f.folder_id, f.folder_name, f.folder_description, f.parent_id, f.style_sheet, b.moderate_comments, b.require_auth, b.terms, b.acceptedhtml, b.acceptedextensions, b.max_file_size, b.lock_board FROM content_folder_tbl f INNER JOIN board_tbl b ON b.board_tbl_id = f.folder_id WHERE f.folder_id = @id", "@id", boardId).FirstOrDefault()
        ' A missing board returns a new empty DiscussionBoard, not Nothing, which differs from
        ' GetTopic, so callers cannot test for Nothing here.
        If board Is Nothing Then Return New DiscussionBoard()
        ' Categories are always loaded. Forums come from GetForumsforBoard only when asked for,
        ' and that method gives an empty array for a board with no forums.
        board.Categories = GetCategoriesforBoard(boardId)
        If withForums Then board.Forums = GetForumsforBoard(boardId)
        Return board
    End Function

    Public Sub UpdateBoard(ByVal board As DiscussionBoard)
        ' Every board setting is overwritten from the object. Nothing strings are stored as empty
        ' and flags are stored as 0 or 1. The folder's name, description and categories are left
        ' as they are.
        ExecLibrarySql("UPDATE board_tbl SET moderate_comments = @moderate, require_auth = @auth, terms = @terms, acceptedhtml = @html, acceptedextensions = @extensions, max_file_size = @size, lock_board = @lock WHERE board_tbl_id = @id",
            "@id", board.Id, "@moderate", Convert.ToInt32(board.ModerateComments), "@auth", Convert.ToInt32(board.RequireAuthentication), "@terms", If(board.TermsAndConditions, ""), "@html", If(board.AcceptedHTML, ""), "@extensions", If(board.AcceptedExtensions, ""), "@size", board.MaxFileSize, "@lock", Convert.ToInt32(board.LockBoard))
    End Sub

    Public Function GetCategoriesforBoard(ByVal boardId As Long) As DiscussionCategory()
        ' Categories come back in sort_order. Those with equal sort orders have no fixed order
        ' between them.
        Return ReadList(Function(r)
                                    Dim category As New DiscussionCategory With {.CategoryID = Num(r, "category_tbl_id"), .BoardID = Num(r, "board_id"), .Name = Text(r, "name")}
                                    category.SetSortOrder(CInt(Num(r, "sort_order")))
                                    Return category
                                End Function,
            "SELECT category_tbl_id, board_id, name, sort_order FROM category_tbl WHERE board_id = @board ORDER BY sort_order", "@board", boardId).ToArray()
    End Function

    ''' <summary>Deletes the category, moving its forums to another one first.</summary>
    Public Sub DeleteBoardCategory(ByVal categoryId As Long, ByVal moveTo As Long)
        ' Forums are moved before the category row is deleted. This matters because
        ' GetForumsforBoard inner-joins category_tbl, so a forum still pointing at a deleted
        ' category would drop out of its board's list. moveTo is not checked against category_tbl.
        ExecLibrarySql("UPDATE forum_tbl SET category_id = @to WHERE category_id = @id; DELETE FROM category_tbl WHERE category_tbl_id = @id", "@id", categoryId, "@to", moveTo)
    End Sub

    ''' <summary>Adds the forum row of a forum folder that was just created.</summary>
    Public Sub AddDiscussionForum(ByVal forum As DiscussionForum)
        ' forum_tbl_id is the forum's folder id, the key GetForumsforBoard joins on. Both counters
        ' start at 0, and the forum only shows up on its board when CategoryID names an existing
        ' category.
        ExecLibrarySql("INSERT INTO forum_tbl (forum_tbl_id, category_id, sort_order, num_topics, num_posts, lock_forum, moderate_comments) VALUES (@id, @category, @order, 0, 0, @lock, @moderate)", "@id", forum.Id, "@category", forum.CategoryID, "@order", forum.SortOrder, "@lock", Convert.ToInt32(forum.LockForum), "@moderate", Convert.ToInt32(forum.ModerateComments))
    End Sub

    ''' <summary>The ids of every forum.</summary>
    Public Function GetAllForums() As Collection
        Dim ids As New Collection
        ' The ids are added in ascending order to a VB Collection, whose items are counted from 1.
        For Each id As Long In ReadList(Function(r) Num(r, "forum_tbl_id"), "SELECT forum_tbl_id FROM forum_tbl ORDER BY forum_tbl_id")
            ids.Add(id)
        Next
        Return ids
    End Function

    Public Function IsForumFolder(ByVal folderId As Long) As Boolean
        ' A folder counts as a forum when it has a forum_tbl row keyed by its folder id.
        Return ScalarLong("SELECT COUNT(*) FROM forum_tbl WHERE forum_tbl_id = @id", "@id", folderId) > 0
    End Function

    ''' <summary>
    ''' A forum as a one-forum board, with a page of its topics (approved only unless moderating), in
    ''' the order asked (title, date, replies or views; newest first otherwise).
    ''' </summary>
    Public Function GetForum(ByVal forumId As Long, ByVal moderate As Boolean, ByVal archived As Boolean, ByVal currentPage As Integer, ByRef totalPages As Integer, ByVal orderBy As String, ByVal pageSize As Integer, ByVal languageId As Integer) As DiscussionBoard
        ' The board is taken to be the forum folder's parent, and the forum is then found among
        ' the board's loaded forums.
        Dim boardId As Long = ScalarLong("SELECT parent_id FROM content_folder_tbl WHERE folder_id = @id", "@id", forumId)
        Dim board As DiscussionBoard = GetBoard(boardId, True)
        Dim forum As DiscussionForum = If(board.Forums, New DiscussionForum() {}).FirstOrDefault(Function(f) f.Id = forumId)
        ' When the forum is not in that list, for example because it lacks a forum_tbl or category
        ' row, the whole board is returned and totalPages is left unchanged.
        If forum Is Nothing Then Return board
        Dim order As String = "t.last_posted DESC"
        ' orderBy only chooses among fixed SQL strings, so the caller's text never reaches the
        ' query. An unknown value or Nothing sorts newest activity first.
        Select Case If(orderBy, "").ToLowerInvariant()
            Case "title" : order = "c.content_title"
            Case "date" : order = "c.date_created DESC"
            Case "replies" : order = "t.replies DESC"
            Case "views" : order = "t.views DESC"
        End Select
        ' Pinned priority always comes first, before the chosen order. When moderate is True,
        ' topics of every status are shown; otherwise only status 'A' is. languageId 0 accepts all
        ' languages.
        Dim topics As List(Of DiscussionTopic) = ReadTopics("WHERE c.folder_id = @forum AND (@language = 0 OR c.content_language = @language) AND (@moderate = 1 OR c.content_status = 'A') ORDER BY t.priority DESC, " & order, "@forum", forumId, "@language", languageId, "@moderate", Convert.ToInt32(moderate))
        ' A page size of 0 or less puts every topic on one page. An empty forum still gets a size
        ' of 1, so the division below never divides by zero.
        If pageSize <= 0 Then pageSize = Math.Max(1, topics.Count)
        ' Paging happens in memory after all topics are read. For example, 23 topics with page
        ' size 10 give Ceiling(2.3) = 3 pages, and with no topics the result is still 1.
        totalPages = CInt(Math.Max(1, Math.Ceiling(topics.Count / pageSize)))
        ' A page number of 0 or less is treated as page 1. Page 3 of the example above skips 20
        ' topics and takes the remaining 3.
        forum.Topics = topics.Skip(Math.Max(0, currentPage - 1) * pageSize).Take(pageSize).ToArray()
        ' The board's forum list is replaced by the one forum, so the result holds a single forum.
        board.Forums = {forum}
        Return board
    End Function
#End Region

#Region "Topics"
    ''' <summary>
    ''' The text ends with a space and has no WHERE, so callers must append their own WHERE and
    ''' ORDER BY. The INNER JOIN drops content that has no topic_tbl row. The LEFT JOIN keeps topics
    ''' whose author row is gone.
    ''' </summary>
    Private Const TopicSelect As String = "SELECT c.content_id, c.content_language, c.content_title, c.content_teaser, c.folder_id, c.content_status, c.date_created, c.user_id, u.user_name, t.views, t.priority, t.lock_topic, t.last_posted, t.last_message_id, t.replies FROM content c INNER JOIN topic_tbl t ON t.topic_tbl_id = c.content_id LEFT JOIN users u ON u.user_id = c.user_id "

    Private Function ReadTopics(ByVal where As String, ByVal ParamArray parameters() As Object) As List(Of DiscussionTopic)
        Return ReadList(Function(r)
                            Dim topic As New DiscussionTopic()
                            topic.Id = Num(r, "content_id")
                            topic.LanguageId = CInt(Num(r, "content_language"))
                            topic.Title = Text(r, "content_title")
                            topic.Teaser = Text(r, "content_teaser")
                            topic.FolderId = Num(r, "folder_id")
                            topic.Status = Text(r, "content_status")
                            topic.DateCreated = DateOf(r, "date_created")
                            topic.UserId = Num(r, "user_id")
                            topic.UserName = Text(r, "user_name")
                            ' The creator fields are copied from the content's user, so they
                            ' always equal UserId and UserName.
                            topic.CreatedByUserID = topic.UserId
                            topic.CreatedbyUserName = topic.UserName
                            topic.Views = CInt(Num(r, "views"))
                            topic.Priority = CType(Num(r, "priority"), EkEnumeration.DiscussionObjPriority)
                            topic.LockTopic = Flag(r, "lock_topic")
                            topic.LastPostedDate = DateOf(r, "last_posted")
                            topic.LastMessageID = Num(r, "last_message_id")
                            topic.Replies = CInt(Num(r, "replies"))
                            Return topic
                        End Function, TopicSelect & where, parameters)
    End Function

    ''' <summary>A board's approved topics with the latest replies first, at most maxNumber.</summary>
    Public Function GetRecentTopics(ByVal boardId As Long, ByVal maxNumber As Integer) As DiscussionTopic()
        ' Only approved topics in forums whose parent is the board are included. Take applies
        ' after every matching topic is read, and a negative maxNumber is raised to 0, which gives
        ' an empty array.
        Return ReadTopics("WHERE c.folder_id IN (SELECT folder_id FROM content_folder_tbl WHERE parent_id = @board) AND c.content_status = 'A' ORDER BY t.last_posted DESC", "@board", boardId).Take(Math.Max(0, maxNumber)).ToArray()
    End Function

    Public Function GetActiveTopics(ByVal boardId As Long, ByVal maxNumber As Integer) As DiscussionTopic()
        ' A zero TimeSpan tells the three-argument overload to count replies from all time.
        Return GetActiveTopics(boardId, maxNumber, New TimeSpan())
    End Function

    ''' <summary>A board's topics with the most replies in the period (all time when it is zero), at most maxNumber.</summary>
    Public Function GetActiveTopics(ByVal boardId As Long, ByVal maxNumber As Integer, ByVal period As TimeSpan) As DiscussionTopic()
        ' For a zero period the cutoff is Date.MinValue plus 1800 years, the start of year 1801.
        ' Unlike Date.MinValue, that lies inside SQL Server's datetime range, which begins in
        ' 1753. Otherwise the cutoff is the current UTC time minus the period; for example, seven
        ' days counts the last week's replies.
        Dim since As Date = If(period.Ticks = 0, Date.MinValue.AddYears(1800), Date.UtcNow.Subtract(period))
        ' Topics are ranked by a per-topic count of replies since the cutoff. Topics with no such
        ' replies still appear, after the others, and ties have no fixed order.
        Return ReadTopics("WHERE c.folder_id IN (SELECT folder_id FROM content_folder_tbl WHERE parent_id = @board) AND c.content_status = 'A' ORDER BY (SELECT COUNT(*) FROM tasks r WHERE r.content_id = c.content_id AND r.task_type_id = @reply AND r.date_created >= @since) DESC", "@board", boardId, "@reply", ReplyType, "@since", since).Take(Math.Max(0, maxNumber)).ToArray()
    End Function

    ''' <summary>The users who posted most replies on the board in the period, at most maxNumber.</summary>
    Public Function GetActiveUsers(ByVal boardId As Long, ByVal maxNumber As Integer, ByVal period As TimeSpan) As UserData()
        ' The cutoff is worked out the same way as in GetActiveTopics, so a zero period means all
        ' time.
        Dim since As Date = If(period.Ticks = 0, Date.MinValue.AddYears(1800), Date.UtcNow.Subtract(period))
        ' Only users with at least one reply since the cutoff appear, because every join is inner.
        ' Users are ranked by their reply count, highest first.
        Return ReadList(Function(r) New UserData With {.Id = Num(r, "user_id"), .Username = Text(r, "user_name"), .DisplayName = Text(r, "display_name")},
            "SELECT u.user_id, u.user_name, u.display_name, COUNT(*) AS posts FROM tasks r INNER JOIN users u ON u.user_id = r.created_by INNER JOIN content c ON c.content_id = r.content_id AND c.content_language = r.content_language WHERE r.task_type_id = @reply AND r.date_created >= @since AND c.folder_id IN (SELECT folder_id FROM content_folder_tbl WHERE parent_id = @board) GROUP BY u.user_id, u.user_name, u.display_name ORDER BY COUNT(*) DESC",
            "@reply", ReplyType, "@since", since, "@board", boardId).Take(Math.Max(0, maxNumber)).ToArray()
    End Function

    ''' <summary>Adds the topic row of a topic content item.</summary>
    Public Sub AddDiscussionTopic(ByVal topic As DiscussionTopic)
        ' The id must be the topic's content id, since TopicSelect joins topic_tbl_id to
        ' content_id. Views, replies and last_message_id start at 0, and last_posted starts at the
        ' current UTC time.
        ExecLibrarySql("INSERT INTO topic_tbl (topic_tbl_id, views, priority, lock_topic, last_posted, last_message_id, replies) VALUES (@id, 0, @priority, @lock, GETUTCDATE(), 0, 0)", "@id", topic.Id, "@priority", CInt(topic.Priority), "@lock", topic.LockTopic)
    End Sub

    ''' <summary>Saves the topic's counters and flags (its title too unless only the statistics changed).</summary>
    Public Sub UpdateDiscussionTopic(ByVal topic As DiscussionTopic, ByVal statisticsOnly As Boolean)
        ' A LastPostedDate of Date.MinValue is saved as NULL, which is the value GetTopic and the
        ' other readers turn back into Date.MinValue. Views are not written here.
        ExecLibrarySql("UPDATE topic_tbl SET priority = @priority, lock_topic = @lock, last_posted = @posted, last_message_id = @message, replies = @replies WHERE topic_tbl_id = @id",
            "@id", topic.Id, "@priority", CInt(topic.Priority), "@lock", topic.LockTopic, "@posted", If(topic.LastPostedDate = Date.MinValue, CObj(DBNull.Value), topic.LastPostedDate), "@message", topic.LastMessageID, "@replies", topic.Replies)
        If Not statisticsOnly Then
            ' Only the content row in the topic's LanguageId gets the new title.
            ExecLibrarySql("UPDATE content SET content_title = @title WHERE content_id = @id AND content_language = @language", "@id", topic.Id, "@language", topic.LanguageId, "@title", If(topic.Title, ""))
        End If
    End Sub

    Public Sub UpdateDiscussionTopicViews(ByVal topicId As Long, ByVal increment As Boolean)
        ' A True increment adds one within the single UPDATE, while False resets the count to 0.
        ExecLibrarySql("UPDATE topic_tbl SET views = CASE WHEN @increment = 1 THEN views + 1 ELSE 0 END WHERE topic_tbl_id = @id", "@id", topicId, "@increment", Convert.ToInt32(increment))
    End Sub

    Public Sub UpdateDiscussionTopicLastPosted(ByVal topicId As Long, ByVal posted As Date)
        ' The date is stored exactly as given. Other writes, such as AddDiscussionTopic, stamp
        ' UTC, so callers should pass UTC to keep the order by last_posted consistent.
        ExecLibrarySql("UPDATE topic_tbl SET last_posted = @posted WHERE topic_tbl_id = @id", "@id", topicId, "@posted", posted)
    End Sub

    Public Sub UpdateDiscussionTopicLock(ByVal topicId As Long, ByVal locked As Boolean)
        ExecLibrarySql("UPDATE topic_tbl SET lock_topic = @lock WHERE topic_tbl_id = @id", "@id", topicId, "@lock", locked)
    End Sub

    Public Sub UpdateDiscussionTopicPriority(ByVal topicId As Long, ByVal priority As Integer)
        ' The priority is stored as a raw integer. GetForum sorts priority descending, so higher
        ' values list first.
        ExecLibrarySql("UPDATE topic_tbl SET priority = @priority WHERE topic_tbl_id = @id", "@id", topicId, "@priority", priority)
    End Sub

    Public Sub UpdateTopicSummary(ByVal topicId As Long, ByVal summary As String)
        ' The content row is matched by id alone, so every language version of the topic receives
        ' the same teaser.
        ExecLibrarySql("UPDATE content SET content_teaser = @summary WHERE content_id = @id", "@id", topicId, "@summary", If(summary, ""))
    End Sub

    ''' <summary>Sets the topic's text to its first post (its oldest reply).</summary>
    Public Sub UpdateTopicHtml(ByVal topicId As Long, ByVal languageId As Integer)
        ' The oldest reply is the one with the lowest task_id, taken from any language. ISNULL
        ' keeps the current html when the topic has no replies, and only the given language row is
        ' changed.
        ExecLibrarySql("UPDATE content SET content_html = ISNULL((SELECT TOP 1 description FROM tasks WHERE content_id = @id AND task_type_id = @reply ORDER BY task_id), content_html) WHERE content_id = @id AND content_language = @language", "@id", topicId, "@language", languageId, "@reply", ReplyType)
    End Sub

    ''' <summary>Moves the topic's counts from one forum to the other.</summary>
    Public Sub DoMoveThreadAccounting(ByVal topicId As Long, ByVal sourceForumId As Long, ByVal targetForumId As Long)
        ' Replies are counted over every language of the topic.
        Dim replies As Long = ScalarLong("SELECT COUNT(*) FROM tasks WHERE content_id = @id AND task_type_id = @reply", "@id", topicId, "@reply", ReplyType)
        ' Both forum updates run in one batch. For example, a topic with 4 replies moving from
        ' forum 10 to forum 20 leaves forum 10 with one topic and 4 posts fewer, and forum 20 with
        ' one topic and 4 posts more. Calling this twice for one move shifts the counts twice.
        ExecLibrarySql("UPDATE forum_tbl SET num_topics = num_topics - 1, num_posts = num_posts - @replies WHERE forum_tbl_id = @source; UPDATE forum_tbl SET num_topics = num_topics + 1, num_posts = num_posts + @replies WHERE forum_tbl_id = @target", "@source", sourceForumId, "@target", targetForumId, "@replies", replies)
    End Sub

    ''' <summary>The latest reply of a topic: its id, date, author id and name, the topic's reply count, and its forum's approved topics and their posts.</summary>
    Public Function GetLatestReplyForTopic(ByVal topicId As Long) As String()
        ' The array has seven slots, indexes 0 to 6.
        Dim result(6) As String
        Dim latest = ReadList(Function(r) New String() {Convert.ToString(r("task_id")), Convert.ToString(r("date_created")), Convert.ToString(r("created_by")), Text(r, "user_name")},
            "SELECT TOP 1 t.task_id, t.date_created, t.created_by, u.user_name FROM tasks t LEFT JOIN users u ON u.user_id = t.created_by WHERE t.content_id = @id AND t.task_type_id = @reply ORDER BY t.date_created DESC", "@id", topicId, "@reply", ReplyType).FirstOrDefault()
        ' Without any reply, slots 0 to 3 stay Nothing. The date in slot 1 is formatted by
        ' Convert.ToString, so its text depends on the current culture.
        If latest IsNot Nothing Then Array.Copy(latest, result, 4)
        result(4) = Convert.ToString(ScalarLong("SELECT COUNT(*) FROM tasks WHERE content_id = @id AND task_type_id = @reply", "@id", topicId, "@reply", ReplyType))
        ' The forum counts below use the folder of whichever content row TOP 1 returns for the
        ' topic.
        Dim forumId As Long = ScalarLong("SELECT TOP 1 folder_id FROM content WHERE content_id = @id", "@id", topicId)
        result(5) = Convert.ToString(ScalarLong("SELECT COUNT(*) FROM content c INNER JOIN topic_tbl t ON t.topic_tbl_id = c.content_id WHERE c.folder_id = @forum AND c.content_status = 'A'", "@forum", forumId))
        ' Only replies on approved topics of the forum are counted.
        result(6) = Convert.ToString(ScalarLong("SELECT COUNT(*) FROM tasks r INNER JOIN content c ON c.content_id = r.content_id AND c.content_language = r.content_language WHERE c.folder_id = @forum AND c.content_status = 'A' AND r.task_type_id = @reply", "@forum", forumId, "@reply", ReplyType))
        Return result
    End Function

    Public Function GetLanguageByTopicID(ByVal topicId As Long) As Integer
        ' For content stored in several languages no order is given, so any one of its languages
        ' may be returned.
        Return CInt(ScalarLong("SELECT TOP 1 content_language FROM content WHERE content_id = @id", "@id", topicId))
    End Function

    ''' <summary>The community group whose forum holds the topic, 0 when none.</summary>
    Public Function GetCommunityGroupIdForTopic(ByVal topicId As Long) As Long
        ' A topic belongs to a group when its forum's parent folder is that group's folder.
        Return ScalarLong("SELECT TOP 1 g.community_group_id FROM content c INNER JOIN content_folder_tbl forum ON forum.folder_id = c.folder_id INNER JOIN community_group_tbl g ON g.folder_id = forum.parent_id WHERE c.content_id = @id", "@id", topicId)
    End Function

    ''' <summary>The users who approve in the topic's forum (its approval chain), as moderators.</summary>
    Public Function GetModeratorsForTopic(ByVal topicId As Long) As List(Of UserData)
        ' Approvers come from the approval rows of the topic's forum folder, not the board's. A
        ' row can name a user directly or a group whose members all count. DISTINCT merges a user
        ' found both ways.
        Return ReadList(Function(r) New UserData With {.Id = Num(r, "user_id"), .Username = Text(r, "user_name"), .FirstName = Text(r, "first_name"), .LastName = Text(r, "last_name"), .DisplayName = Text(r, "display_name"), .Email = Text(r, "email_address1"), .LanguageId = CInt(Num(r, "user_language"))},
            "SELECT DISTINCT u.user_id, u.user_name, u.first_name, u.last_name, u.display_name, u.email_address1, u.user_language FROM content c INNER JOIN approval_tbl a ON a.folder_id = c.folder_id INNER JOIN users u ON u.user_id = a.user_id OR u.user_id IN (SELECT user_id FROM user_to_group_tbl WHERE usergroup_id = a.usergroup_id) WHERE c.content_id = @id", "@id", topicId)
    End Function
#End Region

#Region "Replies"
    ''' <summary>The replies (as tasks) of a forum's topics, oldest first.</summary>
    Public Function GetRepliesForTopics(ByVal forumId As Long) As ArrayList
        ' The replies of every topic in the forum come back as TaskData items, ordered by task id.
        Return New ArrayList(ReadList(AddressOf ReadReply, ReplySelect & "WHERE c.folder_id = @forum ORDER BY t.task_id", "@forum", forumId))
    End Function

    ''' <summary>The replies on a board (in the forums listed, when any) whose text holds all (or, for Any, one of) the terms.</summary>
    Public Function SearchReplies(ByVal boardId As Long, ByVal forumIds() As Long, ByVal terms() As String, ByVal searchType As EkEnumeration.SearchTypes) As ArrayList
        ' The forum ids are joined as a list, so {3, 7} becomes "3,7". An empty or Nothing array
        ' gives '', which the query reads as every forum of the board.
        Dim forums As String = String.Join(",", If(forumIds, New Long() {}))
        ' Blank terms are dropped. When none remain, every reply on the board matches.
        Dim words As String() = If(terms, New String() {}).Where(Function(s) Not String.IsNullOrWhiteSpace(s)).ToArray()
        ' All replies of the chosen forums are read first, and the text filter is applied
        ' afterwards in memory.
        Dim replies As List(Of TaskData) = ReadList(AddressOf ReadReply, ReplySelect & "WHERE c.folder_id IN (SELECT folder_id FROM content_folder_tbl WHERE parent_id = @board) AND (@forums = '' OR c.folder_id IN (SELECT id FROM dbo.splitid(@forums, ','))) ORDER BY t.task_id", "@board", boardId, "@forums", forums)
        ' Any search type other than OrWords requires every term to appear.
        Dim matchAll As Boolean = searchType <> EkEnumeration.SearchTypes.OrWords
        Return New ArrayList(replies.Where(Function(reply)
                                               Dim text As String = If(reply.Description, "")
                                               ' Matching is a case-insensitive ordinal substring
                                               ' test, so "cat" matches "Concatenate". For example,
                                               ' with the terms red and blue, the text "Red and
                                               ' Blue" matches either way, while "red only" matches
                                               ' only with OrWords.
                                               Return words.Length = 0 OrElse If(matchAll, words.All(Function(w) text.IndexOf(w, StringComparison.OrdinalIgnoreCase) >= 0), words.Any(Function(w) text.IndexOf(w, StringComparison.OrdinalIgnoreCase) >= 0))
                                           End Function).ToList())
    End Function

    ''' <summary>
    ''' The text ends with a space and has no WHERE. Joining on both content id and language drops a
    ''' reply whose content row in that language is gone.
    ''' </summary>
    Private Const ReplySelect As String = "SELECT t.task_id, t.task_title, t.content_id, t.content_language, t.description, t.created_by, t.display_name, t.date_created, t.state FROM tasks t INNER JOIN content c ON c.content_id = t.content_id AND c.content_language = t.content_language AND t.task_type_id = 13 "

    Private Shared Function ReadReply(ByVal r As IDataRecord) As TaskData
        Dim reply As New TaskData()
        reply.TaskID = Num(r, "task_id")
        reply.TaskTitle = Text(r, "task_title")
        reply.ContentID = Num(r, "content_id")
        reply.ContentLanguage = CInt(Num(r, "content_language"))
        reply.Description = Text(r, "description")
        reply.CreatedByUserID = Num(r, "created_by")
        reply.CommentDisplayName = Text(r, "display_name")
        ' The date is kept as text formatted by the current culture, and State is the numeric
        ' state turned into a string.
        reply.DateCreated = Convert.ToString(r("date_created"))
        reply.State = Convert.ToString(Num(r, "state"))
        Return reply
    End Function
#End Region

End Class
