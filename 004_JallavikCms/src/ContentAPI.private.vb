Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.LinkManager
Imports System.Text
Imports Jallavik.Cms.Commerce
Imports System.Data.SqlClient
Imports System.Transactions
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Framework.Organization


Partial Public Class ContentAPI
    Inherits CommonApi

#Region "Messaging"

    ''' <summary>
    ''' Builds one XML document for a private-messaging control and returns it. The same text is
    ''' also stored in the "xml" entry of CustomParams. Anonymous callers get a "notloggedin"
    ''' result. When messageid is positive the method works in detail mode: it shows or deletes one
    ''' message and marks it read. Otherwise it works in list mode: it optionally deletes the
    ''' selected messages, then lists the folder. Any exception clears the output before
    ''' EkException.ThrowException is called.
    ''' </summary>
    Public Function GetMessagingMessages(ByVal scUniqueID As String, ByVal ShowMode As String, ByVal urlpath As String,
                                         ByVal urlparams As Collections.Specialized.NameValueCollection, ByRef CustomParams As CustomAttributeList) As String
        ' The builder is read in Finally, so the function result is set on both the normal and the
        ' error path.
        Dim sTemp As System.Text.StringBuilder = New System.Text.StringBuilder
        Try
            ' This id is used only to keep the current user out of the reply-all list; the other
            ' sender and recipient checks use RequestInformationRef.CallerId.
            Dim currentUserId As Long = RequestInformationRef.UserId
            sTemp.Append("<result>").Append(System.Environment.NewLine)
            sTemp.Append(" <controlid>" & scUniqueID & "</controlid>").Append(System.Environment.NewLine)
            ' Each of these nodes passes a control attribute name and a short second argument
            ' ("pm", "u", "g", "folder", "forward", "umid") to GetCustomParamValue, so the client
            ' learns which query-string names the control uses.
            sTemp.Append(MakeXmlNode("dynamicMessageIDParameter", GetCustomParamValue("DynamicMessageIDParameter", "pm", CustomParams))).Append(System.Environment.NewLine)
            sTemp.Append(MakeXmlNode("dynamicUserIdParameter", GetCustomParamValue("DynamicUserIdParameter", "u", CustomParams))).Append(System.Environment.NewLine)
            sTemp.Append(MakeXmlNode("dynamicModeParameter", GetCustomParamValue("DynamicModeParameter", "g", CustomParams))).Append(System.Environment.NewLine)
            sTemp.Append(MakeXmlNode("dynamicFolderIdParameter", GetCustomParamValue("DynamicFolderIdParameter", "folder", CustomParams))).Append(System.Environment.NewLine)
            sTemp.Append(MakeXmlNode("dynamicForwardParameter", GetCustomParamValue("DynamicForwardParameter", "forward", CustomParams))).Append(System.Environment.NewLine)
            sTemp.Append(MakeXmlNode("dynamicUserMessageIDParameter", GetCustomParamValue("DynamicUserMessageIDParameter", "umid", CustomParams))).Append(System.Environment.NewLine)
            ' IIf evaluates both of its arguments, so GetCustomParamValue runs even when the
            ' attribute is absent; the node then still gets "" from the false branch.
            sTemp.Append(MakeXmlNode("externalQuerystringValues", IIf(CustomParams.GetItemByName("ExternalQuerystringValues").DoesAtrributeExist, GetCustomParamValue("ExternalQuerystringValues", "", CustomParams), ""))).Append(System.Environment.NewLine)

            'Get Permission Data
            Dim ekContent = EkContentRef
            Dim addlink As Boolean = False


            Dim sitePath As String = Me.SitePath
            Dim appPath As String = Me.AppPath
            Dim permissionData As New PermissionData
            ' Starts as a zero-length array so that Length checks are valid before
            ' GetMessagesForMe replaces it.
            Dim kmsgsForUser As Content.PrivateMessage() = Array.CreateInstance(GetType(Content.PrivateMessage), 0)
            Dim messageid As Long = 0
            Dim folderid As Long = 0
            ' -1 means no usermessageid was supplied; only values of 0 or above trigger the search
            ' through the fetched messages.
            Dim usermessageid As Long = -1
            Dim newMessage As New Content.PrivateMessage(RequestInformationRef)

            If (CustomParams.GetItemByName("folderid").DoesAtrributeExist = True) Then
                ' CLng throws on a non-numeric attribute value, which ends up in the Catch block.
                folderid = CLng(CustomParams.GetItemByName("folderid").Value)
            End If

            If (CustomParams.GetItemByName("messageid").DoesAtrributeExist = True) Then
                messageid = CLng(CustomParams.GetItemByName("messageid").Value)
            End If

            If (CustomParams.GetItemByName("usermessageid").DoesAtrributeExist = True) Then
                usermessageid = CLng(CustomParams.GetItemByName("usermessageid").Value)
            End If

            If (CustomParams.GetItemByName("addlinktag").DoesAtrributeExist = True) Then
                ' Convert.ToBoolean only accepts "True"/"False" text (any case); other text raises
                ' FormatException.
                addlink = Convert.ToBoolean(CustomParams.GetItemByName("addlinktag").Value)
            End If

            'If the user is logged in
            If (UserId > 0) Then
                ' The messages are fetched once, before the mode split, so detail mode and list
                ' mode both start from this array.
                kmsgsForUser = newMessage.GetMessagesForMe(folderid, messageid)

                ' A positive messageid selects detail mode; 0 (the default when the attribute is
                ' missing) selects list mode.
                If (messageid > 0) Then 'we are in detail mode
                    Dim cmsMessage As New Jallavik.Cms.Content.PrivateMessage
                    If kmsgsForUser.Length >= 1 Then 'this user has messages
                        ' If usermessageid is given but no fetched message has that Id, the first
                        ' message stays selected.
                        cmsMessage = kmsgsForUser(0) 'default to the first message in the array
                        If (usermessageid >= 0) Then 'the user message id was defined, find the specific message in the array
                            For Each cM As Jallavik.Cms.Content.PrivateMessage In kmsgsForUser
                                If cM.Id = usermessageid Then
                                    cmsMessage = cM
                                    Exit For
                                End If
                            Next
                        End If
                        ' Replacing the message with an empty one when the caller is neither a
                        ' recipient nor the sender keeps another user's message details out of the
                        ' XML.
                        If Not (cmsMessage.IsARecipient(UserId) Or cmsMessage.FromUserID = UserId) Then
                            cmsMessage = New Content.PrivateMessage
                        End If
                        If (cmsMessage.FromUserID = RequestInformationRef.CallerId And cmsMessage.IsARecipient(RequestInformationRef.CallerId) = False) Then
                        End If
                    End If 'end if this user has messages
                    ' The double negative means "the delmessages attribute exists".
                    If Not (CustomParams.GetItemByName("delmessages").DoesAtrributeExist = False) Then 'we are deleting a message in detail view.
                        'create an Int64 array and set the usermessageid value to it.
                        Dim delMessageIDs As New ArrayList
                        ' Only the first entry of delmessagelist is compared with the message
                        ' being shown. For "42, 57" with cmsMessage.Id = 42, only 42 is deleted.
                        ' If the entries don't match, msgs is empty.
                        If Split((CustomParams.GetItemByName("delmessagelist").Value).ToString, ",")(0).Trim.ToString = cmsMessage.Id.ToString Then
                            delMessageIDs.Add(cmsMessage.Id)
                        End If
                        Dim msgs() As Int64 = delMessageIDs.ToArray(GetType(Int64))
                        Dim delMessage As New Content.PrivateMessage(RequestInformationRef)
                        ' The second argument is True only when viewing folder 1, the folder the
                        ' sender branch below sends its user back to.
                        delMessage.DeleteMessageList(msgs, (folderid = 1))
                        If cmsMessage.IsARecipient(RequestInformationRef.CallerId) = True Then
                            ' A recipient and any other caller get the same parameter-name list
                            ' with a single empty value. A sender gets "folder" moved to second
                            ' place with the value list {"", "1"}, so the return URL leads back to
                            ' folder 1.
                            urlpath = urlpath & geturlstring(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, CustomParams.GetItemByName("DynamicForumParam").Value, "objectid", "objecttype", "page", "pm", "folder"}, New String() {""}, urlparams)
                        ElseIf cmsMessage.FromUserID = RequestInformationRef.CallerId Then
                            urlpath = urlpath & geturlstring(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, "folder", CustomParams.GetItemByName("DynamicForumParam").Value, "objectid", "objecttype", "page", "pm"}, New String() {"", "1"}, urlparams)
                        Else
                            urlpath = urlpath & geturlstring(New String() {CustomParams.GetItemByName("DynamicGroupParam").Value, CustomParams.GetItemByName("DynamicForumParam").Value, "objectid", "objecttype", "page", "pm", "folder"}, New String() {""}, urlparams)
                        End If
                        ' Deletion output carries only a display mode and status; no items element
                        ' is written.
                        sTemp.Append(" <displaymode>deleted</displaymode>").Append(System.Environment.NewLine)
                        sTemp.Append(" <status>0</status>").Append(System.Environment.NewLine)
                    Else
                        sTemp.Append(" <displaymode>message</displaymode>").Append(System.Environment.NewLine)
                        ' The forward value is read from the page's query string under the
                        ' configured forward parameter name, then HTML-encoded.
                        sTemp.Append("<forward>" + System.Web.HttpUtility.HtmlEncode(urlparams.Get(GetCustomParamValue("DynamicForwardParameter", "forward", CustomParams))) + "</forward>").Append(System.Environment.NewLine)
                        sTemp.Append("<folderid>" & folderid & "</folderid>").Append(System.Environment.NewLine)
                        sTemp.Append("<items>").Append(System.Environment.NewLine)
                        sTemp.Append(" <item>").Append(System.Environment.NewLine)
                        ' Reply is disabled ("0") when the sender's account is flagged as deleted.
                        sTemp.Append(("  <canreply>") & IIf(cmsMessage.FromUserDeleted, "0", "1") & "</canreply>").Append(System.Environment.NewLine)
                        sTemp.Append("  <messageread>" & Convert.ToInt32(cmsMessage.IsReadByMe(RequestInformationRef.CallerId)) & "</messageread>").Append(System.Environment.NewLine)
                        sTemp.Append("  <subject>" & EkFunctions.NormalizeData(cmsMessage.Subject) & "</subject>").Append(System.Environment.NewLine)
                        ' The body is URL-decoded, and <br> and <hr> are turned into self-closing
                        ' tags, ignoring case. Any "]]>" is split across two CDATA sections so it
                        ' can't end the section early: "a]]>b" becomes "a]]]]><![CDATA[>b", which
                        ' an XML parser reads back as "a]]>b".
                        sTemp.Append("  <message><![CDATA[" & Replace(Replace(Replace(System.Web.HttpUtility.UrlDecode(cmsMessage.Message), "<br>", "<br/>", 1, -1, CompareMethod.Text), "<hr>", "<hr/>", 1, -1, CompareMethod.Text), "]]>", "]]]]><![CDATA[>") & "]]></message>").Append(System.Environment.NewLine)
                        sTemp.Append("  <folderid>" & folderid & "</folderid>").Append(System.Environment.NewLine)
                        sTemp.Append("  <apppath>" & appPath & "</apppath>").Append(System.Environment.NewLine)
                        sTemp.Append("  <appImgPath>" & Me.AppImgPath & "</appImgPath>").Append(System.Environment.NewLine)
                        sTemp.Append("  <fromuserid>" & cmsMessage.FromUserID & "</fromuserid>").Append(System.Environment.NewLine)
                        sTemp.Append("  <fromuser>" & EkFunctions.HtmlEncode(EkFunctions.NormalizeData(cmsMessage.FromUserDisplayName)) & "</fromuser>").Append(System.Environment.NewLine)
                        sTemp.Append("  <recipients>").Append(System.Environment.NewLine)
                        For i As Int32 = 0 To cmsMessage.Recipients.Length - 1
                            sTemp.Append("      <touserid>" & cmsMessage.Recipients(i).ToUserID & "</touserid>").Append(System.Environment.NewLine)
                            sTemp.Append("      <touser>" & EkFunctions.HtmlEncode(EkFunctions.NormalizeData(cmsMessage.Recipients(i).ToUserDisplayName)) & "</touser>").Append(System.Environment.NewLine)
                        Next
                        sTemp.Append("  </recipients>").Append(System.Environment.NewLine)
                        ' Keyed by user id as a string, this gathers everyone except the current
                        ' user. Example: current user 7, sender 3, recipients 7 and 9 gives keys
                        ' "3" and "9", and canreplyall is true.
                        Dim replyusers As Hashtable = New Hashtable
                        'Check if from user is not the current logged in user
                        If (cmsMessage.FromUserID <> currentUserId) Then
                            replyusers.Add(cmsMessage.FromUserID.ToString(), cmsMessage.FromUserDisplayName)
                        End If
                        'For loop for the to users
                        For i As Integer = 0 To cmsMessage.Recipients.Length - 1
                            'Check if the to user is not the current logged in user
                            If (cmsMessage.Recipients(i).ToUserID <> currentUserId) Then
                                ' Hashtable.Add throws on a duplicate key, and the sender's id may
                                ' also appear among the recipients, so the key is checked first.
                                If Not (replyusers.Contains(cmsMessage.Recipients(i).ToUserID.ToString())) Then
                                    replyusers.Add(cmsMessage.Recipients(i).ToUserID.ToString(), cmsMessage.Recipients(i).ToUserDisplayName)
                                End If
                            End If
                        Next

                        If replyusers.Count > 0 Then
                            sTemp.Append("  " & AddTag("canreplyall", "true")).Append(System.Environment.NewLine)
                            sTemp.Append("  <replyusers>").Append(Environment.NewLine)
                            ' Hashtable enumeration order is not insertion order, so replyuser
                            ' elements may not follow the sender/recipient order.
                            For Each key As String In replyusers.Keys
                                sTemp.Append("  <replyuser>").Append(Environment.NewLine)
                                sTemp.Append("  " & AddTag("id", key)).Append(Environment.NewLine)
                                sTemp.Append("  " & AddTag("name", EkFunctions.HtmlEncode(EkFunctions.NormalizeData(CStr(replyusers(key)))))).Append(Environment.NewLine)
                                sTemp.Append("  </replyuser>").Append(Environment.NewLine)
                            Next
                            sTemp.Append("  </replyusers>").Append(System.Environment.NewLine)
                        Else
                            sTemp.Append("  " & AddTag("canreplyall", "false")).Append(System.Environment.NewLine)
                        End If
                        ' This node carries the requested messageid, while usermessageid below
                        ' carries the Id of the message actually shown. The two can differ.
                        sTemp.Append("  <privatemessageid>" & messageid & "</privatemessageid>").Append(System.Environment.NewLine)
                        ' Nothing for a Long is 0, so a neighbour the call does not fill in is
                        ' written as 0.
                        Dim prevID As Long = Nothing
                        Dim nextID As Long = Nothing
                        ' The second argument is False for folder 1 and True for every other
                        ' folder.
                        GetAjacentPrivateMessagesForCurrentUser(cmsMessage.Id, (Not folderid = 1), prevID, nextID)
                        sTemp.Append("  <prevmessageid>" & prevID & "</prevmessageid>").Append(System.Environment.NewLine)
                        sTemp.Append("  <nextmessageid>" & nextID & "</nextmessageid>").Append(System.Environment.NewLine)
                        sTemp.Append("  <usermessageid>" & cmsMessage.Id & "</usermessageid>").Append(System.Environment.NewLine)
                        sTemp.Append("  <extvalues>" & cmsMessage.Ext_Values & "</extvalues>").Append(System.Environment.NewLine)
                        ' Creation times are stored in UTC and converted to the time zone of the
                        ' current request's user.
                        sTemp.Append("  <datecreated>" & Jallavik.Cms.Common.EkFunctions.ConvertDateTimeUtcToClient(cmsMessage.DateCreated, CommonApi.Current.RequestInformationRef.UserTimeZone) & "</datecreated>").Append(System.Environment.NewLine)
                        sTemp.Append(" </item>").Append(System.Environment.NewLine)
                        sTemp.Append("</items>").Append(System.Environment.NewLine)

                        ' Mark message as read:
                        If (Not cmsMessage.IsReadByMe(RequestInformationRef.CallerId) And cmsMessage.IsARecipient(RequestInformationRef.CallerId) = True) Then
                            ' The message came out of the fetched array, so the request context is
                            ' given to it before MarkAsRead.
                            cmsMessage.SetRI(RequestInformationRef)
                            cmsMessage.MarkAsRead()
                        End If
                    End If
                Else 'we are not in detail mode
                    ' List-mode deletion checks every id in delmessagelist against the fetched
                    ' folder contents. For "12, 15, 99" where the folder holds 12 and 15, only 12
                    ' and 15 are deleted; ids not in this folder are ignored.
                    If Not (CustomParams.GetItemByName("delmessages").DoesAtrributeExist = False) Then 'we are deleting a message in the main folder view.
                        'create an Int64 array and set the usermessageid value.
                        Dim delMessageIDs As New ArrayList
                        Dim arrTemp() As String = Split((CustomParams.GetItemByName("delmessagelist").Value).ToString, ",")
                        For i As Int32 = 0 To kmsgsForUser.Length - 1
                            For j As Int32 = 0 To arrTemp.Length - 1
                                If arrTemp(j).Trim.ToString = kmsgsForUser(i).Id.ToString Then
                                    delMessageIDs.Add(kmsgsForUser(i).Id)
                                    Exit For
                                End If
                            Next
                        Next
                        Dim msgs() As Int64 = delMessageIDs.ToArray(GetType(Int64))
                        Dim delMessage As New Content.PrivateMessage(RequestInformationRef)
                        delMessage.DeleteMessageList(msgs, (folderid = 1))
                        ' The folder is fetched again so deleted messages don't appear in the
                        ' listing that follows.
                        kmsgsForUser = newMessage.GetMessagesForMe(folderid, messageid)
                    End If
                    sTemp.Append(" <displaymode>messages</displaymode>").Append(System.Environment.NewLine)
                    sTemp.Append("<forward>" + System.Web.HttpUtility.HtmlEncode(urlparams.Get(GetCustomParamValue("DynamicForwardParameter", "forward", CustomParams))) + "</forward>").Append(System.Environment.NewLine)
                    sTemp.Append("  <folderid>" & folderid & "</folderid>").Append(System.Environment.NewLine)
                    sTemp.Append(" <items>").Append(System.Environment.NewLine)
                    ' An empty folder still produces an empty items element.
                    If (kmsgsForUser.Length > 0) Then
                        For i As Integer = 0 To kmsgsForUser.Length - 1
                            sTemp.Append(" <item>").Append(System.Environment.NewLine)
                            sTemp.Append(("  <canreply>") & IIf(kmsgsForUser(i).FromUserDeleted, "0", "1") & "</canreply>").Append(System.Environment.NewLine)
                            sTemp.Append("  <messageread>" & Convert.ToInt32(kmsgsForUser(i).IsReadByMe(RequestInformationRef.CallerId)) & "</messageread>").Append(System.Environment.NewLine)
                            sTemp.Append("  <subject>" & EkFunctions.NormalizeData(kmsgsForUser(i).Subject) & "</subject>").Append(System.Environment.NewLine)
                            ' Unlike detail mode, the list body is not URL-decoded; only the tag
                            ' and CDATA replacements are applied.
                            sTemp.Append("  <message><![CDATA[" & Replace(Replace(Replace(kmsgsForUser(i).Message, "<br>", "<br/>", 1, -1, CompareMethod.Text), "<hr>", "<hr/>", 1, -1, CompareMethod.Text), "]]>", "]]]]><![CDATA[>") & "]]></message>").Append(System.Environment.NewLine)
                            sTemp.Append("  <folderid>" & folderid & "</folderid>").Append(System.Environment.NewLine)
                            sTemp.Append("  <apppath>" & appPath & "</apppath>").Append(System.Environment.NewLine)
                            sTemp.Append("  <appImgPath>" & Me.AppImgPath & "</appImgPath>").Append(System.Environment.NewLine)
                            sTemp.Append("  <fromuserid>" & kmsgsForUser(i).FromUserID & "</fromuserid>").Append(System.Environment.NewLine)
                            sTemp.Append("  <fromuser>" & EkFunctions.HtmlEncode(EkFunctions.NormalizeData(kmsgsForUser(i).FromUserDisplayName)) & "</fromuser>").Append(System.Environment.NewLine)
                            sTemp.Append("  <recipients>").Append(System.Environment.NewLine)
                            For j As Int32 = 0 To kmsgsForUser(i).Recipients.Length - 1
                                sTemp.Append("      <touserid>" & kmsgsForUser(i).Recipients(j).ToUserID & "</touserid>").Append(System.Environment.NewLine)
                                sTemp.Append("      <touser>" & EkFunctions.HtmlEncode(EkFunctions.NormalizeData(kmsgsForUser(i).Recipients(j).ToUserDisplayName)) & "</touser>").Append(System.Environment.NewLine)
                            Next
                            sTemp.Append("  </recipients>").Append(System.Environment.NewLine)
                            ' In list mode both id elements carry the same message Id.
                            sTemp.Append("  <privatemessageid>" & kmsgsForUser(i).Id & "</privatemessageid>").Append(System.Environment.NewLine)
                            sTemp.Append("  <usermessageid>" & kmsgsForUser(i).Id & "</usermessageid>").Append(System.Environment.NewLine)
                            sTemp.Append("  <extvalues>" & kmsgsForUser(i).Ext_Values & "</extvalues>").Append(System.Environment.NewLine)
                            sTemp.Append("  <datecreated>" & Jallavik.Cms.Common.EkFunctions.ConvertDateTimeUtcToClient(kmsgsForUser(i).DateCreated, CommonApi.Current.RequestInformationRef.UserTimeZone) & "</datecreated>").Append(System.Environment.NewLine)
                            sTemp.Append(" </item>").Append(System.Environment.NewLine)
                        Next
                    End If
                    sTemp.Append(" </items>").Append(System.Environment.NewLine)
                End If
            Else 'User is not logged in.
                sTemp.Append(" <displaymode>notloggedin</displaymode>").Append(System.Environment.NewLine)
                sTemp.Append(" <status>0</status>").Append(System.Environment.NewLine)
                ' The login prompt comes from the localized resource "lbl login pmsg" in the
                ' request's content language.
                sTemp.Append(" <message>").Append(EkMsgRef.GetMessageForLanguage("lbl login pmsg", RequestInformationRef.ContentLanguage)).Append("</message>").Append(System.Environment.NewLine)
            End If
            sTemp.Append("</result>").Append(Environment.NewLine)
            'Place the xml in the custom parameter object.
            If Not CustomParams.GetItemByName("xml").DoesAtrributeExist Then
                ' The "xml" entry is created when missing so the Value assignment below has an
                ' item to write to. CustomParams is ByRef, so the caller also sees the result
                ' there.
                CustomParams.Add("xml")
            End If
            CustomParams.GetItemByName("xml").Value = sTemp.ToString

        Catch ex As Exception
            ' The partial XML is discarded here. Finally then assigns the result from the cleared
            ' builder, so if ThrowException returns without throwing, the caller gets an empty
            ' string.
            sTemp.Length = 0
            EkException.ThrowException(ex)
        Finally
            GetMessagingMessages = sTemp.ToString
            sTemp = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Wraps a value in an element of the given name with no escaping, so callers must encode the
    ''' value first, as the replyuser name does.
    ''' </summary>
    Private Function AddTag(ByVal tagName As String, ByVal value As String) As String
        Return String.Format("<{0}>{1}</{0}>", tagName, value)
    End Function

#End Region

End Class
