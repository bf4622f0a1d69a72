Imports System.Xml
Imports Jallavik.Cms
Imports Jallavik.Cms.Common

Partial Public Class EkContent
    Implements Jallavik.Cms.DataIO.IPermission

#Region "Content Library"


    ''' <summary>
    ''' Returns the new topic's content id. The topic is stored as discussion-topic content in the
    ''' forum's folder, a discussion-board task carries the message text, and a quicklinks library
    ''' row links the topic to the board template. The forum is read first so that its moderation
    ''' setting and template file name can be used below.
    ''' </summary>
    Public Function AddDiscussionTopic(ByVal ForumID As Long, ByVal Title As String, ByVal Message As String, Optional ByVal LanguageId As Integer = -1) As Long
        Dim parameters As New Collection
        Dim bIsApproved As Boolean = False
        Dim bIsAdmin As Boolean

        Dim topic As Jallavik.Cms.DiscussionBoard = GetForumbyID(ForumID)
        Dim discussionTopic As String = Message
        Dim collModeratorIds As New Collection

        Dim users As New Jallavik.Cms.DataIO.EkUserRW(m_RequestInfo)
        bIsAdmin = users.IsAdmin(m_RequestInfo.UserId)
        ' Users holding the "addimages" permission on the forum's folder count as moderators for
        ' the approval check below.
        collModeratorIds = users.GetUsersWithPermission(ForumID, "folder", "addimages")
        ' The array holds Count + 1 slots and filling starts at index 1, so slot 0 and any slot
        ' left by a row with an empty userid stay 0. For example, three rows with one empty userid
        ' fill slots 1 and 2 and leave slots 0 and 3 at zero.
        Dim intArrayModIds(collModeratorIds.Count) As Long
        Dim intModCount As Integer = 1
        Dim strMsg As String
        Dim iNewID As Long
        Dim tellaraTasks As EkTask
        Dim moderator As Collection
        For Each moderator In collModeratorIds
            If moderator("userid") <> "" Then
                intArrayModIds(intModCount) = CLng(moderator("userid"))
                intModCount += 1
            End If
        Next moderator
        strMsg = ""
        iNewID = 0

        tellaraTasks = New EkTask(m_RequestInfo)
        Try
            ' The topic is approved unless the forum moderates comments and the caller is neither
            ' an admin nor in the moderator list. The UserId > 0 test stops the zero slots in
            ' intArrayModIds from matching an anonymous caller.
            If (Not topic.Forums(0).ModerateComments() OrElse (topic.Forums(0).ModerateComments() AndAlso (bIsAdmin OrElse (m_RequestInfo.UserId > 0 AndAlso intArrayModIds.Contains(m_RequestInfo.UserId))))) Then
                bIsApproved = True
            End If

            ' TopicApproved is only added when the topic is unapproved. An approved topic leaves
            ' the key out of the collection entirely.
            If bIsApproved = False Then
                parameters.Add(False, "TopicApproved") ' Unapproved Topic
            End If
            parameters.Add(EkEnumeration.CMSContentType.DiscussionTopic, "ContentType")
            parameters.Add("", "ContentHtml")
            parameters.Add("", "Comment")
            parameters.Add(0, "ContentID")
            ' The language is chosen in this order: an explicit LanguageId, then the request's
            ' content language, then the default language. For example, LanguageId = -1 with
            ' ContentLanguage = 0 and a default of 2 gives 2. The task block below repeats this
            ' order, so both must change together.
            If LanguageId > 0 Then
                parameters.Add(LanguageId, "ContentLanguage")
            ElseIf m_RequestInfo.ContentLanguage > 0 Then
                parameters.Add(m_RequestInfo.ContentLanguage, "ContentLanguage")
            Else
                parameters.Add(m_RequestInfo.DefaultContentLanguage, "ContentLanguage")
            End If
            ' The message is indexed as plain search text with markup removed. The raw message
            ' goes to the task description instead.
            strMsg = EkFunctions.RemoveHTML(Message)
            parameters.Add("", "ContentTeaser")
            parameters.Add(ForumID, "FolderID")
            parameters.Add(strMsg, "SearchText")
            parameters.Add("", "GoLive")
            parameters.Add("", "EndDate")
            parameters.Add("", "EndDateAction")
            parameters.Add(True, "IsDiscussionTopic")
            parameters.Add(Title, "ContentTitle")
            parameters.Add(False, "AddToQlink")
            parameters.Add(True, "IsSearchable")

            ' The id of the new content feeds the task, the published-content lookup and the
            ' library row below.
            iNewID = AddNewContentv2_0(parameters)
            If LanguageId > 0 Then
                tellaraTasks.ContentLanguage = LanguageId
                tellaraTasks.LanguageID = LanguageId
            ElseIf (m_RequestInfo.ContentLanguage > 0) Then
                tellaraTasks.ContentLanguage = m_RequestInfo.ContentLanguage
                tellaraTasks.LanguageID = m_RequestInfo.ContentLanguage
            Else
                tellaraTasks.ContentLanguage = m_RequestInfo.DefaultContentLanguage
                tellaraTasks.LanguageID = m_RequestInfo.DefaultContentLanguage
            End If

            tellaraTasks.ContentID = iNewID
            tellaraTasks.AssignedByUserID = m_RequestInfo.UserId.ToString
            tellaraTasks.CreatedByUserID = m_RequestInfo.UserId
            ' The date is stored as text built from the culture-dependent long date and long time
            ' of the current UTC time.
            tellaraTasks.DateCreated = System.DateTime.UtcNow.ToLongDateString & " " & System.DateTime.UtcNow.ToLongTimeString
            ' GetHashCode on an enum yields the hash of its underlying value, which for a 32-bit
            ' integer enum is the number itself.
            tellaraTasks.TaskTypeID = EkEnumeration.TaskType.DiscussionBoard.GetHashCode
            tellaraTasks.State = EkEnumeration.TaskState.DB.GetHashCode.ToString
            tellaraTasks.Description = discussionTopic
            tellaraTasks.TaskTitle = "TopicReply"
            tellaraTasks.ImpersonateUser = True
            tellaraTasks.CommentDisplayName = ""
            tellaraTasks.ParentID = -2
            tellaraTasks.CommentEmail = ""
            tellaraTasks.CommentURI = ""
            tellaraTasks.AddTask()

            ' add new topic to searchable folder table.
            Dim Content As Object = GetContentById(iNewID, ContentResultType.Published)
            Dim libdata As LibraryData = New LibraryData()
            'for add to library
            libdata.ContentId = iNewID
            libdata.DateCreated = Content.DateCreated
            libdata.ContentType = CType(1111, Integer)
            libdata.DisplayDateCreated = Content.DisplayDateCreated
            libdata.DisplayLastEditDate = Content.DisplayLastEditDate
            libdata.EditorFirstName = Content.EditorFirstName
            libdata.EditorLastName = Content.EditorLastName
            Dim strAdditionQStr As String
            ' The separator depends on whether the template already has a query string.
            ' "forum.aspx" gives "forum.aspx?g=posts&t=57&boardid=12", while "forum.aspx?x=1"
            ' continues with "&g=posts...".
            If (topic.TemplateFileName.IndexOf("?") > -1) Then
                strAdditionQStr = "&"
            Else
                strAdditionQStr = "?"
            End If

            libdata.FileName = topic.TemplateFileName & strAdditionQStr & "g=posts&t=" & iNewID.ToString & "&boardid=" & topic.Id.ToString
            libdata.FolderName = Content.FolderName
            libdata.IsPrivate = Content.IsPrivate
            libdata.LanguageId = Content.LanguageId
            libdata.LastEditDate = Content.LastEditDate
            libdata.MetaData = Content.MetaData
            libdata.ParentId = Content.FolderId
            libdata.Title = Content.Title
            libdata.TypeId = 4
            libdata.Type = "quicklinks"
            libdata.UserId = Content.UserId

            ' libdata is passed ByRef and may come back with its Id set; the returned id is not
            ' used here.
            AddLibraryItem(libdata)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return iNewID
    End Function
    ''' <summary>
    ''' AddLibraryItem - Adds library item and returns new library item Id
    ''' </summary>
    ''' <param name="libraryData">Reference parameter that holds the data to be transferred to database to save as a library item. This argument is updates with the new 
    ''' library id after save was successful</param>
    ''' <returns>Newly generated data row id if add was successful. ZERO if failed.</returns>
    Public Function AddLibraryItem(ByRef libraryData As Jallavik.Cms.LibraryData) As Long
        ' Only quicklinks and forms rows keep the content id, in a case-insensitive type
        ' comparison. Other types get ContentID 0 plus a teaser and metadata. Type must not be
        ' Nothing, because ToLower is called on it.
        Dim m_refLibrary As New Jallavik.Cms.Library.EkLibrary(m_RequestInfo)
        Dim libraryId As Long

        Dim isAdded As Boolean = False
        Dim libraryDataParams As Collection = New Collection

        libraryDataParams.Add(libraryData.ParentId, "ParentID")
        libraryDataParams.Add(libraryData.Type, "LibraryType")
        libraryDataParams.Add(libraryData.ContentType, "ContentType")
        libraryDataParams.Add(libraryData.Title, "LibraryTitle")
        libraryDataParams.Add(libraryData.FileName, "LibraryFilename")
        libraryDataParams.Add(libraryData.OriginalLibraryId, "OriginalLibraryId")
        If ((libraryData.Type.ToLower() = "quicklinks") Or (libraryData.Type.ToLower() = "forms")) Then
            libraryDataParams.Add(libraryData.ContentId, "ContentID")
        Else
            libraryDataParams.Add(0, "ContentID")
        End If
        libraryDataParams.Add(libraryData.LanguageId, "ContentLanguage")
        libraryDataParams.Add(m_RequestInfo.CallerId, "UserID")
        libraryDataParams.Add("makeunique", "TitleConflict")

        ' This block is the exact complement of the quicklinks/forms test above.
        If ((libraryData.Type.ToLower() <> "quicklinks") And (libraryData.Type.ToLower() <> "forms")) Then
            libraryDataParams.Add(libraryData.Teaser, "ContentTeaser")

            ' Append content metadata
            If (Not libraryData.MetaData Is Nothing) AndAlso libraryData.MetaData.Length > 0 Then
                Dim metaData As ContentMetaData
                Dim metaDataParam As Collection
                Dim iterationParams As Collection = New Collection

                For Each metaData In libraryData.MetaData
                    metaDataParam = New Collection
                    metaDataParam.Add(metaData.TypeId, "MetaTypeID")
                    metaDataParam.Add(metaData.Text, "MetaText")
                    iterationParams.Add(metaDataParam)
                Next
                libraryDataParams.Add(iterationParams, "ContentMetadata")
            End If
        End If

        Try
            ' The new row's id is read back from the LibraryID key of this same parameter
            ' collection, so AddLibraryItemv2_0 must write it there.
            isAdded = m_refLibrary.AddLibraryItemv2_0(libraryDataParams, 0, -1)
            If (Not isAdded) Then
                If (Common.EkFunctions.DoesKeyExist(libraryDataParams, "LibraryID")) Then
                    libraryData.Id = CType(libraryDataParams("LibraryID"), Long)
                    libraryId = libraryData.Id
                End If
            Else
                ' Failed to add item
                libraryData.Id = libraryId
                libraryId = 0
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return libraryId
    End Function


    ''' <summary>
    ''' Add New Discussion Topic
    ''' </summary>
    Private Function AddDiscussionTopicInfo(ByVal Topic As Jallavik.Cms.DiscussionTopic) As Jallavik.Cms.DiscussionTopic
        ' The call does nothing unless Topic.Id is positive. A blank UserName with a known UserId
        ' is first filled from the user record before the topic is stored.
        Try
            If Topic.Id > 0 Then
                If Topic.UserName = "" And Topic.UserId > 0 Then
                    Dim dr As Collection = New Collection
                    Dim user As New Jallavik.Cms.DataIO.EkUserRW(m_RequestInfo)
                    ' An empty collection means no user record was found, and the name then stays
                    ' blank. Otherwise "Ana" and "Berg" give "Ana Berg".
                    dr = user.GetUserByIDv2_6(Topic.UserId, False, False)
                    If dr.Count <> 0 Then
                        Topic.UserName = dr("FirstName") & " " & dr("LastName")
                    End If
                End If
                Dim content As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
                content.AddDiscussionTopic(Topic)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return Topic
    End Function

    ''' <summary>
    ''' Update discussion Topic
    ''' </summary>
    Public Function UpdateDiscussionTopic(ByVal Topic As Jallavik.Cms.DiscussionTopic) As Jallavik.Cms.DiscussionTopic
        Try
            ' A topic whose Id is not positive is returned unchanged and is not written.
            If Topic.Id > 0 Then
                Dim content As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
                content.UpdateDiscussionTopic(Topic, False)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return Topic
    End Function

    ''' <summary>
    ''' Update Category for Board
    ''' </summary>
    Public Function UpdateCategory(ByVal aCat() As Jallavik.Cms.DiscussionCategory) As Jallavik.Cms.DiscussionCategory()
        Try
            ' An empty array skips the write. A Nothing array throws on Length, and that exception
            ' goes to EkException.ThrowException.
            If aCat.Length > 0 Then
                Dim content As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
                content.UpdateCategory(aCat)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return aCat
    End Function

    ''' <summary>
    ''' Adds Category for Board
    ''' </summary>
    ''' <param name="aCat">collection of Categories</param>
    Public Function AddCategoryforBoard(ByVal aCat() As Jallavik.Cms.DiscussionCategory) As Jallavik.Cms.DiscussionCategory()
        Try
            ' This follows the same rule as UpdateCategory: an empty array is returned without a
            ' write.
            If aCat.Length > 0 Then
                Dim content As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
                content.AddCatsForDBoard(aCat)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return aCat
    End Function

    ''' <summary>
    ''' Deletes board category
    ''' </summary>
    Public Sub DeleteBoardCategory(ByVal categoryID As Long, ByVal Moveto As Long)
        Try
            ' Ids that are not positive are ignored. Moveto is passed through as given.
            If categoryID > 0 Then
                Dim content As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
                content.DeleteBoardCategory(categoryID, Moveto)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Updates discussion board topic (counts and last post date and time)
    ''' </summary>
    Public Sub UpdateDiscussionTopicViews(ByVal topicID As Long, Optional ByVal increment As Boolean = True)
        Try
            ' increment defaults to True; the data layer receives it unchanged.
            If (topicID > 0) Then
                Dim content As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
                content.UpdateDiscussionTopicViews(topicID, increment)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Gets all the forums for which user has permissions and which are not deleted
    ''' </summary>
    ''' <returns>ids</returns>
    Public Function GetAllForums() As Long()

        Dim ids As Long()
        Try

            Dim content As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
            Dim collIds As Collection = content.GetAllForums()

            ' An empty collection gives ReDim ids(-1), which is a zero-length array rather than
            ' Nothing.
            ReDim ids(collIds.Count - 1)
            Dim Counter As Integer = 0
            ' Each item is converted to Long, so every entry in the collection must be numeric.
            For Each id As Long In collIds
                ids(Counter) = id
                Counter += 1
            Next
            GetAllForums = ids
        Catch ex As Exception
            EkException.ThrowException(ex)
            ' Nothing is returned only if ThrowException returns instead of throwing.
            GetAllForums = Nothing
        End Try
    End Function

    ''' <summary>
    ''' GetCommunityGroupIdForTopic
    ''' </summary>
    Public Function GetCommunityGroupIdForTopic(ByVal topicId As Long) As Long
        Dim groupId As Long
        Dim content As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
        ' There is no Try here, so data-layer exceptions reach the caller directly.
        groupId = content.GetCommunityGroupIdForTopic(topicId)
        Return groupId
    End Function

    Public Function GetSupportedPlayer(ByVal MimeType As String) As System.Collections.Hashtable
        ' The empty Hashtable is replaced by the data layer's result on success.
        Dim sPlayer As New System.Collections.Hashtable
        Try
            Dim content As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
            sPlayer = content.GetSupportedPlayer(MimeType)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (sPlayer)
    End Function

    ''' <summary>
    ''' This passes straight through to EkContentRW.ReadMediaSettings with the same arguments.
    ''' </summary>
    Public Function ReadMediaSettings(ByVal nameValueCollection As System.Collections.Specialized.NameValueCollection, ByVal name As String, ByVal defaultValue As String) As String

        Dim content As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
        Return content.ReadMediaSettings(nameValueCollection, name, defaultValue)

    End Function


    ''' <summary>
    ''' CreateMultimediaSnippetHtml
    ''' </summary>
    ''' <returns>string</returns>
    Public Function CreateMultimediaSnippetHtml(ByRef Xml As String, ByVal id As Long, ByVal isPrivate As Boolean) As String

        Dim buidler As New System.Text.StringBuilder
        Dim scriptTabs As String = String.Empty
        Dim javaFuncs As String = String.Empty
        Dim javaScript As String = String.Empty
        Dim TabpanelsJsObjects As String = String.Empty
        Dim id_ As String = id.ToString
        Dim playerName As String = String.Empty

        ' For private content, asset URLs that start right after a double quote are redirected to
        ' SitePath + "PrivateAssets/".
        If (isPrivate) Then
            Xml = Xml.Replace("""" + m_RequestInfo.AssetPath, """" + m_RequestInfo.SitePath + "PrivateAssets/")
        End If
        ' Every "amp;" is stripped first and then every "&" is escaped. As a result, both escaped
        ' and bare ampersands end up as "&amp;": "a&amp;b&c" becomes "a&b&c" and then
        ' "a&amp;b&amp;c".
        Xml = Xml.Replace("amp;", "")
        Xml = Xml.Replace("&", "&amp;")
        'Adding Script For Multimedia Snippet
        Dim xmlDoc As New XmlDocument
        ' With no resolver, external DTDs and entities are not fetched during LoadXml.
        xmlDoc.XmlResolver = Nothing
        xmlDoc.LoadXml(Xml)
        Dim nodeList As XmlNodeList
        Dim playerNode As XmlNode
        Dim attribute As XmlAttribute
        ' The relative path matches only MediaPlayer elements that are direct children of the
        ' root.
        nodeList = xmlDoc.DocumentElement.SelectNodes("MediaPlayer")
        javaScript = "<script type=""text/javascript"" src=""" & m_RequestInfo.ApplicationPath & "java/com.jallavik.utils.tabs.js"" language=""javascript""></script> " & vbNewLine
        javaScript &= "<link href=""" & m_RequestInfo.ApplicationPath & "csslib/TellaraTabs.css"" rel=""stylesheet"" type=""text/css"" /> " & vbNewLine
        javaScript &= "<script type=""text/javascript"" language=""Javascript"">" & vbNewLine
        javaScript &= "function loadObject(name) {" & vbNewLine
        ' loadObject(name) evaluates the page variable name + "_object" and puts its markup into
        ' the element with id name + "-panel". Player names must therefore be valid JavaScript
        ' identifiers.
        javaScript &= "    document.getElementById( name + '-panel' ).innerHTML = eval(name + '_object');" & vbNewLine
        javaScript &= "}" & vbNewLine
        javaScript &= "</script>" & vbNewLine
        ' The id suffix keeps the div ids and the _tabs variable of several snippets on one page
        ' apart.
        buidler.Append("<div id=""dvMediaArea" & id_ & """>")
        Dim length As Integer = nodeList.Count
        For Each playerNode In nodeList
            ' Nodes without a player attribute, or with an empty one, are skipped. They still
            ' count in nodeList.Count for the panel choices below.
            attribute = playerNode.Attributes("player")
            If (Not attribute Is Nothing) Then
                playerName = attribute.Value
                If (playerName <> "") Then
                    ' This builds the JavaScript array items, for example 'wmv','flash'.
                    If (TabpanelsJsObjects = String.Empty) Then
                        TabpanelsJsObjects = "'" + playerName + "'"
                    Else
                        TabpanelsJsObjects = TabpanelsJsObjects + ",'" + playerName + "'"
                    End If

                    buidler.Append("<div id=""" & playerName & "-panel"" ")
                    attribute = playerNode.Attributes("default")
                    Dim playerMedia As String = Nothing
                    playerMedia = playerNode.InnerXml.ToString()
                    ' A real player is shown inline and active only when the XML has exactly two
                    ' MediaPlayer nodes, typically a placeholder and one player. With any other
                    ' count, it gets a hidden panel, a tab link and a JavaScript string that
                    ' loadObject loads on click.
                    If (playerName.ToLower <> "mediaplaceholder") Then
                        If (nodeList.Count = 2) Then
                            buidler.Append(" class=""TellaraTabPanelActive"" >")
                            buidler.Append(playerMedia)
                        Else
                            buidler.Append(" class=""TellaraTabPanelNotActive"" >")
                            scriptTabs &= "<a href=""#"" class=""TellaraTabNotActive"" id=""" & playerName & """ onclick=""_tabs" & id_.ToString & ".showPanel(this);loadObject('" & playerName & "')"" ><span>" & playerName & "</span></a>"
                            ' Backslashes are escaped before quotes and line breaks. This ordering
                            ' keeps the added escapes from being doubled, and the media fits
                            ' inside a single-quoted string literal.
                            javaFuncs &= " var " & playerName & "_object = '" & playerMedia.ToString.Replace("\", "\\").Replace("'", "\'").Replace(vbCr, "\r").Replace(vbLf, "\n") & "';" & vbNewLine
                        End If
                    Else
                        ' The placeholder is the visible panel only when there are more than two
                        ' nodes, that is, when tabs exist. Its markup is always written inline.
                        If (nodeList.Count > 2) Then
                            buidler.Append(" class=""TellaraTabPanelActive"" >")
                        Else
                            buidler.Append(" class=""TellaraTabPanelNotActive"" >")
                        End If
                        buidler.Append(playerMedia)
                    End If
                    buidler.Append("</div>" & vbNewLine)
                End If
            End If
        Next
        buidler.Append("<script type=""text/javascript"" language=""Javascript"">")
        ' The variable name must match the "_tabs" + id used in each tab's onclick handler above.
        buidler.Append("var _tabs" + id_.ToString + " = new tellaraTabs([" & TabpanelsJsObjects & "]);")
        buidler.Append(javaFuncs & vbNewLine)
        buidler.Append("</script>")
        buidler.Append("<div id=""dvMediaTabs" & id_ & """>")
        buidler.Append(scriptTabs & vbNewLine)
        buidler.Append("</div>")
        buidler.Append("</div>")
        Return javaScript & buidler.ToString
    End Function


    ''' <summary>
    ''' GetMultiTemplateASPX
    ''' </summary>
    ''' <returns>TemplateData</returns>
    Public Function GetMultiTemplateASPX(ByVal contentid As Object) As Jallavik.Cms.TemplateData

        Dim content As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
        Try
            Dim coll_idtd As Collection = New Collection
            Dim coll_t As Collection = New Collection
            ' The data layer fills both collections by reference, but only coll_t is read. It
            ' needs the TemplateId and TemplateFileName keys.
            content.GetContentMultiTemplate(contentid, coll_idtd, coll_t)
            If coll_t.Count > 0 Then
                Dim tm_rtn_data As Jallavik.Cms.TemplateData = New Jallavik.Cms.TemplateData()
                tm_rtn_data.Id = CType(coll_t("TemplateId"), Long)
                tm_rtn_data.FileName = CType(coll_t("TemplateFileName"), String)

                Return tm_rtn_data
            Else
                Return Nothing
            End If
        Catch ex As Exception
            ' The original exception is replaced by one that keeps only its message, with the
            ' method name appended.
            Throw New Exception(ex.Message & "ekContent->GetMultiTemplateASPX")
        End Try
    End Function

    Public Function GetXmlConfig(ByVal content_id As Long, ByVal language_id As Integer) As Jallavik.Cms.MultiConfigData
        Try
            Dim content As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
            ' The result is whatever EkContentRW.GetXmlConfig returns for this content and
            ' language.
            Return content.GetXmlConfig(content_id, language_id)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function


    Public Sub UpdateFolderMultiConfig(ByVal folder_id As Long, _
                                            ByVal default_template_id As Long, _
                                            ByVal default_xml_id As Long, _
                                            ByVal template_list As Collection, _
                                            ByVal xml_list As Collection)
        ' Templates are updated before XML configurations, through two separate data-layer calls.
        UpdateFolderTemplateList(folder_id, default_template_id, template_list)
        UpdateFolderXmlList(folder_id, default_xml_id, xml_list)
    End Sub

    Public Sub UnAssignTemplate(ByVal folderId As Long, ByVal templateId As Long)
        Try
            Dim content As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
            ' This delegates to the data layer; exceptions go through EkException.ThrowException.
            content.UnAssignTemplate(folderId, templateId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    Public Sub UpdateFolderTemplateList(ByVal folder_id As Long, ByVal default_template_id As Long, ByVal template_list As Collection)
        Try
            Dim content As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
            content.UpdateFolderTemplateList(folder_id, default_template_id, template_list)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    Public Sub UpdateFolderXmlList(ByVal folder_id As Long, ByVal default_xml_id As Long, ByVal xml_list As Collection)
        Try
            Dim content As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
            content.UpdateFolderXmlList(folder_id, default_xml_id, xml_list)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    Public Sub UpdateBoardQuicklinks(ByVal folder_id As Long, ByVal old_template_name As String, ByVal new_template_name As String, ByVal new_template_id As Long)
        Try
            Dim content As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
            ' Both the old and new template names are passed through, together with the new
            ' template id.
            content.UpdateBoardQuicklinks(folder_id, old_template_name, new_template_name, new_template_id)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    Public Sub PurgeTemplate(ByVal template_id As Long)
        Try
            Dim content As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
            ' This delegates to the data layer; exceptions go through EkException.ThrowException.
            content.PurgeTemplate(template_id)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    Public Sub CreateMulticonfigEntry(ByVal content_id As Long, ByVal folder_id As Long, ByVal language_id As Integer, ByVal template_id As Long, ByVal xml_id As Long)
        Try
            Dim content As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
            ' All five ids are passed through to the data layer unchanged.
            content.CreateMulticonfigEntry(content_id, folder_id, language_id, template_id, xml_id)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    Public Function GetEnabledTemplatesByFolder(ByVal folder_id As Long) As Jallavik.Cms.TemplateData()
        Try
            Dim content As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
            Dim id_array() As Long = content.GetEnabledTemplatesByFolder(folder_id)
            ' A folder with no enabled templates inherits from its parent, repeating up the chain
            ' until a folder with templates or folder 0 is reached. For example, folder 42 with
            ' none and parent 7 with templates 3 and 5 returns templates 3 and 5. Folder 0 with
            ' none returns an empty array.
            If (id_array.Length = 0) And (folder_id <> 0) Then
                Return GetEnabledTemplatesByFolder(GetParentIdByFolderId(folder_id))
            Else
                Dim td_list(id_array.Length - 1) As Jallavik.Cms.TemplateData
                For idx As Integer = 0 To (id_array.Length - 1)
                    ' There is one template lookup per id, in the order the data layer returned
                    ' them.
                    td_list(idx) = GetTemplateInfoByID(id_array(idx))
                Next
                Return td_list
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        End Try
    End Function

#End Region

End Class
