''' <summary>
''' Taxonomies and community directories (taxonomy_tbl, taxonomy_item_tbl, taxonomy_sync_tbl,
''' taxonomy_config_tbl, folder_taxonomy_tbl), folder requirements (content_folder_tbl), and the
''' folders' site map (sitemap) and breadcrumb.
''' </summary>
Partial Public Class EkContentRW

    ''' <summary>
    ''' The SELECT ends in a space so that a WHERE or ORDER BY clause can be appended directly.
    ''' taxonomy_item_count counts only the items in the row's own language. taxonomy_has_children
    ''' tests for a child in any language, so a row can report children that a language-filtered
    ''' query then does not return.
    ''' </summary>
    Private Const TaxonomySelect As String = "SELECT t.taxonomy_id, t.taxonomy_language_id, t.taxonomy_name, t.taxonomy_description, t.taxonomy_parent_id, t.taxonomy_path, t.taxonomy_id_path, t.taxonomy_image, t.taxonomy_level, t.taxonomy_type, t.visible, (SELECT COUNT(*) FROM taxonomy_item_tbl i WHERE i.taxonomy_id = t.taxonomy_id AND i.taxonomy_item_language = t.taxonomy_language_id) AS taxonomy_item_count, CASE WHEN EXISTS (SELECT 1 FROM taxonomy_tbl c WHERE c.taxonomy_parent_id = t.taxonomy_id) THEN 1 ELSE 0 END AS taxonomy_has_children FROM taxonomy_tbl t "

    ''' <summary>
    ''' Every taxonomy read in this class goes through here: the caller's clause is appended to
    ''' TaxonomySelect, and parameters are passed as alternating names and values, as the callers
    ''' show. The type and visible columns are added on top of the fields that
    ''' GetTaxonomyBaseDataUseReader fills.
    ''' </summary>
    Private Function ReadTaxonomies(ByVal where As String, ByVal ParamArray parameters() As Object) As List(Of TaxonomyBaseData)
        Return ReadList(Function(r)
                            Dim data As TaxonomyBaseData = GetTaxonomyBaseDataUseReader(r)
                            data.TaxonomyType = CType(Num(r, "taxonomy_type"), EkEnumeration.TaxonomyType)
                            data.Visible = Flag(r, "visible")
                            Return data
                        End Function, TaxonomySelect & where, parameters)
    End Function

#Region "Taxonomy"
    ''' <summary>The taxonomy of the request (with its items and categories), as LoadTaxonomy reads it.</summary>
    Public Function ReadTaxonomy(ByRef request As TaxonomyRequest) As TaxonomyData
        ' LoadTaxonomy leaves request.TaxonomyId at the last category it walked. Saving and
        ' restoring the id returns the caller's request with its own id, while LoadTaxonomy itself
        ' restores Depth.
        Dim id As Long = request.TaxonomyId
        Dim data As TaxonomyData = LoadTaxonomy(request)
        request.TaxonomyId = id
        Return data
    End Function

    ''' <summary>A community directory as a taxonomy: the request's directory, items of its type.</summary>
    Public Function LoadTaxonomy(ByRef request As DirectoryContentRequest) As TaxonomyData
        ' The directory request is copied into a new TaxonomyRequest, so the id changes made
        ' during the walk never reach the caller's request. The item type is always Content,
        ' whatever kind of directory this is.
        Dim taxonomy As New TaxonomyRequest With {.TaxonomyId = request.DirectoryId, .TaxonomyLanguage = request.DirectoryLanguage, .Depth = request.Depth, .IncludeItems = request.GetItems, .TaxonomyItemType = EkEnumeration.TaxonomyItemType.Content}
        Return LoadTaxonomy(taxonomy)
    End Function

    ''' <summary>Saves the taxonomy's name, description, image and visibility in its language.</summary>
    Public Sub UpdateTaxonomy(ByVal data As TaxonomyData)
        ' Only the row in data.TaxonomyLanguage changes, and a Nothing name, description or image
        ' is written as an empty string rather than NULL.
        ExecLibrarySql("UPDATE taxonomy_tbl SET taxonomy_name = @name, taxonomy_description = @description, taxonomy_image = @image WHERE taxonomy_id = @id AND taxonomy_language_id = @language",
            "@id", data.TaxonomyId, "@language", data.TaxonomyLanguage, "@name", If(data.TaxonomyName, ""), "@description", If(data.TaxonomyDescription, ""), "@image", If(data.TaxonomyImage, ""))
    End Sub

    Public Sub UpdateTaxonomyVisible(ByVal taxonomyId As Long, ByVal languageId As Integer, ByVal visible As Boolean)
        ' A languageId of -1 matches every language row of the taxonomy; any other value updates
        ' only that language.
        ExecLibrarySql("UPDATE taxonomy_tbl SET visible = @visible WHERE taxonomy_id = @id AND (@language = -1 OR taxonomy_language_id = @language)", "@id", taxonomyId, "@language", languageId, "@visible", visible)
    End Sub

    ''' <summary>Keeps (or stops keeping) the taxonomy's items the same in all its languages.</summary>
    Public Sub UpdateTaxonomySynchronization(ByVal taxonomyId As Long, ByVal synchronize As Boolean)
        ' No language filter is applied, so the flag is set on every language row of the taxonomy
        ' id.
        ExecLibrarySql("UPDATE taxonomy_tbl SET synchronize = @synchronize WHERE taxonomy_id = @id", "@id", taxonomyId, "@synchronize", synchronize)
    End Sub

    ''' <summary>Removes the request's items (TaxonomyIdList) of its type from its taxonomy.</summary>
    Public Sub RemoveTaxonomyItem(ByVal request As TaxonomyRequest)
        ' dbo.splitid turns the comma list into ids. Only links that match the taxonomy, the item
        ' type and the request's language are deleted, so the same items stay linked in other
        ' languages.
        ExecLibrarySql("DELETE FROM taxonomy_item_tbl WHERE taxonomy_id = @id AND taxonomy_item_type = @type AND taxonomy_item_language = @language AND taxonomy_item_id IN (SELECT id FROM dbo.splitid(@items, ','))",
            "@id", request.TaxonomyId, "@type", CInt(request.TaxonomyItemType), "@language", request.TaxonomyLanguage, "@items", If(request.TaxonomyIdList, ""))
    End Sub

    ''' <summary>Ties the folders listed (SyncIdList; SyncRecursiveIdList with their subfolders) to the taxonomy.</summary>
    Public Sub AddTaxonomySyncFolder(ByVal request As TaxonomySyncRequest)
        ' Two passes run, the plain list first and then the recursive list. The NOT IN check skips
        ' folders already tied to this taxonomy, so a folder named in both lists keeps the row
        ' from the first pass, with recursive False. Re-adding a folder already tied to the
        ' taxonomy changes nothing.
        For Each pair In {New With {.List = request.SyncIdList, .Recursive = False}, New With {.List = request.SyncRecursiveIdList, .Recursive = True}}
            ExecLibrarySql("INSERT INTO folder_taxonomy_tbl (folder_id, taxonomy_id, recursive) SELECT id, @taxonomy, @recursive FROM dbo.splitid(@folders, ',') WHERE id NOT IN (SELECT folder_id FROM folder_taxonomy_tbl WHERE taxonomy_id = @taxonomy)",
                "@taxonomy", request.TaxonomyId, "@recursive", pair.Recursive, "@folders", If(pair.List, ""))
        Next
    End Sub

    Public Sub RemoveTaxonomyFolder(ByVal request As TaxonomySyncRequest)
        ' Both lists are joined with a comma so that one DELETE covers folders from either list.
        ' The recursive flag is not checked, so a folder is removed however it was added.
        ExecLibrarySql("DELETE FROM folder_taxonomy_tbl WHERE taxonomy_id = @taxonomy AND folder_id IN (SELECT id FROM dbo.splitid(@folders, ','))", "@taxonomy", request.TaxonomyId, "@folders", If(request.SyncIdList, "") & "," & If(request.SyncRecursiveIdList, ""))
    End Sub

    ''' <summary>Orders the taxonomy's items as TaxonomyIdList lists them (in every language when asked).</summary>
    Public Sub ReOrderTaxonomyItems(ByVal request As TaxonomyRequest, ByVal allLanguages As Boolean)
        ' Positions start at 1 and follow the list order, and blank entries are skipped. For
        ' example, "5,,7" gives item 5 order 1 and item 7 order 2. Each item is a separate
        ' statement, so a non-numeric entry makes CLng throw after the earlier items are already
        ' updated.
        Dim order As Integer = 1
        For Each itemId As String In If(request.TaxonomyIdList, "").Split(","c).Where(Function(s) s.Trim().Length > 0)
            ' With @all set to 1 the language test is bypassed, so the item gets the same position
            ' in every language of the taxonomy.
            ExecLibrarySql("UPDATE taxonomy_item_tbl SET taxonomy_item_display_order = @order WHERE taxonomy_id = @id AND taxonomy_item_id = @item AND (@all = 1 OR taxonomy_item_language = @language)",
                "@order", order, "@id", request.TaxonomyId, "@item", CLng(itemId.Trim()), "@all", Convert.ToInt32(allLanguages), "@language", request.TaxonomyLanguage)
            order += 1
        Next
    End Sub

    ''' <summary>Orders the taxonomy's categories as TaxonomyIdList lists them (in every language when asked).</summary>
    Public Sub ReOrderCategories(ByVal request As TaxonomyRequest, ByVal allLanguages As Boolean)
        ' Only categories whose parent is request.TaxonomyId are renumbered. An id in the list
        ' that is not a child of this taxonomy matches no row, but it still uses up a position
        ' number.
        Dim order As Integer = 1
        For Each categoryId As String In If(request.TaxonomyIdList, "").Split(","c).Where(Function(s) s.Trim().Length > 0)
            ExecLibrarySql("UPDATE taxonomy_tbl SET taxonomy_display_order = @order WHERE taxonomy_parent_id = @id AND taxonomy_id = @category AND (@all = 1 OR taxonomy_language_id = @language)",
                "@order", order, "@id", request.TaxonomyId, "@category", CLng(categoryId.Trim()), "@all", Convert.ToInt32(allLanguages), "@language", request.TaxonomyLanguage)
            order += 1
        Next
    End Sub

    ''' <summary>The root taxonomies of a kind (content, user, group, ...) in the request's language.</summary>
    Public Function GetAllTaxonomyByConfig(ByVal configId As EkEnumeration.TaxonomyType) As TaxonomyBaseData()
        ' Roots are the rows with parent 0. The language is taken from m_objRI.ContentLanguage,
        ' and the kind is matched through taxonomy_config_tbl, so a root without a config row is
        ' never returned.
        Return ReadTaxonomies("WHERE t.taxonomy_parent_id = 0 AND t.taxonomy_language_id = @language AND t.taxonomy_id IN (SELECT taxonomy_id FROM taxonomy_config_tbl WHERE config_type = @config) ORDER BY t.taxonomy_name", "@language", m_objRI.ContentLanguage, "@config", CInt(configId)).ToArray()
    End Function

    ''' <summary>The taxonomy and its ancestors, root first.</summary>
    Public Function GetTaxonomyRecursiveToParent(ByVal taxonomyId As Long, ByVal languageId As Integer, ByVal taxonomyType As Integer) As TaxonomyBaseData()
        Dim chain As New List(Of TaxonomyBaseData)
        Dim id As Long = taxonomyId
        ' The walk climbs parent ids until it reaches id 0 or a missing row, and it stops after
        ' 100 nodes, so a parent chain that loops still ends.
        While id > 0 AndAlso chain.Count < 100
            Dim node As TaxonomyBaseData = ReadTaxonomies("WHERE t.taxonomy_id = @id AND t.taxonomy_language_id = @language", "@id", id, "@language", languageId).FirstOrDefault()
            If node Is Nothing Then Exit While
            ' Inserting each node at the front puts the root first. For example, taxonomy 9 with
            ' parent 4, whose parent is 0, returns [4, 9].
            chain.Insert(0, node)
            id = node.TaxonomyParentId
        End While
        Return chain.ToArray()
    End Function

    ''' <summary>The id of the taxonomy with the path (e.g. \Topics\News) of a kind, 0 when none.</summary>
    Public Function GetTaxonomyIdByPath(ByVal path As String, ByVal type As Integer) As Long
        ' The path must match exactly, in the current content language. TOP 1 picks a single row
        ' if several match.
        Return ScalarLong("SELECT TOP 1 taxonomy_id FROM taxonomy_tbl WHERE taxonomy_path = @path AND taxonomy_type = @type AND taxonomy_language_id = @language", "@path", If(path, ""), "@type", type, "@language", m_objRI.ContentLanguage)
    End Function

    Public Function GetPathByCatId(ByVal categoryId As Long, ByVal type As Integer) As String
        ' The lookup is by id in the current content language, and the stored path is passed
        ' through EkFunctions.ReadDbString before it is returned.
        Return EkFunctions.ReadDbString(ExecLibraryScalar("SELECT TOP 1 taxonomy_path FROM taxonomy_tbl WHERE taxonomy_id = @id AND taxonomy_language_id = @language", "@id", categoryId, "@language", m_objRI.ContentLanguage))
    End Function

    ''' <summary>The categories under a category (its children, each with theirs) for the map.</summary>
    Public Function GetMapCategory(ByVal categoryId As Long, ByVal type As Integer) As MapCategoryData()
        ' Each child flagged with children triggers one more query for its own children, giving
        ' one query per level of each branch. Because the flag comes from the any-language EXISTS
        ' test, a child can be flagged yet get an empty Category array here.
        Return ReadTaxonomies("WHERE t.taxonomy_parent_id = @id AND t.taxonomy_language_id = @language AND t.taxonomy_type = @type ORDER BY t.taxonomy_name", "@id", categoryId, "@language", m_objRI.ContentLanguage, "@type", type).
            Select(Function(t) New MapCategoryData With {.CategoryId = t.TaxonomyId, .CategoryTitle = t.TaxonomyName, .CategoryPath = t.TaxonomyPath, .ParentId = t.TaxonomyParentId, .HasChildren = t.TaxonomyHasChildren, .Category = If(t.TaxonomyHasChildren, GetMapCategory(t.TaxonomyId, type), New MapCategoryData() {})}).ToArray()
    End Function

    ''' <summary>The community folder a taxonomy belongs to (its group's or user's), 0 when none.</summary>
    Public Function GetTaxonomyCommunityFolder(ByVal taxonomyId As Long) As Long
        ' The join to content_folder_tbl keeps only links to folders of the Community type. TOP 1
        ' picks one of them if the taxonomy is tied to several.
        Return ScalarLong("SELECT TOP 1 folder_id FROM folder_taxonomy_tbl f INNER JOIN content_folder_tbl c ON c.folder_id = f.folder_id WHERE f.taxonomy_id = @id AND c.folder_type = @community", "@id", taxonomyId, "@community", CInt(EkEnumeration.FolderType.Community))
    End Function

    ''' <summary>The ids of the categories disabled for the object (a comma list, "" when none).</summary>
    Public Function ReadDisableNodeList(ByVal objectId As Long, ByVal objectType As Integer) As String
        ' The ids are joined with commas in whatever order the query returns them, since no ORDER
        ' BY is given.
        Return String.Join(",", ReadList(Function(r) Convert.ToString(r("taxonomy_id")), "SELECT taxonomy_id FROM taxonomy_disabled_node_tbl WHERE object_id = @id AND object_type = @type", "@id", objectId, "@type", objectType))
    End Function

    ''' <summary>The languages the taxonomy is (or, with IsTranslated false, is not yet) translated into.</summary>
    Public Function LoadLanguageForTaxonomy(ByVal request As TaxonomyLanguageRequest) As IList(Of LanguageData)
        ' The CASE yields 1 when a taxonomy row exists in that language and 0 otherwise, and it is
        ' compared with IsTranslated turned into 1 or 0. Only activated languages are listed.
        Return ReadList(Function(r) New LanguageData With {.Id = CInt(Num(r, "language_id")), .Name = Text(r, "language_name"), .Activated = CInt(Num(r, "activated"))},
            "SELECT language_id, language_name, activated FROM language_type WHERE activated = 1 AND (CASE WHEN language_id IN (SELECT taxonomy_language_id FROM taxonomy_tbl WHERE taxonomy_id = @id) THEN 1 ELSE 0 END) = @translated ORDER BY language_name", "@id", request.TaxonomyId, "@translated", Convert.ToInt32(request.IsTranslated))
    End Function
#End Region

#Region "Directories"
    ''' <summary>Files an item in a user's directory (directory 0: the user's root one of the bookmark's kind).</summary>
    Public Overloads Sub AddDirectoryItem(ByVal directoryId As Long, ByVal itemId As Long, ByVal userId As Long, ByVal bookMark As EkEnumeration.CommunityType)
        If directoryId = 0 Then
            ' With no directory given, the user's root taxonomy of type User is used, meaning the
            ' row with parent 0 owned by that user.
            directoryId = ScalarLong("SELECT TOP 1 taxonomy_id FROM taxonomy_tbl WHERE user_id = @user AND taxonomy_parent_id = 0 AND taxonomy_type = @type", "@user", userId, "@type", CInt(EkEnumeration.TaxonomyType.User))
        End If
        ' The three friend kinds file the item as a user; every other bookmark kind files it as
        ' content.
        Dim itemType As EkEnumeration.TaxonomyItemType = If(bookMark = EkEnumeration.CommunityType.Friends OrElse bookMark = EkEnumeration.CommunityType.Friend OrElse bookMark = EkEnumeration.CommunityType.SelectedFriends, EkEnumeration.TaxonomyItemType.User, EkEnumeration.TaxonomyItemType.Content)
        ' The single ids are passed as one-element lists to the three-argument overload.
        AddDirectoryItem(directoryId.ToString(), itemId.ToString(), itemType)
    End Sub

    ''' <summary>Files the items under the directories listed, each in its directories' kind.</summary>
    Public Overloads Sub AddDirectoryItem(ByVal directoryList As String, ByVal itemList As String, ByVal dirType As EkEnumeration.TaxonomyType, ByVal itemType As EkEnumeration.TaxonomyItemType)
        ' Forwards to the three-argument overload, which gets only the lists and the item type.
        AddDirectoryItem(directoryList, itemList, itemType)
    End Sub

    ''' <summary>The directories an item is filed in.</summary>
    Public Function GetAllAssignedDirectory(ByVal itemId As Long, ByVal itemType As EkEnumeration.TaxonomyItemType) As DirectoryData()
        ' Links are matched in any item language, but directory rows only in the current content
        ' language, and the results are ordered by path.
        Return ReadTaxonomies("WHERE t.taxonomy_id IN (SELECT taxonomy_id FROM taxonomy_item_tbl WHERE taxonomy_item_id = @item AND taxonomy_item_type = @type) AND t.taxonomy_language_id = @language ORDER BY t.taxonomy_path", "@item", itemId, "@type", CInt(itemType), "@language", m_objRI.ContentLanguage).
            Select(AddressOf ToDirectory).ToArray()
    End Function

    Private Shared Function ToDirectory(ByVal t As TaxonomyBaseData) As DirectoryData
        ' TaxonomyType is stored as its integer value in DirectoryType.
        Return New DirectoryData With {.DirectoryId = t.TaxonomyId, .DirectoryLanguage = t.TaxonomyLanguage, .DirectoryName = t.TaxonomyName, .DirectoryDescription = t.TaxonomyDescription, .DirectoryPath = t.TaxonomyPath, .DirectoryIDPath = t.TaxonomyIdPath, .DirectoryParentId = t.TaxonomyParentId, .DirectoryLevel = t.TaxonomyLevel, .HasSubDirectory = t.TaxonomyHasChildren, .ItemCount = t.TaxonomyItemCount, .DirectoryImage = t.TaxonomyImage, .DirectoryType = CInt(t.TaxonomyType)}
    End Function

    Public Function GetAllDirItemIds(ByVal directoryId As Long, ByVal itemType As EkEnumeration.TaxonomyItemType) As Long()
        ' No language filter is applied, so an item linked in several languages appears once per
        ' link. The ids come back sorted ascending.
        Return ReadList(Function(r) Num(r, "taxonomy_item_id"), "SELECT taxonomy_item_id FROM taxonomy_item_tbl WHERE taxonomy_id = @id AND taxonomy_item_type = @type ORDER BY taxonomy_item_id", "@id", directoryId, "@type", CInt(itemType)).ToArray()
    End Function

    Private Function DirectoryContent(ByVal inDirectory As Boolean, ByVal request As DirectoryBaseRequest) As DirectoryContentData()
        ' The CASE compared with @in selects either the content linked to the directory or the
        ' content not linked to it. Only content with status 'A' is read, in the directory
        ' language, falling back to the current content language when that is 0 or less.
        Dim items As List(Of DirectoryContentData) = ReadList(Function(r) New DirectoryContentData With {.Id = Num(r, "content_id"), .LanguageId = CInt(Num(r, "content_language")), .Title = Text(r, "content_title"), .Teaser = Text(r, "content_teaser"), .Type = CInt(Num(r, "content_type"))},
            "SELECT c.content_id, c.content_language, c.content_title, c.content_teaser, c.content_type FROM content c WHERE c.content_language = @language AND c.content_status = 'A' AND (CASE WHEN c.content_id IN (SELECT taxonomy_item_id FROM taxonomy_item_tbl WHERE taxonomy_id = @id AND taxonomy_item_type = @type) THEN 1 ELSE 0 END) = @in ORDER BY c.content_title",
            "@language", If(request.DirectoryLanguage > 0, request.DirectoryLanguage, m_objRI.ContentLanguage), "@id", request.DirectoryId, "@type", CInt(EkEnumeration.TaxonomyItemType.Content), "@in", Convert.ToInt32(inDirectory))
        ' Every matching row is read before paging happens in memory, so the total count is known.
        Return Page(items, request).ToArray()
    End Function

    Private Function DirectoryUsers(ByVal inDirectory As Boolean, ByVal request As DirectoryBaseRequest) As DirectoryUserData()
        ' Users have no language column here, so the same users are returned whatever the
        ' request's language.
        Dim items As List(Of DirectoryUserData) = ReadList(Function(r) New DirectoryUserData With {.Id = Num(r, "user_id"), .Username = Text(r, "user_name"), .FirstName = Text(r, "first_name"), .LastName = Text(r, "last_name"), .DisplayName = Text(r, "display_name"), .Email = Text(r, "email_address1")},
            "SELECT u.user_id, u.user_name, u.first_name, u.last_name, u.display_name, u.email_address1 FROM users u WHERE (CASE WHEN u.user_id IN (SELECT taxonomy_item_id FROM taxonomy_item_tbl WHERE taxonomy_id = @id AND taxonomy_item_type = @type) THEN 1 ELSE 0 END) = @in ORDER BY u.user_name",
            "@id", request.DirectoryId, "@type", CInt(EkEnumeration.TaxonomyItemType.User), "@in", Convert.ToInt32(inDirectory))
        Return Page(items, request).ToArray()
    End Function

    ''' <summary>The page of the items that the request's PageSize and CurrentPage name; RecordsAffected gets the count.</summary>
    Private Shared Function Page(Of T)(ByVal items As List(Of T), ByVal request As PageRequestData) As IEnumerable(Of T)
        ' The total is stored before paging, so RecordsAffected counts every match, not just the
        ' rows on the returned page.
        request.RecordsAffected = items.Count
        ' A PageSize of 0 or less turns paging off and returns the whole list.
        If request.PageSize <= 0 Then Return items
        ' A CurrentPage below 1 is treated as page 1. For example, 25 items with PageSize 10 and
        ' CurrentPage 3 skips 20 and returns the last 5.
        Return items.Skip(Math.Max(0, request.CurrentPage - 1) * request.PageSize).Take(request.PageSize)
    End Function

    Public Function GetAllDirectoryContent(ByRef request As DirectoryRequest) As DirectoryContentData()
        Return DirectoryContent(True, request)
    End Function

    Public Function GetAllDirectoryUser(ByRef request As DirectoryRequest) As DirectoryUserData()
        Return DirectoryUsers(True, request)
    End Function

    Public Function GetAllUnAssignedDirectoryContent(ByRef request As DirectoryBaseRequest) As DirectoryContentData()
        ' Unassigned means not linked to this directory, so content filed only in other
        ' directories is still listed.
        Return DirectoryContent(False, request)
    End Function

    Public Function GetAllUnAssignedDirectoryUser(ByRef request As DirectoryBaseRequest) As DirectoryUserData()
        Return DirectoryUsers(False, request)
    End Function

    ''' <summary>A user directory with its users and, to the request's depth (0: all), its subdirectories.</summary>
    Public Function LoadDirectory(ByRef request As DirectoryUserRequest) As DirectoryAdvancedUserData
        ' A missing directory returns Nothing, and a parent call then leaves it out of its
        ' SubDirectory list.
        Dim node As TaxonomyBaseData = ReadTaxonomies("WHERE t.taxonomy_id = @id AND t.taxonomy_language_id = @language", "@id", request.DirectoryId, "@language", If(request.DirectoryLanguage > 0, request.DirectoryLanguage, m_objRI.ContentLanguage)).FirstOrDefault()
        If node Is Nothing Then Return Nothing
        Dim directory As New DirectoryAdvancedUserData With {.DirectoryId = node.TaxonomyId, .DirectoryLanguage = node.TaxonomyLanguage, .DirectoryName = node.TaxonomyName, .DirectoryDescription = node.TaxonomyDescription, .DirectoryPath = node.TaxonomyPath, .DirectoryParentId = node.TaxonomyParentId, .HasSubDirectory = node.TaxonomyHasChildren, .ItemCount = node.TaxonomyItemCount}
        ' The items are paged with the request's PageSize and CurrentPage, and RecordsAffected is
        ' set on the request.
        If request.GetItems Then directory.DirectoryItems = DirectoryUsers(True, request)
        ' Depth 1 leaves SubDirectory unset. Depth 0 or less never changes, so every level loads;
        ' depth 3 loads children with depth 2 and grandchildren with depth 1.
        If request.Depth <> 1 Then
            Dim depth As Integer = request.Depth
            Dim subdirectories As New List(Of DirectoryAdvancedUserData)
            For Each childId As Long In ReadList(Function(r) Num(r, "taxonomy_id"), "SELECT taxonomy_id FROM taxonomy_tbl WHERE taxonomy_parent_id = @id AND taxonomy_language_id = @language ORDER BY taxonomy_name", "@id", node.TaxonomyId, "@language", node.TaxonomyLanguage)
                ' Each child gets a fresh request in the parent's language, so the caller's
                ' request keeps its id and depth. Only GetItems and Depth are carried over from
                ' it.
                Dim child As New DirectoryUserRequest With {.DirectoryId = childId, .DirectoryLanguage = node.TaxonomyLanguage, .Depth = If(depth > 1, depth - 1, depth), .GetItems = request.GetItems}
                Dim loaded As DirectoryAdvancedUserData = LoadDirectory(child)
                If loaded IsNot Nothing Then subdirectories.Add(loaded)
            Next
            directory.SubDirectory = subdirectories.ToArray()
        End If
        Return directory
    End Function
#End Region

#Region "Folder requirements"
    Public Function DoesFolderHaveMetadataOrTaxonomy(ByVal folderId As Long, ByVal languageId As Integer) As Boolean
        ' The sum counts metadata field links and taxonomy links, so either kind alone makes the
        ' result True. languageId plays no part in the query.
        Return ScalarLong("SELECT (SELECT COUNT(*) FROM custom_field_folder_tbl WHERE folder_id = @id) + (SELECT COUNT(*) FROM folder_taxonomy_tbl WHERE folder_id = @id)", "@id", folderId) > 0
    End Function

    Public Function DoesFolderRequireMetadataOrTaxonomy(ByVal folderId As Long, ByVal languageId As Integer) As Boolean
        Dim metaRequired, categoryRequired As Boolean
        ' The alias flag is not needed here, so it is read into a throwaway argument.
        ReadFolderRequirements(folderId, metaRequired, categoryRequired, Nothing)
        Return metaRequired OrElse categoryRequired
    End Function

    Public Function DoesFolderRequireTaxonomy(ByVal folderId As Long, ByVal languageId As Integer) As Boolean
        Dim metaRequired, categoryRequired As Boolean
        ReadFolderRequirements(folderId, metaRequired, categoryRequired, Nothing)
        Return categoryRequired
    End Function

    Private Sub ReadFolderRequirements(ByVal folderId As Long, ByRef metaRequired As Boolean, ByRef categoryRequired As Boolean, ByRef aliasRequired As Boolean)
        ' One query returns all three requirements. meta_required counts the folder's metadata
        ' fields that are marked required, while the other two columns come from the folder row
        ' itself.
        Dim row As Collection = ReadLibraryRow(AddressOf RowToCollection, "SELECT (SELECT COUNT(*) FROM custom_field_folder_tbl m INNER JOIN metadata_type t ON t.meta_type_id = m.custom_field_id WHERE m.folder_id = @id AND t.meta_required = 1) AS meta_required, f.category_required, f.alias_required FROM content_folder_tbl f WHERE f.folder_id = @id", "@id", folderId)
        ' When the row comes back empty, all three flags stay False.
        metaRequired = row.Count > 0 AndAlso EkFunctions.ReadDbLong(row("meta_required")) > 0
        categoryRequired = row.Count > 0 AndAlso EkFunctions.ReadDbBool(row("category_required"))
        aliasRequired = row.Count > 0 AndAlso EkFunctions.ReadDbBool(row("alias_required"))
    End Sub

    ''' <summary>Whether the folder asks the content for metadata and categories (and which are missing for the item).</summary>
    Public Sub ValidateMetaDataAndTaxonomy(ByVal folderId As Long, ByVal contentId As Long, ByVal languageId As Integer, ByRef metaRequired As Boolean, ByRef categoryRequired As Boolean)
        Dim aliasRequired As Boolean
        ValidateMetaDataTaxonomyAndAlias(folderId, contentId, languageId, metaRequired, categoryRequired, aliasRequired)
    End Sub

    ''' <summary>
    ''' Sets each flag when the folder requires it and the content item lacks it: a value for a
    ''' required metadata field, a category, a manual alias.
    ''' </summary>
    Public Sub ValidateMetaDataTaxonomyAndAlias(ByVal folderId As Long, ByVal contentId As Long, ByVal languageId As Integer, ByRef metaRequired As Boolean, ByRef categoryRequired As Boolean, ByRef aliasRequired As Boolean)
        ' Each flag starts as "the folder requires this" and is then narrowed to "required and
        ' missing for this content item in this language".
        ReadFolderRequirements(folderId, metaRequired, categoryRequired, aliasRequired)
        ' The count is of required fields with no non-blank value for this content and language,
        ' so a stored blank value counts as missing.
        If metaRequired Then metaRequired = ScalarLong("SELECT COUNT(*) FROM custom_field_folder_tbl m INNER JOIN metadata_type t ON t.meta_type_id = m.custom_field_id WHERE m.folder_id = @folder AND t.meta_required = 1 AND NOT EXISTS (SELECT 1 FROM content_meta_tbl v WHERE v.meta_type_id = t.meta_type_id AND v.content_id = @content AND v.content_language = @language AND v.meta_value <> '')", "@folder", folderId, "@content", contentId, "@language", languageId) > 0
        ' categoryRequired stays True only when the content has no category links in this
        ' language. For example, two links give a count of 2, so the flag becomes False.
        If categoryRequired Then categoryRequired = ScalarLong("SELECT COUNT(*) FROM taxonomy_item_tbl WHERE taxonomy_item_id = @content AND taxonomy_item_type = 0 AND taxonomy_item_language = @language", "@content", contentId, "@language", languageId) = 0
        ' Only manual aliases in this language count, so aliasRequired stays True when there is no
        ' such row.
        If aliasRequired Then aliasRequired = ScalarLong("SELECT COUNT(*) FROM urlaliasmanual_tbl WHERE content_id = @content AND content_language = @language", "@content", contentId, "@language", languageId) = 0
    End Sub
#End Region

#Region "Site map and breadcrumb"
    Public Sub AddFolderSitemapPath(ByVal folderId As Long, ByVal path() As SitemapPath)
        ' Saving replaces the folder's rows in the current content language. A node carrying
        ' another Language is inserted in that language, where no rows were cleared. A Nothing
        ' path leaves the folder with no rows in this language.
        DeleteFolderSitemapPath(folderId, m_objRI.ContentLanguage)
        For Each node As SitemapPath In If(path, New SitemapPath() {})
            ' Nothing text fields are stored as empty strings, and a node Language of 0 or less
            ' falls back to the current content language.
            ExecLibrarySql("INSERT INTO sitemap (folderid, title, url, description, [order], contentid, language) VALUES (@folder, @title, @url, @description, @order, @content, @language)",
                "@folder", folderId, "@title", If(node.Title, ""), "@url", If(node.Url, ""), "@description", If(node.Description, ""), "@order", node.Order, "@content", node.ContentId, "@language", If(node.Language > 0, node.Language, m_objRI.ContentLanguage))
        Next
    End Sub

    Public Sub DeleteFolderSitemapPath(ByVal folderId As Long, ByVal languageId As Integer)
        ExecLibrarySql("DELETE FROM sitemap WHERE folderid = @folder AND language = @language", "@folder", folderId, "@language", languageId)
    End Sub

    ''' <summary>The sitemap folder inheritance: inherit (1) from another folder, or keep its own (0).</summary>
    Public Sub SetItemSitemapInheritance(ByVal folderId As Long, ByVal inherit As Integer, ByVal inheritFrom As Long)
        ' Turning inheritance off points inherit_sitemap_from at the folder itself. For example,
        ' folder 12 with inherit 0 stores 12 whatever inheritFrom holds.
        ExecLibrarySql("UPDATE content_folder_tbl SET inherit_sitemap = @inherit, inherit_sitemap_from = @from WHERE folder_id = @id", "@id", folderId, "@inherit", inherit, "@from", If(inherit <> 0, inheritFrom, folderId))
    End Sub

    ''' <summary>The breadcrumb of a folder (or of a content item's folder): its site map path.</summary>
    Public Function GetSitemapPath(ByVal id As Long, ByVal isFolder As Boolean) As SitemapPath()
        Dim folderId As Long = If(isFolder, id, GetFolderIdForContentId(id))
        ' The inheritance source decides whose rows are read. A value of 0 or less, or a folder's
        ' own id stored when it does not inherit, leads to the folder's own rows.
        Dim from As Long = ScalarLong("SELECT inherit_sitemap_from FROM content_folder_tbl WHERE folder_id = @id", "@id", folderId)
        ' FolderId is set to the folder that was asked for, even when the rows come from the
        ' folder it inherits from. Rows are read only in the current content language, sorted by
        ' [order].
        Return ReadList(Function(r) New SitemapPath With {.Title = Text(r, "title"), .Url = Text(r, "url"), .Description = Text(r, "description"), .Order = CInt(Num(r, "order")), .FolderId = folderId, .ContentId = Num(r, "contentid"), .Language = CInt(Num(r, "language"))},
            "SELECT title, url, description, [order], contentid, language FROM sitemap WHERE folderid = @folder AND language = @language ORDER BY [order]", "@folder", If(from > 0, from, folderId), "@language", m_objRI.ContentLanguage).ToArray()
    End Function

    ''' <summary>The folder's site map: its node and its subfolders' nodes (the siblings' too when asked), recursively.</summary>
    Public Function GetWebsiteMap(ByVal folderId As Long, ByVal getSameLevelNodes As Boolean) As WebsiteMap
        Dim root As WebsiteMap = FolderNode(folderId)
        ' With sibling nodes requested, the folder's own node is replaced by its parent's. The
        ' parent lists all of its children, and only the requested folder is expanded with its
        ' subtree.
        If getSameLevelNodes Then
            Dim parentId As Long = ScalarLong("SELECT parent_id FROM content_folder_tbl WHERE folder_id = @id", "@id", folderId)
            root = FolderNode(parentId)
            root.childrenNodes = ChildFolders(parentId).Select(Function(id) If(id = folderId, WithChildren(FolderNode(id), id), FolderNode(id))).ToArray()
            Return root
        End If
        Return WithChildren(root, folderId)
    End Function

    Private Function WithChildren(ByVal node As WebsiteMap, ByVal folderId As Long) As WebsiteMap
        ' The recursion runs to the leaves, with one query for each folder's children and another
        ' for each node's name.
        node.childrenNodes = ChildFolders(folderId).Select(Function(id) WithChildren(FolderNode(id), id)).ToArray()
        Return node
    End Function

    Private Function ChildFolders(ByVal folderId As Long) As List(Of Long)
        ' Excluding a folder whose parent is itself keeps that folder from listing itself as its
        ' own child, which would make WithChildren recurse without end.
        Return ReadList(Function(r) Num(r, "folder_id"), "SELECT folder_id FROM content_folder_tbl WHERE parent_id = @id AND folder_id <> @id ORDER BY folder_name", "@id", folderId)
    End Function

    Private Function FolderNode(ByVal folderId As Long) As WebsiteMap
        ' A folder with no row still yields a node holding only its FolderId, so callers never get
        ' Nothing here.
        Return If(ReadList(Function(r) New WebsiteMap With {.Title = Text(r, "folder_name"), .Description = Text(r, "folder_description"), .FolderId = folderId}, "SELECT folder_name, folder_description FROM content_folder_tbl WHERE folder_id = @id", "@id", folderId).FirstOrDefault(), New WebsiteMap With {.FolderId = folderId})
    End Function
#End Region

End Class
