Imports Jallavik.Cms.BusinessObjects
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Content
Imports System.Text

Partial Public Class ContentAPI
    Inherits CommonApi

#Region "Taxonomy"

    ''' <summary>
    ''' Creates a new folder taxonomy under FolderID, but only when the parent folder's path starts
    ''' with a backslash followed by the current user's id. It returns the id that CreateTaxonomy
    ''' gives back. It returns 0 when FolderID is not positive, when the path check fails, or when
    ''' any exception is thrown, because the empty Catch swallows the error and leaves retval at 0.
    ''' </summary>
    Public Function AddPersonalDirectoryFolder(ByVal FolderID As Long, ByVal Name As String, ByVal Desc As String) As Long
        Dim retval As Long = 0
        Dim tData As New TaxonomyData

        Try
            ' The request loads only the parent folder's own record (page 1, no items, language
            ' 0), which is enough to read its TaxonomyPath for the ownership check.
            Dim tRequest As New TaxonomyRequest()
            tRequest.CurrentPage = 1
            tRequest.IncludeItems = False
            tRequest.TaxonomyId = FolderID
            tRequest.TaxonomyType = Jallavik.Cms.Common.EkEnumeration.TaxonomyType.Folder

            tRequest.TaxonomyLanguage = 0
            If FolderID > 0 Then

                ' The load goes through a new ContentAPI instance, while the path is compared
                ' against this instance's UserId.
                Dim tBaseData As TaxonomyBaseData = New ContentAPI().LoadTaxonomy(tRequest)
                ' An IndexOf result of 0 means the path begins with "\" plus the user id. For user
                ' 42, a path of "\42\Photos" passes, while "\Shared\42" gives IndexOf 7 and is
                ' rejected.
                If tBaseData.TaxonomyPath.IndexOf("\" + UserId.ToString()) = 0 Then

                    ' The new folder is attached under FolderID through TaxonomyParentId, uses
                    ' language 0, and inherits its template (TemplateId 0 with TemplateInherited
                    ' True).
                    Dim tmpData As New TaxonomyData
                    tmpData.TaxonomyDescription = Desc
                    tmpData.TaxonomyName = Name
                    tmpData.TaxonomyLanguage = 0
                    tmpData.TaxonomyParentId = FolderID
                    tmpData.TemplateInherited = True
                    tmpData.TemplateId = 0
                    tmpData.TaxonomyType = Jallavik.Cms.Common.EkEnumeration.TaxonomyType.Folder
                    retval = CreateTaxonomy(tmpData)
                End If
            End If
        Catch ex As Exception

        End Try
        Return (retval)
    End Function

    ''' <summary>
    ''' Updates the name and description of the existing folder FolderID, using the same ownership
    ''' test as AddPersonalDirectoryFolder. It returns 1 once UpdateTaxonomy returns without
    ''' throwing, and 0 in every other case.
    ''' </summary>
    Public Function EditPersonalDirectoryFolder(ByVal FolderID As Long, ByVal Name As String, ByVal Desc As String) As Long
        Dim retval As Long = 0
        Dim tData As New TaxonomyData
        Try
            Dim tRequest As New TaxonomyRequest()
            tRequest.CurrentPage = 1
            tRequest.IncludeItems = False
            tRequest.TaxonomyId = FolderID
            tRequest.TaxonomyType = Jallavik.Cms.Common.EkEnumeration.TaxonomyType.Folder

            tRequest.TaxonomyLanguage = 0
            ' A FolderID of 0 or less skips both the load and the update, so the method returns 0.
            If FolderID > 0 Then

                Dim tBaseData As TaxonomyBaseData = New ContentAPI().LoadTaxonomy(tRequest)
                If tBaseData.TaxonomyPath.IndexOf("\" + UserId.ToString()) = 0 Then

                    ' Here TaxonomyId names the folder being updated, and TaxonomyParentId is set
                    ' to 0. How UpdateTaxonomy treats that parent value is decided inside
                    ' UpdateTaxonomy.
                    Dim tmpData As New TaxonomyData
                    tmpData.TaxonomyDescription = Desc
                    tmpData.TaxonomyName = Name
                    tmpData.TaxonomyLanguage = 0
                    tmpData.TaxonomyParentId = 0
                    tmpData.TaxonomyId = FolderID
                    tmpData.TemplateInherited = True
                    tmpData.TemplateId = 0
                    tmpData.TaxonomyType = Jallavik.Cms.Common.EkEnumeration.TaxonomyType.Folder
                    UpdateTaxonomy(tmpData)
                    retval = 1
                End If
            End If
        Catch ex As Exception
            ' A failed load, a failed ownership check and a failed update all return 0, so the
            ' caller cannot tell "not your folder" apart from an error.
            retval = 0
        End Try
        Return (retval)
    End Function

#End Region

#Region "Blogs"

    ''' <summary>
    ''' Returns the blog id linked to the given user through EkContentRef. Inside this method, the
    ''' parameter UserId hides the class's UserId property.
    ''' </summary>
    Public Function GetUserBlog(ByVal UserId As Long) As Long
        Dim retval As Long
        Try
            retval = EkContentRef.GetUserBlog(UserId)
        Catch ex As Exception
            ' The exception is passed to EkException.ThrowException. The value -1 is returned only
            ' if that call returns instead of throwing.
            EkException.ThrowException(ex)
            retval = -1
        End Try
        Return retval
    End Function

    ''' <summary>
    ''' Reverse lookup that returns the id of the user who owns a blog. If ThrowException returns
    ''' after an error, retval keeps its default of 0.
    ''' </summary>
    Public Function GetUserForBlog(ByVal blogId As Long) As Long
        Dim retval As Long
        Try
            retval = EkContentRef.GetUserForBlog(blogId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return retval
    End Function

    ''' <summary>
    ''' A blog counts as a user blog when its owner id is positive, so an owner of 0 (including the
    ''' fallback after a handled error) gives False.
    ''' </summary>
    Public Function IsUserBlog(ByVal BlogId As Long) As Boolean
        Return GetUserForBlog(BlogId) > 0
    End Function

#End Region

#Region "Auto Summary"

    ''' <summary>
    ''' Shared pass-through to EkFunctions, so callers can ask about auto summary without a
    ''' ContentAPI instance.
    ''' </summary>
    Public Shared Function IsContentAutoSummaryEnabled() As Boolean
        Return Jallavik.Cms.Common.EkFunctions.IsContentAutoSummaryEnabled()
    End Function

    ''' <summary>
    ''' Shared pass-through that hands the HTML to EkFunctions.AutoSummary and returns its result
    ''' unchanged.
    ''' </summary>
    Public Shared Function AutoSummary(ByVal sHTML As String) As String
        Return Jallavik.Cms.Common.EkFunctions.AutoSummary(sHTML)
    End Function

#End Region

#Region "Private Messages"

    ''' <summary>
    ''' Returns the value of a named custom attribute as a string, or defaultValue when the
    ''' attribute is absent. CustomParams is passed ByRef but is only read here.
    ''' </summary>
    Protected Function GetCustomParamValue(ByVal keyName As String, ByVal defaultValue As String, ByRef CustomParams As CustomAttributeList) As String
        Dim retval As String
        If CustomParams.GetItemByName(keyName).DoesAtrributeExist Then
            retval = CustomParams.GetItemByName(keyName).Value.ToString()
        Else
            retval = defaultValue
        End If
        Return retval
    End Function

    ''' <summary>
    ''' Wraps nodeValue in an opening and closing tag exactly as given, with no escaping. Any caller
    ''' whose value may contain markup must encode it first, as the externalQuerystringValues call
    ''' does.
    ''' </summary>
    Protected Function MakeXmlNode(ByVal nodeName As String, ByVal nodeValue As String) As String
        Return "<" & nodeName & ">" & nodeValue & "</" & nodeName & ">"
    End Function

    ''' <summary>
    ''' Builds messaging XML and optionally transforms it. A ShowMode of "pmessage" (any case)
    ''' produces the private-message compose and send XML. Every other mode goes to
    ''' GetMessagingMessages.
    ''' </summary>
    Public Function GetMessagingString(ByVal scUniqueID As String, ByVal ShowMode As String, ByVal urlpath As String, ByVal urlparams As System.Collections.Specialized.NameValueCollection, ByRef CustomParams As CustomAttributeList) As String
        Dim stBuff As New StringBuilder
        Dim returnvalue As String = ""
        Select Case ShowMode.ToLower
            Case "pmessage" 'simple
                stBuff.Append(GetMessagingPMessages(scUniqueID, ShowMode, urlpath, urlparams, CustomParams))
            Case Else 'messages"
                stBuff.Append(GetMessagingMessages(scUniqueID, ShowMode, urlpath, urlparams, CustomParams))
        End Select

        ' When an "xslt" attribute is present, the built XML is transformed with that stylesheet.
        ' The stylesheet path actually used is then written back to the "xsl" attribute for the
        ' caller. Without "xslt", the raw XML is returned.
        If CustomParams.GetItemByName("xslt").DoesAtrributeExist Then
            Dim xsltpath As String = CType(CustomParams.GetItemByName("xslt").Value, String)
            ' The name "basic messaging" (any case) is replaced by the path that MessagingXSLT
            ' returns for the current user and control before the transformation runs.
            If (xsltpath.ToLower = "basic messaging") Then
                xsltpath = MessagingXSLT(UserId, scUniqueID, xsltpath, urlpath)
            End If
            returnvalue = TransformXsltPackage(stBuff.ToString, xsltpath, False)
            ' The "xsl" entry is added first when it is missing, because the next line reaches it
            ' through GetItemByName. The same add-then-set pattern is used later for "displaymode"
            ' and "xml".
            If Not CustomParams.GetItemByName("xsl").DoesAtrributeExist Then
                CustomParams.Add("xsl")
            End If
            CustomParams.GetItemByName("xsl").Value = xsltpath

        Else
            returnvalue = stBuff.ToString
        End If
        Return returnvalue
    End Function
    ''' <summary>
    ''' Joins newText after originalText with a comma and a space, or returns newText alone when
    ''' originalText is empty. For example, ("Ann", "Bob") gives "Ann, Bob" and ("", "Bob") gives
    ''' "Bob".
    ''' </summary>
    Private Function AppendDelimitedText(ByVal originalText As String, ByVal newText As String, Optional ByVal delimiter As String = ", ") As String
        If (originalText.Length > 0) Then
            Return originalText & ", " & newText
        Else
            Return newText
        End If
    End Function

    ''' <summary>
    ''' Builds the &lt;result&gt; XML for private messaging from CustomParams. When "postback" is
    ''' set it sends the message and reports the outcome. Otherwise it produces the compose form,
    ''' prefilled for a new message, reply, reply-all or forward. The finished XML is both returned
    ''' and stored in the "xml" custom attribute.
    ''' </summary>
    Public Function GetMessagingPMessages(ByVal scUniqueID As String, ByVal ShowMode As String, ByVal urlpath As String, ByVal urlparams As System.Collections.Specialized.NameValueCollection, ByRef CustomParams As CustomAttributeList) As String
        Dim result As String
        Dim sbData As New System.Text.StringBuilder
        Dim inFriendsOnly As Boolean = False
        Dim quotedtext As String = ""
        Try
            ' The root element is opened first. On error the Catch clears the builder, so the
            ' Finally block yields "" if ThrowException returns.
            sbData.Append("<result>").Append(Environment.NewLine)
            ' get request info
            Dim contentObj As EkContent = EkContentRef
            Dim tData As New PermissionData
            Dim sitePathValue As String = SitePath
            Dim appPathValue As String = AppPath

            Dim fromuserid As Long = 0
            Dim arrTo() As String = {"0"}
            Dim messageID As Long = 0
            Dim isPostback As Boolean = False
            Dim subject As String = ""
            Dim message As String = ""

            Dim pmanager As New PrivateMessage(Me.RequestInformationRef)
            Dim recipienttype As String = "friendsonly"
            Dim recipients As String = ""
            Dim grouplist As String = ""
            Dim enable_pre_search As String = "false"
            Dim replyAll As Boolean = False

            Dim fromname As String = ""
            Dim fromuseridString As String = ""

            ' Tells the XSLT which query-string parameter names to use when building links. Each
            ' name falls back to a short default ("pm", "u", "g", "folder", "forward", "umid")
            ' when its attribute is not set.
            sbData.Append(MakeXmlNode("dynamicMessageIDParameter", GetCustomParamValue("DynamicMessageIDParameter", "pm", CustomParams))).Append(Environment.NewLine)
            sbData.Append(MakeXmlNode("dynamicUserIdParameter", GetCustomParamValue("DynamicUserIdParameter", "u", CustomParams))).Append(Environment.NewLine)
            sbData.Append(MakeXmlNode("dynamicModeParameter", GetCustomParamValue("DynamicModeParameter", "g", CustomParams))).Append(Environment.NewLine)
            sbData.Append(MakeXmlNode("dynamicFolderIdParameter", GetCustomParamValue("DynamicFolderIdParameter", "folder", CustomParams))).Append(Environment.NewLine)
            sbData.Append(MakeXmlNode("dynamicForwardParameter", GetCustomParamValue("DynamicForwardParameter", "forward", CustomParams))).Append(Environment.NewLine)
            sbData.Append(MakeXmlNode("dynamicUserMessageIDParameter", GetCustomParamValue("DynamicUserMessageIDParameter", "umid", CustomParams))).Append(Environment.NewLine)
            ' IIf evaluates both branches, so GetCustomParamValue runs either way. The value is
            ' HTML-encoded before being placed in the node.
            sbData.Append(MakeXmlNode("externalQuerystringValues", EkFunctions.HtmlEncode(CType(IIf(CustomParams.GetItemByName("ExternalQuerystringValues").DoesAtrributeExist, GetCustomParamValue("ExternalQuerystringValues", "", CustomParams), ""), String)))).Append(Environment.NewLine)
            If CustomParams.GetItemByName("replyall").DoesAtrributeExist Then
                replyAll = CType(CustomParams.GetItemByName("replyall").Value, Boolean)
            End If
            ' "userid" may hold comma-separated ids. Spaces are removed first, and the split
            ' happens only when EkFunctions.IsNumeric accepts the whole string. The first id
            ' becomes fromuserid, which later seeds the "to" lookup in the compose view.
            If CustomParams.GetItemByName("userid").DoesAtrributeExist Then
                Dim recip As String = CustomParams.GetItemByName("userid").Value.ToString
                recip = Replace(recip.Trim, " ", "")
                If EkFunctions.IsNumeric(recip) Then
                    arrTo = recip.Split(CChar(","))
                    fromuserid = CType(arrTo(0).Trim(), Long)
                End If
            End If
            ' For a group message, arrTo is replaced by every group member except the caller. This
            ' happens only when the caller belongs to the group. Otherwise arrTo keeps the
            ' "userid" list or its initial {"0"}.
            If CustomParams.GetItemByName("groupid").DoesAtrributeExist Then
                ' Check that caller belongs to group && caller is not receiving own message
                Dim communityGroupApi As New Jallavik.Cms.Community.CommunityGroupAPI
                Dim members() As DirectoryUserData
                Dim arrRecipients As List(Of String) = New List(Of String)

                If communityGroupApi.IsUserInCommunityGroup(CType(CustomParams.GetItemByName("groupid").Value, Long), Me.UserId) Then
                    members = communityGroupApi.GetCommunityGroupUsers(CType(CustomParams.GetItemByName("groupid").Value, Long))

                    ' For example, members 5, 9 and 12 with caller 9 give arrTo {"5", "12"}.
                    For i As Integer = 0 To members.Length - 1
                        If members(i).Id <> Me.UserId Then
                            arrRecipients.Add(CStr(members(i).Id))
                        End If
                    Next

                    arrTo = arrRecipients.ToArray()
                End If
            End If
            If CustomParams.GetItemByName("grouplist").DoesAtrributeExist Then
                grouplist = CustomParams.GetItemByName("grouplist").Value.ToString
            End If
            If CustomParams.GetItemByName("recipientlist").DoesAtrributeExist Then
                recipients = CustomParams.GetItemByName("recipientlist").Value.ToString
            End If
            ' The postback flag switches the method to the send branch below. An empty subject is
            ' replaced by "(no subject)", and the message text is read from the "message"
            ' attribute.
            If CustomParams.GetItemByName("postback").DoesAtrributeExist Then
                isPostback = CType(CustomParams.GetItemByName("postback").Value, Boolean)
                If CustomParams.GetItemByName("subject").Value = "" Then
                    subject = "(no subject)"
                Else
                    subject = CType(CustomParams.GetItemByName("subject").Value, String)
                End If
                message = CType(CustomParams.GetItemByName("message").Value, String)
            End If
            If CustomParams.GetItemByName("messageid").DoesAtrributeExist Then
                messageID = CType(CustomParams.GetItemByName("messageid").Value, Long)
            End If
            If CustomParams.GetItemByName("recipients").DoesAtrributeExist Then
                recipienttype = CType(CustomParams.GetItemByName("recipients").Value, String)
            End If
            If CustomParams.GetItemByName("enable_pre_search").DoesAtrributeExist Then
                enable_pre_search = CType(CustomParams.GetItemByName("enable_pre_search").Value, String)
            End If

            ' for private messages do they have to be logged in? - yes
            If Me.UserId > 0 Then
                If Me.UserId > 0 Or inFriendsOnly Or messageID > 0 Then
                    Dim MToUser As UserData = Nothing
                    If isPostback Then 'save message
                        Dim MToUsers() As UserData
                        Dim errmessage As String = ""
                        ' Builds one UserData per entry in arrTo with only Id set, parsing each
                        ' entry with CType. A non-numeric entry throws and ends in the outer
                        ' Catch. If arrTo still holds {"0"}, a single recipient with id 0 is
                        ' passed to Send.
                        MToUsers = New UserData(arrTo.Length - 1) {}
                        Dim idx As Long = 0
                        For idx = 0 To arrTo.Length - 1
                            MToUsers(CType(idx, Integer)) = New UserData
                            MToUsers(CType(idx, Integer)).Id = CType(arrTo(CType(idx, Integer)).Trim, Long)
                        Next
                        pmanager.FromUserID = Me.UserId
                        pmanager.Subject = subject
                        pmanager.Message = message
                        If Not CustomParams.GetItemByName("displaymode").DoesAtrributeExist Then
                            CustomParams.Add("displaymode")
                        End If

                        Dim bMessageSent As Boolean = False

                        ' The outcome of Send sets both the XML and the "displaymode" attribute,
                        ' to "sentmessage" or "error". On failure, the exception text becomes the
                        ' <message> content.
                        Try
                            pmanager.Send(MToUsers)
                            bMessageSent = True
                            CustomParams.GetItemByName("displaymode").Value = "sentmessage"
                        Catch ex As Exception
                            errmessage = ex.Message
                            CustomParams.GetItemByName("displaymode").Value = "error"
                        End Try
                        If bMessageSent Then 'save sucess 
                            sbData.Append(" <displaymode>sentmessage</displaymode>").Append(Environment.NewLine)
                            sbData.Append(" <status>1</status>").Append(Environment.NewLine)

                            ' On success errmessage is still "", so this writes an empty <message>
                            ' element.
                            sbData.Append(" <message>").Append(EkFunctions.HtmlEncode(errmessage)).Append("</message>").Append(Environment.NewLine)

                            Dim redirectUrl As String = urlpath & geturlstring(New String() {CType(CustomParams.GetItemByName("DynamicGroupParam").Value, String), "folder", "u", "page", CType(CustomParams.GetItemByName("DynamicForumParam").Value, String), "objectid", "objecttype", "page", "pm"}, New String() {CType(IIf(Not inFriendsOnly, "messages", ""), String)}, urlparams)

                        Else
                            sbData.Append(" <displaymode>error</displaymode>").Append(Environment.NewLine)
                            sbData.Append(" <status>1</status>").Append(Environment.NewLine)
                            sbData.Append(" <message>").Append(EkFunctions.HtmlEncode(errmessage)).Append("</message>").Append(Environment.NewLine)
                        End If
                    Else 'display write message
                        ' Compose branch. It emits the control id, the recipient mode, the
                        ' pre-search flag and the encoded value of the forward query parameter,
                        ' which is "" when that parameter is absent.
                        sbData.Append(" <displaymode>write</displaymode>").Append(Environment.NewLine)
                        sbData.Append(" <controlid>" & scUniqueID & "</controlid>").Append(Environment.NewLine)
                        sbData.Append("<recipients>" & recipienttype & "</recipients>").Append(Environment.NewLine)
                        ' pre-search determines if recipient pre-seaarch is available for all folders.
                        sbData.Append("<enablepresearch>" & enable_pre_search & "</enablepresearch>").Append(Environment.NewLine)
                        sbData.Append("<forward>" & EkFunctions.HtmlEncode(If(urlparams.Get(GetCustomParamValue("DynamicForwardParameter", "forward", CustomParams)), "")) & "</forward>").Append(Environment.NewLine)
                        sbData.Append("<items>").Append(Environment.NewLine)
                        sbData.Append(" <item>").Append(Environment.NewLine)

                        Dim userapi As New UserAPI

                        Dim userDisplayName As String = ""

                        sbData.Append("  <privatemessageid>" & messageID & "</privatemessageid>").Append(Environment.NewLine)
                        ' For a reply or forward of an existing message, the message is loaded and
                        ' used only if the caller sent it or is one of its recipients.
                        If messageID > 0 Then
                            Dim ppmanager As New PrivateMessage(Me.RequestInformationRef)
                            ppmanager.GetByMessageID(messageID)

                            If ppmanager.FromUserID = Me.UserId Or ppmanager.IsARecipient(Me.UserId) Then
                                ' A forward parameter of 0 means reply. An absent parameter
                                ' converts from Nothing to 0 and also counts as reply. For
                                ' example, "Re: Lunch" is kept as it is (the test ignores case),
                                ' "Lunch" becomes "RE: Lunch", and a forward gives "Fwd: Lunch".
                                If CType(urlparams.Get(GetCustomParamValue("DynamicForwardParameter", "forward", CustomParams)), Double) = 0 Then
                                    If ppmanager.Subject.ToLower.IndexOf("re:") = 0 Then
                                        subject = ppmanager.Subject
                                    Else
                                        subject = "RE: " & ppmanager.Subject
                                    End If
                                Else
                                    subject = "Fwd: " & ppmanager.Subject
                                End If
                                ' If the original sender has been deleted, reply is turned off,
                                ' the sender name is blanked, and fromuserid is reset to 0 so that
                                ' no recipient id is emitted later.
                                sbData.Append("<canreply>" & IIf(ppmanager.FromUserDeleted, "0", "1") & "</canreply>").Append(Environment.NewLine)
                                userDisplayName = CType(IIf(ppmanager.FromUserDeleted, "", ppmanager.FromUserDisplayName), String)
                                fromuserid = CType(IIf(ppmanager.FromUserDeleted, 0, fromuserid), Long)
                                ' quotedtext builds an HTML quote of the original message. It
                                ' holds localized From, Sent, To and Subject labels, then the
                                ' original body as stored. The Sent time is shown as a long date
                                ' plus the short time in the user's time zone.
                                quotedtext = "<p></p><hr/><p>"
                                quotedtext &= EkMsgRef.GetMessageForLanguage("generic from label", RequestInformationRef.ContentLanguage) & " " & EkFunctions.HtmlEncode(userDisplayName) & "<br />"
                                quotedtext &= EkMsgRef.GetMessageForLanguage("generic sent label", RequestInformationRef.ContentLanguage) & " " & GetLongDatePattern(ppmanager.DateCreated) & " " & EkFunctions.ConvertDateTimeUtcToClient(ppmanager.DateCreated, CommonApi.Current.RequestInformationRef.UserTimeZone).ToShortTimeString & "<br />"
                                quotedtext &= EkMsgRef.GetMessageForLanguage("generic to label", RequestInformationRef.ContentLanguage) & " "
                                ' While the To line is built, fromname and fromuseridString
                                ' collect the original sender plus every recipient other than the
                                ' caller, for reply-all. For example, sender Ann (3) with
                                ' recipients Bob (7, the caller) and Cy (8) gives "Ann, Cy" and
                                ' "3, 8".
                                If ppmanager.Recipients.Length > 0 Then
                                    Dim recipientDisplayText As String = ""
                                    fromname = ppmanager.FromUserDisplayName
                                    fromuseridString = CStr(ppmanager.FromUserID)

                                    For Each pm As PrivateMessageRecipientData In ppmanager.Recipients
                                        recipientDisplayText = AppendDelimitedText(recipientDisplayText, EkFunctions.HtmlEncode(pm.ToUserDisplayName))

                                        If UserId <> pm.ToUserID Then
                                            fromname = AppendDelimitedText(fromname, pm.ToUserDisplayName)
                                            fromuseridString = AppendDelimitedText(fromuseridString, pm.ToUserID.ToString())
                                        End If
                                    Next

                                    quotedtext += recipientDisplayText
                                Else
                                    ' When the message has no recipient records, the To line shows
                                    ' the caller's own display name.
                                    quotedtext += EkFunctions.HtmlEncode(userapi.GetUserById(Me.UserId, False, False).DisplayName)
                                End If
                                quotedtext += "<br />"
                                quotedtext &= EkMsgRef.GetMessageForLanguage("generic subject label", RequestInformationRef.ContentLanguage) & " " & EkFunctions.HtmlEncode(ppmanager.Subject)
                                quotedtext += "</p>" & ppmanager.Message
                                ' The quoted text is also stored in the "message" attribute, where
                                ' the caller can use it as the editor's starting content.
                                CustomParams.Add("message")
                                CustomParams.GetItemByName("message").Value = quotedtext

                            Else
                                ' Used when the caller may not see the loaded message. The code
                                ' falls back to looking up fromuserid as the recipient. CallerId
                                ' is switched to InternalAdmin only for GetUserById, and the
                                ' original id is restored on both the success path and the
                                ' exception path.
                                Dim currentCallerId As Long = userapi.RequestInformationRef.CallerId

                                Try
                                    userapi.RequestInformationRef.CallerId = EkConstants.InternalAdmin

                                    MToUser = userapi.GetUserById(fromuserid, False, False)

                                    userapi.RequestInformationRef.CallerId = currentCallerId
                                Catch ex As Exception
                                    userapi.RequestInformationRef.CallerId = currentCallerId
                                End Try


                                sbData.Append("<canreply>1</canreply>").Append(Environment.NewLine)
                                If Not (IsNothing(MToUser)) Then
                                    ' The display name falls back to the first name when the
                                    ' display name is empty.
                                    userDisplayName = IIf(MToUser.DisplayName.Length > 0, MToUser.DisplayName, MToUser.FirstName)
                                End If
                            End If

                        ElseIf inFriendsOnly = False And fromuserid > 0 Then
                            ' New message to a known user (no messageID): the same elevated lookup
                            ' resolves fromuserid to a display name, and CallerId is restored
                            ' afterwards.
                            Dim currentCallerId As Long = userapi.RequestInformationRef.CallerId

                            Try
                                userapi.RequestInformationRef.CallerId = EkConstants.InternalAdmin

                                MToUser = userapi.GetUserById(fromuserid, False, False)

                                userapi.RequestInformationRef.CallerId = currentCallerId
                            Catch ex As Exception
                                userapi.RequestInformationRef.CallerId = currentCallerId
                            End Try


                            sbData.Append("<canreply>1</canreply>").Append(Environment.NewLine)
                            If Not (IsNothing(MToUser)) Then
                                userDisplayName = IIf(MToUser.DisplayName.Length > 0, MToUser.DisplayName, MToUser.FirstName)
                            End If
                        End If

                        ' Recipients are chosen in this order: a group from "grouplist", then the
                        ' explicit "recipientlist", then the reply-all set, and finally the single
                        ' fromuserid.
                        If grouplist.Length > 0 Then
                            Dim cManager As New Jallavik.Cms.Community.CommunityGroupAPI
                            Dim gdata As New CommunityGroupData
                            ' grouplist is converted to a single group id. The group name and id
                            ' are emitted only when the caller is a member, and touserid repeats
                            ' the encoded recipients string.
                            Dim isInGroup As Boolean = cManager.IsUserInCommunityGroup(CType(grouplist, Long), userapi.RequestInformationRef.CallerId)
                            If isInGroup Then
                                gdata = cManager.GetCommunityGroupByID(CType(grouplist, Long))
                                sbData.Append("  <to>" + EkFunctions.HtmlEncode(gdata.GroupName) + "</to>").Append(Environment.NewLine)
                                sbData.Append("  <touserid>" + EkFunctions.HtmlEncode(recipients) + "</touserid>").Append(Environment.NewLine)
                                sbData.Append("  <togroupid>" & gdata.GroupId & "</togroupid>").Append(Environment.NewLine)
                            End If

                        ElseIf recipients.Length > 0 Then
                            Dim currentCallerId As Long = userapi.RequestInformationRef.CallerId

                            Try
                                userapi.RequestInformationRef.CallerId = EkConstants.InternalAdmin

                                ' Each numeric entry in recipients is looked up under
                                ' InternalAdmin, and the names are joined with ", ". A failed
                                ' lookup skips only that id. For example, "4, x, 6" names users 4
                                ' and 6, yet touserid still repeats "4, x, 6".
                                arrTo = recipients.Split(CChar(","))
                                Dim recip As String = ""
                                userDisplayName = ""
                                For Each recip In arrTo
                                    If EkFunctions.IsNumeric(recip.Trim) Then
                                        fromuserid = CType(recip.Trim, Long)
                                        Try
                                            MToUser = userapi.GetUserById(fromuserid, False, False)
                                            If Not (IsNothing(MToUser)) Then
                                                userDisplayName += IIf(userDisplayName.Length > 0, ", ", "") + IIf(MToUser.DisplayName.Length > 0, MToUser.DisplayName, MToUser.FirstName)
                                            End If
                                        Catch
                                        End Try
                                    End If
                                Next
                            Catch ex As Exception
                            End Try
                            ' CallerId is restored after the loop whether or not the surrounding
                            ' Try caught an exception.
                            userapi.RequestInformationRef.CallerId = currentCallerId

                            sbData.Append("  <to>" + EkFunctions.HtmlEncode(userDisplayName) + "</to>").Append(Environment.NewLine)
                            sbData.Append("  <touserid>" + EkFunctions.HtmlEncode(recipients) + "</touserid>").Append(Environment.NewLine)
                        ElseIf replyAll AndAlso fromname.Length > 0 AndAlso fromuseridString.Length > 0 Then
                            ' Reply-all uses the sender and recipient lists gathered from the
                            ' loaded message. Those lists are filled only when a message the
                            ' caller may see was loaded.
                            sbData.Append("  <to>" + EkFunctions.HtmlEncode(fromname) + "</to>").Append(Environment.NewLine)
                            sbData.Append("  <touserid>" + EkFunctions.HtmlEncode(fromuseridString) + "</touserid>").Append(Environment.NewLine)

                        Else
                            ' For a reply or a new message, the resolved display name is shown.
                            ' For a forward, the To field is left empty so the user picks a
                            ' recipient.
                            If CType(urlparams.Get(GetCustomParamValue("DynamicForwardParameter", "forward", CustomParams)), Double) = 0 Then
                                sbData.Append("  <to>" + EkFunctions.HtmlEncode(userDisplayName) + "</to>").Append(Environment.NewLine)
                            Else
                                sbData.Append("  <to></to>").Append(Environment.NewLine)
                            End If
                            ' A fromuserid of 0 (no recipient, or a deleted sender) produces an
                            ' empty touserid.
                            If fromuserid > 0 Then
                                sbData.Append("  <touserid>" + fromuserid.ToString + "</touserid>").Append(Environment.NewLine)
                            Else
                                sbData.Append("  <touserid></touserid>").Append(Environment.NewLine)
                            End If
                        End If
                        sbData.Append("  <subject>" + EkFunctions.HtmlEncode(subject) + "</subject>").Append(Environment.NewLine)

                        ' The quoted HTML is placed in CDATA, and <br> and <hr> (matched without
                        ' regard to case) are rewritten as self-closing tags. Any markup inside
                        ' the original body is copied as it stands.
                        sbData.Append("  <message><![CDATA[" & Replace(Replace(quotedtext, "<br>", "<br/>", 1, -1, CompareMethod.Text), "<hr>", "<hr/>", 1, -1, CompareMethod.Text) & "]]></message>").Append(Environment.NewLine)

                        sbData.Append("  <apppath>" + appPathValue + "</apppath>").Append(Environment.NewLine)
                        sbData.Append("  <appImgPath>" + AppImgPath + "</appImgPath>").Append(Environment.NewLine)
                        sbData.Append(" </item>").Append(Environment.NewLine)
                        sbData.Append("</items>").Append(Environment.NewLine)

                    End If
                End If
            Else
                ' Private messaging requires a logged-in user. A UserId of 0 or less gets the
                ' notloggedin mode, status 0 and the localized login prompt.
                sbData.Append(" <displaymode>notloggedin</displaymode>").Append(Environment.NewLine)
                sbData.Append(" <status>0</status>").Append(Environment.NewLine)
                sbData.Append(" <message>").Append(EkMsgRef.GetMessageForLanguage("lbl login pmsg", RequestInformationRef.ContentLanguage)).Append("</message>").Append(Environment.NewLine)
            End If
            sbData.Append("</result>").Append(Environment.NewLine)
            ' A copy of the finished XML is stored in the "xml" attribute, which is added first
            ' when it is missing.
            If Not CustomParams.GetItemByName("xml").DoesAtrributeExist Then
                CustomParams.Add("xml")
            End If
            CustomParams.GetItemByName("xml").Value = sbData.ToString
        Catch ex As Exception
            ' The builder is cleared before ThrowException, so if that call returns, the method
            ' gives back "" and the "xml" attribute may not have been set. The Finally block reads
            ' the builder before releasing it.
            sbData.Length = 0
            EkException.ThrowException(ex)
        Finally
            result = sbData.ToString
            sbData = Nothing
        End Try
        Return result
    End Function

#End Region

End Class
