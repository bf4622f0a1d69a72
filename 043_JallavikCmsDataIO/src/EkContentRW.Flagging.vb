''' <summary>
''' Flagging: definitions (flag_def_tbl), their options (flag_item_tbl), the flags left on objects
''' (flag_object_tbl) and the folders' definitions (folder_flag_tbl).
''' </summary>
Partial Public Class EkContentRW

    ''' <summary>
    ''' Every flag query starts from this select and appends its own WHERE clause, which is why it
    ''' ends in a space. The LEFT JOIN matches the option on both item id and definition id, so a
    ''' flag whose option row is gone is still returned.
    ''' </summary>
    Private Const FlagObjectSelect As String = "SELECT o.flag_entry_id, o.flag_def_id, o.flag_item_id, o.flag_object_id, o.flag_object_language, o.flag_user_id, o.visitor_id, o.flag_date_created, o.flag_comment, i.flag_item_name FROM flag_object_tbl o LEFT JOIN flag_item_tbl i ON i.flag_item_id = o.flag_item_id AND i.flag_def_id = o.flag_def_id "

    ''' <summary>
    ''' This maps one row of FlagObjectSelect, so the column names read here must stay in step with
    ''' that select list.
    ''' </summary>
    Private Shared Function ReadContentFlag(ByVal r As IDataRecord) As ContentFlagData
        Dim data As New ContentFlagData()
        data.EntryId = Num(r, "flag_entry_id")
        data.FlagId = Num(r, "flag_item_id")
        data.FlagName = Text(r, "flag_item_name")
        data.Id = Num(r, "flag_object_id")
        data.LanguageId = CInt(Num(r, "flag_object_language"))
        data.FlagDate = DateOf(r, "flag_date_created")
        data.FlagComment = Text(r, "flag_comment")
        data.VisitorID = Text(r, "visitor_id")
        ' Only the user's Id is filled in. The rest of FlaggedUser keeps its defaults, because the
        ' select carries no other user columns.
        data.FlaggedUser = New UserBaseData With {.Id = Num(r, "flag_user_id")}
        Return data
    End Function

    ''' <summary>
    ''' This reads the columns chosen by GetFlaggingDefinition's select, including the hidden bit
    ''' that GetCommunityFlaggingDefinition filters on.
    ''' </summary>
    Private Shared Function ReadFlagDefinition(ByVal r As IDataRecord) As FlagDefData
        Return New FlagDefData With {.ID = Num(r, "flag_def_id"), .Language = CInt(Num(r, "flag_def_lang")), .Name = Text(r, "flag_def_name"), .Description = Text(r, "flag_def_desc"), .Hidden = Flag(r, "hidden")}
    End Function

    Private Shared Function ReadFlagItem(ByVal r As IDataRecord) As FlagItemData
        Return New FlagItemData With {.ID = Num(r, "flag_item_id"), .FlagDefinitionID = Num(r, "flag_def_id"), .FlagDefinitionLanguage = CInt(Num(r, "flag_def_lang")), .Name = Text(r, "flag_item_name"), .Description = Text(r, "flag_item_desc"), .SortOrder = CInt(Num(r, "display_order")), .DateModified = DateOf(r, "last_edit_date")}
    End Function

    ''' <summary>The flag a user (or, with no user, a visitor) left on the content, in the request's language.</summary>
    Public Function GetContentFlagData(ByVal contentId As Long, ByVal userId As Long, ByVal visitorId As String) As ContentFlagData
        ' The language comes from the request's content language, so callers that need another
        ' language must use the four-argument overload.
        Return GetContentFlagData(contentId, userId, visitorId, m_objRI.ContentLanguage)
    End Function

    Public Function GetContentFlagData(ByVal contentId As Long, ByVal userId As Long, ByVal visitorId As String, ByVal languageId As Integer) As ContentFlagData
        ' A userId above 0 matches on the user. Otherwise it matches on the visitor id, with
        ' Nothing sent as "". For example, userId 0 and visitorId "abc" match only rows with
        ' visitor "abc". The newest row wins, and no match gives an empty ContentFlagData, never
        ' Nothing.
        Return If(ReadList(AddressOf ReadContentFlag, FlagObjectSelect & "WHERE o.flag_object_id = @id AND o.flag_object_language = @language AND ((@user_id > 0 AND o.flag_user_id = @user_id) OR (@user_id <= 0 AND o.visitor_id = @visitor_id)) ORDER BY o.flag_date_created DESC", "@id", contentId, "@language", languageId, "@user_id", userId, "@visitor_id", If(visitorId, "")).FirstOrDefault(), New ContentFlagData())
    End Function

    Public Function GetFlagDataById(ByVal entryId As Long) As ContentFlagData
        ' A missing entry returns an empty ContentFlagData rather than Nothing, so callers must
        ' check its fields to detect absence.
        Return If(ReadList(AddressOf ReadContentFlag, FlagObjectSelect & "WHERE o.flag_entry_id = @id", "@id", entryId).FirstOrDefault(), New ContentFlagData())
    End Function

    ''' <summary>The flags on the request's object (any when ObjectId is 0) between its dates, newest first, at most Top when above 0.</summary>
    Public Function GetAllFlagEntries(ByRef request As FlagRequest) As ContentFlagData()
        ' Date.MinValue means no bound. It is sent as DBNull so that the "@start IS NULL" arm of
        ' the query switches that bound off. The end date is handled the same way.
        Dim startDate As Object = If(request.StartDate = Date.MinValue, CObj(DBNull.Value), request.StartDate)
        Dim endDate As Object = If(request.EndDate = Date.MinValue, CObj(DBNull.Value), request.EndDate)
        ' An ObjectId of 0 or a LanguageId of 0 acts as a wildcard. Both date bounds are
        ' inclusive.
        Dim flags As List(Of ContentFlagData) = ReadList(AddressOf ReadContentFlag, FlagObjectSelect & "WHERE (@id = 0 OR o.flag_object_id = @id) AND (@language = 0 OR o.flag_object_language = @language) AND (@start IS NULL OR o.flag_date_created >= @start) AND (@end IS NULL OR o.flag_date_created <= @end) ORDER BY o.flag_date_created DESC", "@id", request.ObjectId, "@language", request.LanguageId, "@start", startDate, "@end", endDate)
        ' The count is taken before Top trims the list. For example, 30 matches with Top 10 give
        ' RecordsAffected 30 but return 10 flags. The request is ByRef so the caller sees this
        ' count.
        request.RecordsAffected = flags.Count
        If request.Top > 0 Then flags = flags.Take(request.Top).ToList()
        Return flags.ToArray()
    End Function

    Public Function AddFlagObject(ByVal flag As ObjectFlagData) As Long
        ' The new id comes from GetTableMaxID before the insert and is returned to the caller. The
        ' creation date is set by the database's GETUTCDATE, so it is stored in UTC.
        Dim id As Long = GetTableMaxID("flag_object_tbl", 1)
        ExecLibrarySql("INSERT INTO flag_object_tbl (flag_entry_id, flag_def_id, flag_item_id, flag_object_id, flag_object_language, flag_object_type, flag_user_id, visitor_id, flag_date_created, flag_comment) VALUES (@id, @def, @item, @object, @language, @type, @user, @visitor, GETUTCDATE(), @comment)",
            "@id", id, "@def", flag.FlagDefinitionId, "@item", flag.FlagOptionId, "@object", flag.ObjectId, "@language", flag.ObjectLanguageId, "@type", CInt(flag.ObjectType), "@user", flag.UserId, "@visitor", If(flag.VisitorID, ""), "@comment", If(flag.Comment, ""))
        Return id
    End Function

    Public Sub UpdateFlagObject(ByVal flag As ObjectFlagData)
        ' Only the option and the comment change. The date is reset to the current UTC time, so an
        ' edited flag moves to the top of the newest-first lists.
        ExecLibrarySql("UPDATE flag_object_tbl SET flag_item_id = @item, flag_comment = @comment, flag_date_created = GETUTCDATE() WHERE flag_entry_id = @id", "@id", flag.FlagEntryId, "@item", flag.FlagOptionId, "@comment", If(flag.Comment, ""))
    End Sub

    Public Sub RemoveFlagObject(ByVal entryId As Long)
        ExecLibrarySql("DELETE FROM flag_object_tbl WHERE flag_entry_id = @id", "@id", entryId)
    End Sub

    Public Sub PurgeFlagEntries(ByVal objectId As Long, ByVal startDate As Date, ByVal endDate As Date)
        ' An objectId of 0 purges across every object. Unlike GetAllFlagEntries, the dates are
        ' sent as given, with no MinValue handling, and both ends are inclusive.
        ExecLibrarySql("DELETE FROM flag_object_tbl WHERE (@id = 0 OR flag_object_id = @id) AND flag_date_created >= @start AND flag_date_created <= @end", "@id", objectId, "@start", startDate, "@end", endDate)
    End Sub

    ''' <summary>How often each option was chosen for the object, most first.</summary>
    Public Function GetFlaggedRank(ByVal objectId As Long) As FlaggedRankData()
        ' Rows are grouped by option id, and MAX supplies a single name per group. For example,
        ' option 4 chosen five times and option 9 chosen twice give [4:5, 9:2].
        Return ReadList(Function(r) New FlaggedRankData With {.FlagItemId = Num(r, "flag_item_id"), .FlagItemName = Text(r, "flag_item_name"), .Count = CInt(Num(r, "flag_count"))},
            "SELECT o.flag_item_id, MAX(i.flag_item_name) AS flag_item_name, COUNT(*) AS flag_count FROM flag_object_tbl o LEFT JOIN flag_item_tbl i ON i.flag_item_id = o.flag_item_id WHERE o.flag_object_id = @id GROUP BY o.flag_item_id ORDER BY COUNT(*) DESC", "@id", objectId).ToArray()
    End Function

    ''' <summary>The definition (all when id is -1) in the request's language, with its options when asked.</summary>
    Public Function GetFlaggingDefinition(ByVal id As Long, ByVal withItems As Boolean) As FlagDefData()
        ' An id of -1 returns every definition, but only those in the request's content language,
        ' sorted by name.
        Dim definitions As List(Of FlagDefData) = ReadList(AddressOf ReadFlagDefinition, "SELECT flag_def_id, flag_def_lang, flag_def_name, flag_def_desc, hidden FROM flag_def_tbl WHERE (@id = -1 OR flag_def_id = @id) AND flag_def_lang = @language ORDER BY flag_def_name", "@id", id, "@language", m_objRI.ContentLanguage)
        If withItems Then
            For Each definition As FlagDefData In definitions
                ' This runs one query per definition. Options are matched on both definition id
                ' and language and ordered by display_order. When withItems is False, Items is
                ' left unset.
                definition.Items = ReadList(AddressOf ReadFlagItem, "SELECT flag_item_id, flag_def_id, flag_def_lang, flag_item_name, flag_item_desc, display_order, last_edit_date FROM flag_item_tbl WHERE flag_def_id = @id AND flag_def_lang = @language ORDER BY display_order", "@id", definition.ID, "@language", definition.Language).ToArray()
            Next
        End If
        Return definitions.ToArray()
    End Function

    ''' <summary>The definition that community content uses: the hidden one of the request's language.</summary>
    Public Function GetCommunityFlaggingDefinition(ByVal withItems As Boolean) As FlagDefData
        ' This returns the first hidden definition in name order, or Nothing when the language has
        ' none.
        Return GetFlaggingDefinition(-1, withItems).FirstOrDefault(Function(d) d.Hidden)
    End Function

    ''' <summary>Adds the definition (ID 0) under a new id, or updates it.</summary>
    Public Function AddEditFlaggingDefinition(ByVal definition As FlagDefData) As FlagDefData
        ' An ID of 0 means new. The assigned id is written back onto the passed object, which is
        ' returned so the caller learns it.
        If definition.ID = 0 Then
            definition.ID = GetTableMaxID("flag_def_tbl", 1)
            ExecLibrarySql("INSERT INTO flag_def_tbl (flag_def_id, flag_def_lang, flag_def_name, flag_def_desc, hidden) VALUES (@id, @language, @name, @desc, @hidden)", "@id", definition.ID, "@language", definition.Language, "@name", If(definition.Name, ""), "@desc", If(definition.Description, ""), "@hidden", definition.Hidden)
        Else
            ' The update is keyed by id and language, so each language row of a definition is
            ' edited on its own and its language cannot be changed here.
            ExecLibrarySql("UPDATE flag_def_tbl SET flag_def_name = @name, flag_def_desc = @desc, hidden = @hidden WHERE flag_def_id = @id AND flag_def_lang = @language", "@id", definition.ID, "@language", definition.Language, "@name", If(definition.Name, ""), "@desc", If(definition.Description, ""), "@hidden", definition.Hidden)
        End If
        Return definition
    End Function

    Public Function AddEditFlaggingItem(ByVal item As FlagItemData) As FlagItemData
        ' This follows the definition pattern: an ID of 0 inserts under a new id. Both paths stamp
        ' last_edit_date with the current UTC time.
        If item.ID = 0 Then
            item.ID = GetTableMaxID("flag_item_tbl", 1)
            ExecLibrarySql("INSERT INTO flag_item_tbl (flag_item_id, flag_def_id, flag_def_lang, flag_item_name, flag_item_desc, display_order, last_edit_date) VALUES (@id, @def, @language, @name, @desc, @order, GETUTCDATE())", "@id", item.ID, "@def", item.FlagDefinitionID, "@language", item.FlagDefinitionLanguage, "@name", If(item.Name, ""), "@desc", If(item.Description, ""), "@order", item.SortOrder)
        Else
            ExecLibrarySql("UPDATE flag_item_tbl SET flag_item_name = @name, flag_item_desc = @desc, display_order = @order, last_edit_date = GETUTCDATE() WHERE flag_item_id = @id AND flag_def_lang = @language", "@id", item.ID, "@language", item.FlagDefinitionLanguage, "@name", If(item.Name, ""), "@desc", If(item.Description, ""), "@order", item.SortOrder)
        End If
        Return item
    End Function

    ''' <summary>Deletes the definition's options whose ids are listed.</summary>
    Public Sub DeleteFlaggingItems(ByVal itemIds As Long(), ByVal definitionId As Long)
        ' The ids travel as one comma-joined string, for example {5, 8} becomes "5,8", and the
        ' database splits it. A Nothing array is sent as "". Only options of the given definition
        ' are deleted.
        ExecLibrarySql("DELETE FROM flag_item_tbl WHERE flag_def_id = @def AND flag_item_id IN (SELECT id FROM dbo.splitid(@ids, ','))", "@def", definitionId, "@ids", String.Join(",", If(itemIds, New Long() {})))
    End Sub

    Public Sub DeleteFlaggingDefinition(ByVal id As Long)
        ' The options and folder links are removed before the definition row, in one batch. No
        ' language filter is used, so every language row of the definition goes.
        ExecLibrarySql("DELETE FROM flag_item_tbl WHERE flag_def_id = @id; DELETE FROM folder_flag_tbl WHERE flag_def_id = @id; DELETE FROM flag_def_tbl WHERE flag_def_id = @id", "@id", id)
    End Sub

    ''' <summary>Whether any taxonomy is assigned to the folder.</summary>
    Public Function TaxonomyExistsOnFolder(ByVal folderId As Long) As Boolean
        ' Any count above zero means at least one taxonomy row links to the folder.
        Return ScalarLong("SELECT COUNT(*) FROM folder_taxonomy_tbl WHERE folder_id = @folder_id", "@folder_id", folderId) > 0
    End Function
End Class
