Imports System.Text
Imports System.Web
Imports Jallavik.Cms.API
Imports Jallavik.Cms.API.Content
Imports Jallavik.Cms.Collab
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Framework
Imports Jallavik.Cms.Framework.Content
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Search
Imports Jallavik.Cms.Settings.Discussions
Imports Jallavik.Cms.workarea_com_controls_sitemap
Imports Jallavik.Cms.Workarea.Framework

Partial Public Class ContentAPI
    Inherits CommonApi

    ''' <summary>
    ''' Builds HTML fragments for discussion-board pages: a user's recent post history, a full
    ''' member profile with statistics and recent posts, and an array of a board's recent topics.
    ''' Both HTML builders follow the same path. They ask the EkContent reference for the user's
    ''' post count and posts on a board, which come back as a task collection indexed from 1. They
    ''' then resolve the user's name through the user layer and append nested tables to a
    ''' StringBuilder. The profile builder also reads display options from the caller's
    ''' CustomAttributeList, writes the board stylesheet back into it, and shows private fields only
    ''' when a profile-access attribute, friendship or admin status allows it.
    ''' </summary>
    Public Function GetPostHistoryString(ByVal BoardID As Long, ByVal UserID As Long, ByVal MaxNumber As Integer, ByVal URLPath As String) As String
        Dim sb As New StringBuilder
        Dim DB As New Jallavik.Cms.DiscussionBoard
        Dim boardData As DiscussionBoard
        Dim allCount As Integer = 0
        Dim users As Collection = Nothing
        Dim userObj As User.EkUser

        Dim contObj As Content.EkContent
        Dim msg As New Content.EkTasks(Me.RequestInformationRef)
        Dim displayName As String = ""
        Try
            contObj = EkContentRef
            boardData = contObj.GetNumberofPosts(UserID, BoardID, allCount)
            Try
                userObj = EkUserRef
                ' If GetActiveUserbyID throws, users stays Nothing, the name block below is
                ' skipped and displayName remains an empty string, so the heading still renders,
                ' just without a name.
                Try
                    users = userObj.GetActiveUserbyID(UserID)
                Catch ex As Exception

                End Try
                ' Name resolution order: DisplayUserName is read first, then replaced by
                ' DisplayName when that key exists and is non-blank after trimming, otherwise by
                ' FirstName, a space and LastName; for example DisplayName "  " with FirstName
                ' "Ana" and LastName "Li" yields "Ana Li".
                If users IsNot Nothing AndAlso users.Count > 0 Then
                    displayName = CType(users("DisplayUserName"), String)
                    If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(users, "DisplayName") AndAlso users("DisplayName").ToString.Trim.Length > 0 Then
                        displayName = CType(users("DisplayName"), String)
                    Else
                        displayName = CType(users("FirstName") + " " + users("LastName"), String)
                    End If
                End If
            Catch
            Finally
                ' The Finally clears the collection on every path, whether the name lookup
                ' succeeded, failed inside the inner Try, or failed while reading keys.
                users = Nothing
            End Try

            ' The EkTasks result is indexed from 1 by the loop below, and its Count is used to
            ' clamp how many posts are written.
            msg = contObj.GetPostsForUser(UserID, BoardID, MaxNumber)

            sb.Append("<table class=""content ekContent"" cellspacing=""1"" cellpadding=""0"" >" & System.Environment.NewLine)
            sb.Append("<tr class=""post""><td>" & System.Environment.NewLine)
            sb.Append("</td></tr>" & System.Environment.NewLine)


            ' MaxNumber below 1 means show every post; a positive value is clamped to the number
            ' of posts returned, so MaxNumber 10 with 4 posts loops 1 to 4 under the heading "Last
            ' 4 Posts for Ana Li". The display name is HTML-encoded before it goes into the
            ' heading.
            Dim sHead As String = ""
            'increase numbers to display
            If MaxNumber < 1 Then
                MaxNumber = msg.Count
                sHead = "All Posts for " + Jallavik.Cms.Common.EkFunctions.HtmlEncode(displayName)
            Else
                If MaxNumber > 0 Then
                    If MaxNumber > msg.Count Then MaxNumber = msg.Count
                    sHead = "Last " & MaxNumber.ToString() & " Posts for " + Jallavik.Cms.Common.EkFunctions.HtmlEncode(displayName)
                End If
            End If
            ' Opens the outer row that wraps the inner heading-and-posts table; it is closed by
            ' the matching tags after the loop.
            sb.Append("<tr class=""post""><td>" & System.Environment.NewLine)
            'title 
            sb.Append("	" & System.Environment.NewLine)
            sb.Append("		<table width=""100%"" cellspacing=""1"" cellpadding=""0"">" & System.Environment.NewLine)
            sb.Append("		<tr>" & System.Environment.NewLine)
            sb.Append("			<td class=""header2"" colspan=""2"">" & sHead & "</td>" & System.Environment.NewLine)
            sb.Append("		</tr>" & System.Environment.NewLine)
            sb.Append("	" & System.Environment.NewLine)

            ' Post rows are emitted only when both the user and the board ID are positive;
            ' otherwise the inner table is closed right after its heading row. When MaxNumber ends
            ' up 0 the loop runs zero times.
            If (UserID > 0 And BoardID > 0) Then
                'for each task 
                For x As Integer = 1 To MaxNumber
                    sb.Append("		<tr class=""postheader"">" & System.Environment.NewLine)
                    sb.Append("			<td class=""small"" align=""left"" colspan=""2"">" & System.Environment.NewLine)
                    ' Each post header pairs the localized "lbl posted" label with the post's
                    ' creation date, formatted through GetLongDatePattern for the request's
                    ' language settings.
                    sb.AppendFormat("				<b>{0}:</b> ", EkMsgRef.GetMessageForLanguage("lbl posted", Me.RequestInformationRef.ContentLanguage)).Append(Me.GetLongDatePattern(CType(msg(x), TaskData).DateCreated)).Append(System.Environment.NewLine)
                    sb.Append("			</td>" & System.Environment.NewLine)
                    sb.Append("		</tr>" & System.Environment.NewLine)
                    sb.Append("		<tr class=""post"">" & System.Environment.NewLine)
                    ' The post body is written into its own full-width row beneath the header row,
                    ' cast from the same collection entry.
                    sb.Append("			<td class=""message ekMessage"" colspan=""2"">" + CType(msg(x), Jallavik.Cms.TaskData).Description + "</td>" & System.Environment.NewLine)
                    sb.Append("		</tr>" & System.Environment.NewLine)
                Next
            End If

            ' Closing tags run in reverse order of opening: the inner table, then the outer row
            ' and cell, then the outer table.
            sb.Append("		</table>" & System.Environment.NewLine)
            sb.Append("</td></tr>" & System.Environment.NewLine)
            sb.Append("</table>" & System.Environment.NewLine)
            sb.Append("" & System.Environment.NewLine)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Builds a member profile: breadcrumb links, a header with a message button, an About table of
    ''' personal fields and custom attributes, a Statistics table, and the user's recent posts.
    ''' CustomParams is passed ByRef and is changed here: a "stylesheet" item is added when missing
    ''' and set to the board stylesheet. If the user cannot be loaded, a localized message string is
    ''' returned in place of markup.
    ''' </summary>
    Public Function GetMemberProfile(ByVal userid As Long, ByVal boardid As Long, ByVal showposts As Integer, ByVal URLpath As String, ByVal excludelist As String, ByVal urlparams As Specialized.NameValueCollection, ByRef CustomParams As CustomAttributeList) As String
        Dim sb As New StringBuilder
        Dim boardData As New DiscussionBoard
        Dim allCount As Integer = 0

        Dim userInfo As New Jallavik.Cms.UserData
        Dim userObj As New Jallavik.Cms.UserAPI
        Dim ContentObj As Content.EkContent
        ' Assigning Nothing gives the enum's zero value, which stays in effect when the user has
        ' no attribute of value type 9 or when that attribute's value is not numeric.
        Dim access As Common.EkEnumeration.ProfileAccess = Nothing
        Dim blnAccess As Boolean = False
        Dim msg As New Content.EkTasks(Me.RequestInformationRef)
        Dim excludeList_arr As New ArrayList
        Dim Theme As String = ""
        ' Both display options default to True and are changed only when the matching item exists
        ' in CustomParams.
        Dim HideUserProfile As Boolean = True
        Dim addlinktag As Boolean = True

        Try
            ContentObj = EkContentRef
            ' allCount from this call feeds the Posts statistic and the no-posts check further
            ' down; boardData is then replaced with the board record fetched by ID.
            boardData = ContentObj.GetNumberofPosts(userid, boardid, allCount)
            boardData = ContentObj.GetBoardbyID(boardid)
            ' Each option is read only if its item exists. HideUserProfile is converted with CType
            ' and addlinktag with Convert.ToBoolean, so a value such as "yes" raises a
            ' FormatException that reaches the outer Catch.
            If CustomParams.GetItemByName("theme").DoesAtrributeExist Then
                Theme = CType(CustomParams.GetItemByName("theme").Value, String)
            End If
            If CustomParams.GetItemByName("HideUserProfile").DoesAtrributeExist Then
                HideUserProfile = CType(CustomParams.GetItemByName("HideUserProfile").Value, Boolean)
            End If
            If CustomParams.GetItemByName("addlinktag").DoesAtrributeExist Then
                addlinktag = Convert.ToBoolean(CustomParams.GetItemByName("addlinktag").Value)
            End If
            ' The exclude list is split on commas and each entry lowercased. Later checks compare
            ' exact lowercased names, such as "ekfirstname" or a custom attribute name, so
            ' matching ignores case.
            Dim tempexcludeList_arr As Array = Split(excludelist, ",")
            Dim c As Integer
            For c = 0 To tempexcludeList_arr.Length - 1
                excludeList_arr.Add(tempexcludeList_arr(c).ToString.ToLower)
            Next
            Dim style As String = ""

            'include stylesheet 
            If Not (boardData Is Nothing) Then
                If addlinktag Then
                    ' The stylesheet link is formed by prefixing the board's StyleSheet value with
                    ' SitePath, and is written only when a board was found and addlinktag is True.
                    sb.Append("<link href=""" & Me.SitePath & boardData.StyleSheet & """ rel=""stylesheet"" type=""text/css"" />").Append(System.Environment.NewLine)
                End If

            End If
            ' Substituting an empty DiscussionBoard lets the later reads of StyleSheet and Name
            ' proceed when the board lookup returned Nothing.
            If boardData Is Nothing Then boardData = New DiscussionBoard
            If Not (CustomParams.GetItemByName("stylesheet").DoesAtrributeExist) Then CustomParams.Add("stylesheet")
            ' The stylesheet value is written back into the caller's CustomParams, which is ByRef,
            ' so the caller sees the board stylesheet after this returns.
            CustomParams.GetItemByName("stylesheet").Value = boardData.StyleSheet

            style = GetTheme(Theme)
            If (style.Length <= 0) Then
                Dim mypath As String
                Dim myfield As String
                If boardData.StyleSheet <> "" Then
                    Try
                        mypath = System.IO.Path.GetDirectoryName(boardData.StyleSheet)
                        If mypath.Length > 0 Then
                            mypath = mypath.Replace("\", "/")
                            mypath = mypath & "/"
                        End If
                        myfield = Me.SitePath & mypath
                    Catch ex As Exception
                        myfield = Me.AppPath & "/threadeddisc/themes/"
                    End Try
                Else
                    myfield = Me.AppPath & "/threadeddisc/themes/"
                End If
            End If
            Try
                ' The Return inside the Try exits immediately with only the localized "user does
                ' not exist" text; the stylesheet link already appended to sb is not returned.
                userInfo = userObj.UserObject(userid)
                If (userInfo Is Nothing) Then
                    Return EkMsgRef.GetMessageForLanguage("com: user does not exist", Me.RequestInformationRef.ContentLanguage)
                End If
                ' send connection and get rank
                Dim connection As UserData
                ' Rank starts as an empty array. Only when SelectUserWithRank reports a rank ID
                ' above 0 are the full rank details fetched, and the first entry is copied onto
                ' userInfo.Rank.
                Dim Rank() As UserRank = Array.CreateInstance(GetType(UserRank), 0)
                connection = ContentObj.SelectUserWithRank(userid, boardid)
                If (connection.Rank IsNot Nothing) Then
                    If (connection.Rank.ID > 0) Then
                        Rank = ContentObj.SelectUserRank(connection.Rank.ID)
                        If Rank.Length > 0 Then
                            userInfo.Rank = Rank(0)
                        End If
                    End If
                End If
                connection = Nothing
            Catch
                If userInfo Is Nothing Then userInfo = New Jallavik.Cms.UserData
            End Try
            ' The posts are fetched with the raw showposts value; its normalization into a loop
            ' count happens later, after allCount and msg.Count are known.
            msg = ContentObj.GetPostsForUser(userid, boardid, showposts)
            If Not (userInfo.AttributeList Is Nothing) Then
                ' Only the first attribute of value type 9 sets the access level: 1 and 2 are kept
                ' and any other number becomes 0. A non-numeric value ends the search and leaves
                ' access at its zero default.
                For i As Integer = 0 To userInfo.AttributeList.Length - 1
                    If userInfo.AttributeList(i).ValueType = 9 Then
                        If Common.EkFunctions.IsNumeric(userInfo.AttributeList(i).Value) = False Then
                            Exit For
                        End If
                        Select Case (CInt(userInfo.AttributeList(i).Value))
                            Case 1
                                access = 1
                            Case 2
                                access = 2
                            Case Else
                                access = 0
                        End Select
                        Exit For
                    End If
                Next
            End If

            ' no access required : show profile
            Dim myadmin As Boolean = IsAdmin()
            'Or allow
            ' 1. current user
            ' 2. friend, or
            ' 3. admin
            ' 4. private access and user is admin or current user
            If (access = CInt(Common.EkEnumeration.ProfileAccess.Everyone) OrElse _
                (access = CInt(Common.EkEnumeration.ProfileAccess.Friends) AndAlso (RequestInformationRef.UserId = userid OrElse New Jallavik.Cms.Community.FriendsAPI().IsFriendForUser(userid, RequestInformationRef.UserId) OrElse (userid > 0 AndAlso myadmin))) OrElse (access = CInt(Common.EkEnumeration.ProfileAccess.YouOnly) AndAlso (RequestInformationRef.UserId = userid OrElse (userid > 0 AndAlso myadmin)))) Then
                ' Access is granted when the level is Everyone. For Friends it also needs the
                ' viewer to be the user, a friend per FriendsAPI, or an admin viewing a positive
                ' user ID. For YouOnly it needs the viewer to be the user or such an admin. OrElse
                ' short-circuits, so FriendsAPI is queried only at the Friends level when the
                ' viewer is not the user.
                blnAccess = True
            End If
            ' Admins override HideUserProfile, but the About section still requires blnAccess, so
            ' an admin is blocked only by an access level that matches none of the three cases.
            If myadmin Then HideUserProfile = False
            sb.Append("<p class='navlinks'>").Append(System.Environment.NewLine)
            ' Both breadcrumb links are built from URLpath, which is HTML-encoded, plus
            ' geturlstring over urlparams. The board link passes an empty second array, while the
            ' profile link below passes "profile" with the user ID.
            sb.Append("   <a href=""").Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(URLpath)).Append(Me.geturlstring(New String() {CType(CustomParams.GetItemByName("DynamicGroupParam").Value, String), CType(CustomParams.GetItemByName("DynamicForumParam").Value, String), "objectid", "objecttype", "page", "u", CType(CustomParams.GetItemByName("DynamicThreadParam").Value, String)}, New String() {}, urlparams)).Append("""" & ">" + boardData.Name + "</a>").Append(System.Environment.NewLine)
            sb.Append("&#187;").Append(System.Environment.NewLine)
            sb.Append("<a href=""").Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(URLpath)).Append(Me.geturlstring(New String() {CType(CustomParams.GetItemByName("DynamicGroupParam").Value, String), "u", CType(CustomParams.GetItemByName("DynamicForumParam").Value, String), "objectid", "objecttype", "page", CType(CustomParams.GetItemByName("DynamicThreadParam").Value, String)}, New String() {"profile", userid.ToString}, urlparams)).Append("""" & ">").Append(EkMsgRef.GetMessageForLanguage("lbl profile for", Me.RequestInformationRef.ContentLanguage)).Append(" ").Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(userInfo.DisplayName)).Append("</a>").Append(System.Environment.NewLine)
            sb.Append("</p>").Append(System.Environment.NewLine)

            ' The profile tables are written when the caller is logged in (CallerId above 0) or is
            ' the same ID as the profile; otherwise the login prompt branch below renders. A
            ' caller with ID 0 viewing user ID 0 still passes through the second test.
            If ((Me.RequestInformationRef.CallerId > 0) Or (Me.RequestInformationRef.CallerId = userid)) Then
                '
                ' Member profile
                '
                'show profile
                sb.Append("<table class=""content ekContent"" cellspacing=""1"" cellpadding=""0"" >" & System.Environment.NewLine)
                sb.Append("<tr>" & System.Environment.NewLine)
                sb.Append("	<td class=""header1"" colspan=""2"">" & System.Environment.NewLine)
                sb.Append("		" & EkMsgRef.GetMessageForLanguage("lbl profile", Me.RequestInformationRef.ContentLanguage) + ": <span>" + Jallavik.Cms.Common.EkFunctions.HtmlEncode(userInfo.DisplayName) + "</span> " & System.Environment.NewLine)
                sb.Append("	</td>" & System.Environment.NewLine)
                sb.Append("</tr>" & System.Environment.NewLine)
                sb.Append("<tr class=""post""><td colspan=""2"">" & System.Environment.NewLine)

                ' The private-message button appears only for a positive user ID, and its link
                ' carries "pmessage" with that ID through geturlstring.
                If userid > 0 Then
                    sb.Append("<div class=""ekForumButtonWrapperLeft"">").Append(System.Environment.NewLine)
                    sb.Append("<a class=""ekForumButton ekForumButtonMessage"" title=""" + EkMsgRef.GetMessageForLanguage("btn forum message", Me.RequestInformationRef.ContentLanguage) + """ href=""").Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(URLpath)).Append(Me.geturlstring(New String() {CType(CustomParams.GetItemByName("DynamicGroupParam").Value, String), "u", CType(CustomParams.GetItemByName("DynamicForumParam").Value, String), "objectid", "objecttype", "page", CType(CustomParams.GetItemByName("DynamicThreadParam").Value, String)}, New String() {"pmessage", userid.ToString}, urlparams)).Append("""" & ">" + EkMsgRef.GetMessageForLanguage("btn forum message caption", Me.RequestInformationRef.ContentLanguage) + "</a>").Append(System.Environment.NewLine)
                    sb.Append("</div>").Append(System.Environment.NewLine)
                End If
                sb.Append("</td></tr>" & System.Environment.NewLine)
                ' show signature and statistics 
                sb.Append("<tr class=""post"">" & System.Environment.NewLine)
                ' The About column is written only with access granted and the profile not hidden.
                ' Otherwise the Statistics cell spans both columns, so the two-column row keeps
                ' its width either way.
                If (blnAccess = True AndAlso HideUserProfile = False) Then

                    '
                    ' About user
                    '
                    ' show signature  
                    sb.Append("	<td width=""50%"" valign=""top"">" & System.Environment.NewLine)
                    sb.Append("			<table align=""center"" width=""100%"" cellspacing=""1"" cellpadding=""0"">" & System.Environment.NewLine)
                    sb.Append("				<tr>" & System.Environment.NewLine)
                    sb.Append("					<td class=""header2"" colspan=""3"">" + EkMsgRef.GetMessageForLanguage("lbl about", Me.RequestInformationRef.ContentLanguage) & "</td>" & System.Environment.NewLine)
                    sb.Append("				</tr>" & System.Environment.NewLine)

                    '
                    ' user id
                    ' 
                    sb.Append("				<tr>" & System.Environment.NewLine)
                    sb.Append("					<td class=""postheader ekPostHeaderMemberProfile"" nowrap>" & EkMsgRef.GetMessageForLanguage("generic id", Me.RequestInformationRef.ContentLanguage) & ":</td>" & System.Environment.NewLine)
                    sb.Append("					<td class=""post"">&nbsp;</td>" & System.Environment.NewLine)
                    ' The numeric user ID is always shown inside the About table; unlike the name
                    ' and email fields, it cannot be excluded through the exclude list.
                    sb.Append("					<td class=""post""><span>" + userInfo.Id.ToString() + "</span></td>" & System.Environment.NewLine)
                    sb.Append("				</tr>" & System.Environment.NewLine)
                    ' did the user say he doesn't want to share their info?
                    If Not (excludeList_arr.Contains("ekfirstname")) Then
                        '   Display First Name
                        sb.Append("				<tr>" & System.Environment.NewLine)
                        sb.Append("					<td class=""postheader ekPostHeaderMemberProfile"" nowrap>" & EkMsgRef.GetMessageForLanguage("generic first msg", Me.RequestInformationRef.ContentLanguage) & ":</td>" & System.Environment.NewLine)
                        sb.Append("					<td class=""post"">&nbsp;</td>" & System.Environment.NewLine)
                        sb.Append("					<td class=""post""><span>" + Jallavik.Cms.Common.EkFunctions.HtmlEncode(userInfo.FirstName) + "</span></td>" & System.Environment.NewLine)
                        sb.Append("				</tr>" & System.Environment.NewLine)
                    End If
                    ' did the user say he doesn't want to share their info?
                    If Not (excludeList_arr.Contains("eklastname")) Then
                        '   Display Last Name
                        sb.Append("				<tr>" & System.Environment.NewLine)
                        sb.Append("					<td class=""postheader ekPostHeaderMemberProfile"" nowrap>" & EkMsgRef.GetMessageForLanguage("generic last msg", Me.RequestInformationRef.ContentLanguage) & ":</td>" & System.Environment.NewLine)
                        sb.Append("					<td class=""post"">&nbsp;</td>" & System.Environment.NewLine)
                        sb.Append("					<td class=""post""><span>" + Jallavik.Cms.Common.EkFunctions.HtmlEncode(userInfo.LastName) + "</span></td>" & System.Environment.NewLine)
                        sb.Append("				</tr>" & System.Environment.NewLine)
                    End If
                    ' did the user say he doesn't want to share their info?
                    If Not (excludeList_arr.Contains("ekemail")) Then
                        '   Display Email
                        sb.Append("				<tr>" & System.Environment.NewLine)
                        sb.Append("					<td class=""postheader ekPostHeaderMemberProfile"" nowrap>" & EkMsgRef.GetMessageForLanguage("generic email", Me.RequestInformationRef.ContentLanguage) & ":</td>" & System.Environment.NewLine)
                        sb.Append("					<td class=""post"">&nbsp;</td>" & System.Environment.NewLine)
                        sb.Append("					<td class=""post""><span>" + Jallavik.Cms.Common.EkFunctions.HtmlEncode(userInfo.Email) + "</span></td>" & System.Environment.NewLine)
                        sb.Append("				</tr>" & System.Environment.NewLine)
                    End If
                    ' write custom attributes to profile
                    If Not (userInfo.AttributeList Is Nothing) Then
                        Dim ia As Jallavik.Cms.CustomAttribute
                        ' Value types 5 and 9 are skipped; type 9 is the access setting already
                        ' read above, so it never appears as a profile field.
                        For Each ia In userInfo.AttributeList
                            Select Case ia.ValueType
                                Case 5, 9
                                    Continue For
                            End Select
                            ' An attribute is listed when its language equals the content
                            ' language, or the content language is 0, and its lowercased name is
                            ' not excluded; with content language 1033, an attribute tagged 1036
                            ' is omitted. Name and value are both HTML-encoded.
                            If (ia.Language = Me.ContentLanguage Or Me.ContentLanguage = 0) And Not excludeList_arr.Contains(ia.Name.ToLower) Then
                                sb.Append("				<tr>" & System.Environment.NewLine)
                                sb.Append("					<td class=""postheader ekPostHeaderMemberProfile"" nowrap>" & Jallavik.Cms.Common.EkFunctions.HtmlEncode(ia.Name) & ":</td>" & System.Environment.NewLine)
                                sb.Append("					<td class=""post"">&nbsp;</td>" & System.Environment.NewLine)
                                sb.Append("					<td class=""post""><span>" & Jallavik.Cms.Common.EkFunctions.HtmlEncode(ia.Value.ToString()) & "</span></td>" & System.Environment.NewLine)
                                sb.Append("				</tr>" & System.Environment.NewLine)
                            End If
                        Next
                    End If
                    sb.Append("			</table>" & System.Environment.NewLine)
                    sb.Append("	</td>" & System.Environment.NewLine)
                    ' Closes the About cell and opens the right-hand half-width cell that holds
                    ' the Statistics table below.
                    sb.Append("	<td width=""50%"" valign=""top"">" & System.Environment.NewLine)
                Else
                    sb.Append("	<td colspan=""2"" valign=""top"">" & System.Environment.NewLine)
                End If
                ' write statistics 
                sb.Append("			<table align=""center"" width=""100%"" cellspacing=""1"" cellpadding=""0"">" & System.Environment.NewLine)
                sb.Append("				<tr>" & System.Environment.NewLine)
                sb.Append("					<td class=""header2"" colspan=""3"">" & EkMsgRef.GetMessageForLanguage("lbl statistics", Me.RequestInformationRef.ContentLanguage) & "</td>" & System.Environment.NewLine)
                sb.Append("				</tr>" & System.Environment.NewLine)
                sb.Append("				<tr>" & System.Environment.NewLine)
                sb.Append("					<td class=""postheader ekPostHeaderMemberProfile"" nowrap>" & EkMsgRef.GetMessageForLanguage("lbl joined", Me.RequestInformationRef.ContentLanguage) & ":</td>" & System.Environment.NewLine)
                sb.Append("					<td class=""post"">&nbsp;</td>" & System.Environment.NewLine)
                ' Join date and last visit are concatenated directly from the user record, so
                ' their text form comes from UserData rather than GetLongDatePattern.
                sb.Append("					<td class=""post""><span>" + userInfo.DateCreated + "</span></td>" & System.Environment.NewLine)
                sb.Append("				</tr>" & System.Environment.NewLine)
                sb.Append("				<tr>" & System.Environment.NewLine)
                sb.Append("					<td class=""postheader ekPostHeaderMemberProfile"" nowrap>" & EkMsgRef.GetMessageForLanguage("lbl last visit", Me.RequestInformationRef.ContentLanguage) & ":</td>" & System.Environment.NewLine)
                sb.Append("					<td class=""post"">&nbsp;</td>" & System.Environment.NewLine)
                sb.Append("					<td class=""post""><span>" + userInfo.LastLoginDate + "</span></td>" & System.Environment.NewLine)
                sb.Append("				</tr>" & System.Environment.NewLine)
                sb.Append("				<tr>" & System.Environment.NewLine)
                sb.Append("					<td class=""postheader ekPostHeaderMemberProfile"" nowrap>" & EkMsgRef.GetMessageForLanguage("lbl posts", Me.RequestInformationRef.ContentLanguage) & ":</td>" & System.Environment.NewLine)
                sb.Append("					<td class=""post"">&nbsp;</td>" & System.Environment.NewLine)
                ' The post total is allCount from GetNumberofPosts, not the number of posts
                ' fetched into msg, so it can exceed the number of posts listed below.
                sb.Append("					<td class=""post"">" + allCount.ToString + "</td>" & System.Environment.NewLine)
                sb.Append("				</tr>" & System.Environment.NewLine)

                ' The rank row appears only when a rank was attached during the lookup above and
                ' its name is non-empty.
                If Not (userInfo.Rank Is Nothing) AndAlso userInfo.Rank.Name <> "" Then
                    sb.Append("				<tr>" & System.Environment.NewLine)
                    sb.Append("					<td class=""postheader ekPostHeaderMemberProfile"" nowrap>" & EkMsgRef.GetMessageForLanguage("lbl user rank short", Me.RequestInformationRef.ContentLanguage) & ":</td>" & System.Environment.NewLine)
                    sb.Append("					<td class=""post"">&nbsp;</td>" & System.Environment.NewLine)
                    sb.Append("					<td class=""post"">" + userInfo.Rank.Name + "</td>" & System.Environment.NewLine)
                    sb.Append("				</tr>" & System.Environment.NewLine)
                End If
                sb.Append("			</table>" & System.Environment.NewLine)
                sb.Append("	</td>" & System.Environment.NewLine)
                sb.Append("</tr>" & System.Environment.NewLine)
                '
                ' title
                '

                Dim sHead As String = ""
                'increase numbers to display
                If allCount = 0 Then
                    showposts = 0
                    sHead = EkMsgRef.GetMessageForLanguage("lbl no posts", Me.RequestInformationRef.ContentLanguage)
                Else
                    If showposts < 0 Then
                        showposts = 10
                        If showposts > msg.Count Then showposts = msg.Count
                        sHead = "Last " + showposts.ToString & " Posts"
                    Else
                        If showposts = 0 Then
                            showposts = msg.Count
                            sHead = "All Posts"
                        Else
                            If showposts > 0 Then
                                If showposts > msg.Count Then showposts = msg.Count
                                sHead = "Last " + showposts.ToString & " Posts"
                            End If
                        End If
                    End If
                End If
                sb.Append("<tr class=""post""><td colspan=""2"">" & System.Environment.NewLine)
                'title 
                sb.Append("	" & System.Environment.NewLine)
                sb.Append("		<table width=""100%"" cellspacing=""1"" cellpadding=""0"">" & System.Environment.NewLine)
                sb.Append("		<tr>" & System.Environment.NewLine)
                sb.Append("			<td class=""header2"" colspan=""2"">" & sHead & "</td>" & System.Environment.NewLine)
                sb.Append("		</tr>" & System.Environment.NewLine)
                sb.Append("	" & System.Environment.NewLine)
                'for each task 
                For x As Integer = 1 To showposts
                    sb.Append("		<tr class=""postheader"">" & System.Environment.NewLine)
                    sb.Append("			<td class=""small"" align=""left"" colspan=""2"">" & System.Environment.NewLine)
                    ' Each topic link passes three values in geturlstring's second array ("posts",
                    ' the content ID and the task ID), and the topic title is HTML-encoded as the
                    ' link text.
                    sb.Append("				<b>").Append(EkMsgRef.GetMessageForLanguage("topic text", Me.RequestInformationRef.ContentLanguage)).Append(":</b> <a href=""").Append(Jallavik.Cms.Common.EkFunctions.HtmlEncode(URLpath)).Append(Me.geturlstring(New String() {CType(CustomParams.GetItemByName("DynamicGroupParam").Value, String), CType(CustomParams.GetItemByName("DynamicThreadParam").Value, String), "m", CType(CustomParams.GetItemByName("DynamicForumParam").Value, String), "objectid", "objecttype", "page", "folder"}, New String() {"posts", CType(msg(x), Jallavik.Cms.TaskData).ContentID.ToString, CType(msg(x), Jallavik.Cms.TaskData).TaskID.ToString}, urlparams)).Append("""" & ">" + Jallavik.Cms.Common.EkFunctions.HtmlEncode(CType(msg(x), Jallavik.Cms.TaskData).ContentTitle) + "</a><br/>" & System.Environment.NewLine)
                    sb.Append("				<b>").Append(EkMsgRef.GetMessageForLanguage("lbl posted", Me.RequestInformationRef.ContentLanguage)).Append(":</b> ").Append(Me.GetLongDatePattern(CType(msg(x), TaskData).DateCreated)).Append(System.Environment.NewLine)
                    sb.Append("			</td>" & System.Environment.NewLine)
                    sb.Append("		</tr>" & System.Environment.NewLine)
                    sb.Append("		<tr class=""post"">" & System.Environment.NewLine)
                    sb.Append("			<td class=""message ekMessage"" colspan=""2"">" + CType(msg(x), Jallavik.Cms.TaskData).Description + "</td>" & System.Environment.NewLine)
                    sb.Append("		</tr>" & System.Environment.NewLine)
                Next
                sb.Append("		</table>" & System.Environment.NewLine)
                sb.Append("</td></tr>" & System.Environment.NewLine)
                sb.Append("</table>" & System.Environment.NewLine)
            Else
                ' This branch replaces the whole profile with a framed table holding only the
                ' localized "lbl login profile" prompt.
                sb.Append("<table cellspacing=""1"" cellpadding=""0"" class=""content ekContent"">" & System.Environment.NewLine)
                sb.Append("<tbody>" & System.Environment.NewLine)
                sb.Append("<tr>" & System.Environment.NewLine)
                sb.Append("<td class=""header1"" colspan=""2"">&nbsp;</td>" & System.Environment.NewLine)
                sb.Append("</tr>" & System.Environment.NewLine)
                sb.Append("<tr>" & System.Environment.NewLine)
                sb.Append("<td class=""post ekPostProfile"">&nbsp;</td><td class=""post ekPostProfile"">" & System.Environment.NewLine)
                sb.Append(EkMsgRef.GetMessageForLanguage("lbl login profile", Me.RequestInformationRef.ContentLanguage) & "<br /><br />" & System.Environment.NewLine)
                sb.Append("</td>" & System.Environment.NewLine)
                sb.Append("</tr>" & System.Environment.NewLine)
                sb.Append("<tr>" & System.Environment.NewLine)
                sb.Append("<td class=""footer1"" colspan=""2"">&nbsp;</td>" & System.Environment.NewLine)
                sb.Append("</tr>" & System.Environment.NewLine)
                sb.Append("</tbody></table>" & System.Environment.NewLine)
            End If
            sb.Append("" & System.Environment.NewLine)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (sb.ToString)
    End Function

    Public Function GetRecentTopics(ByVal boardID As Long, ByVal MaxNumber As Integer) As Jallavik.Cms.DiscussionTopic()
        ' The array starts with one element that holds Nothing, and is replaced by whatever
        ' EkContentRef.GetRecentTopics returns for the board and count.
        Dim tops() As Jallavik.Cms.DiscussionTopic = New Jallavik.Cms.DiscussionTopic(0) {}
        Try
            tops = Me.EkContentRef.GetRecentTopics(boardID, MaxNumber)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return tops
    End Function

End Class
