#Region "Imports"

Imports System.Web
Imports System.Text
Imports System.text.RegularExpressions
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Commerce
Imports Jallavik.Cms.Workarea
Imports Jallavik.Cms.Content.EkContentCommon
Imports Jallavik.Cms.Settings.User
Imports Jallavik.Cms.Localization
Imports Jallavik.Cms.Collector
Imports Jallavik.Cms.Common.EkEnumeration
Imports Jallavik.Cms.Framework.User
Imports Jallavik.Cms.Framework.Content
Imports Jallavik.Cms.Common.Behaviors
Imports Jallavik.Cms.Common.Behaviors.Content
Imports Jallavik.Cms.Personalization
Imports Jallavik.Cms.Personalization.Data
Imports Jallavik.Cms.Content.Service
Imports Jallavik.Cms.DataIO.LicenseManager
Imports Jallavik.Cms.Framework.Organization
Imports Jallavik.Cms.BusinessObjects.Relations

#End Region

Partial Public Class EkContent
    Implements DataIO.IPermission

#Region "Private Members"

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Turns a downloaded page into stored content text, refreshes publishing schedules, runs one
    ''' step of the content approval workflow, and sends submit and delete requests to a handler
    ''' chosen by content type. MakePageBuilderRequest downloads a page and flattens its HTML into
    ''' text through the recursive pair ConvertTo and ConvertContentTo. It then stores that text.
    ''' pApprove reads the content status and approval state through EkContentRW and checks the
    ''' caller against the current approver. It then records the next approver, deletes, publishes,
    ''' or marks the content pending, and calls RefreshSchedule when an end date has passed or a
    ''' go-live is near. All calls share the request context in m_RequestInfo and the caller ID in
    ''' m_iCallerId.
    ''' </summary>
    Private Sub MakePageBuilderRequest(ByVal coll As Collection)
        Try

            Dim url As String = coll.Item("url")
            Dim contentid As Long
            Dim languageid As Integer
            ' The flag is added with "?" or "&" depending on whether a query string already
            ' exists: "/page.aspx" becomes "/page.aspx?pbwebrequest=true", and "/page.aspx?id=5"
            ' becomes "/page.aspx?id=5&pbwebrequest=true".
            If url.IndexOf("?") = -1 Then
                url &= "?pbwebrequest=true"
            Else
                url &= "&pbwebrequest=true"
            End If

            ' The "pageid" and "pagelanguage" entries name the content item and language whose
            ' text is replaced. A missing or non-numeric value throws here and ends in the catch
            ' below.
            contentid = Convert.ToInt64(coll.Item("pageid"))
            languageid = Convert.ToInt32(coll.Item("pagelanguage"))

            ' The page is fetched with the current request context, so the download is made on
            ' behalf of the same request.
            Dim wc As New CookieAwareWebClient(m_RequestInfo)
            Dim b As Byte() = wc.DownloadData(url)

            Dim doc As New HtmlAgilityPack.HtmlDocument()
            ' The downloaded bytes are always parsed as UTF-8, whatever encoding the page
            ' declares.
            doc.Load(New System.IO.MemoryStream(b), System.Text.Encoding.UTF8)

            Dim sb As New Text.StringBuilder()
            Dim sw As New StringWriterUnicode(sb)

            ' The text is built by walking the whole node tree from the document root.
            ConvertTo(doc.DocumentNode, sw)
            Dim html As String = CType(sw, System.IO.StringWriter).GetStringBuilder().ToString()

            ' Blank or whitespace-only output leaves the stored content untouched, so a page that
            ' renders no text never clears existing content.
            If (Not (String.IsNullOrWhiteSpace(html))) Then
                Dim crw As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
                crw.UpdateContentText(html, contentid, languageid)

                ' The ContentData passed to the after-update hook carries only the ID and
                ' language, not the new text.
                Dim data As New ContentData

                data.Id = contentid
                data.LanguageId = languageid

                crw.OnAfterUpdateContent(data)

            End If
        Catch ex As Exception
            ' Every failure is logged and swallowed, so callers get no error. If the failure
            ' happens before UpdateContentText, the content stays unchanged.
            Jallavik.Cms.EkException.LogException("EkContent.MakePageBuilderRequest Exception : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the readable text of a node and its descendants; together with ConvertContentTo it
    ''' forms a depth-first recursion. For example, "&lt;p&gt;Hi &amp;amp; bye&lt;/p&gt;" produces a
    ''' CRLF followed by "Hi &amp; bye ".
    ''' </summary>
    Private Shared Sub ConvertTo(node As HtmlAgilityPack.HtmlNode, outText As System.IO.TextWriter)

        Select Case node.NodeType
            Case HtmlAgilityPack.HtmlNodeType.Document
                ConvertContentTo(node, outText)
            Case HtmlAgilityPack.HtmlNodeType.Text
                ' Text inside script and style elements is skipped entirely.
                Select Case node.ParentNode.Name
                    Case "script", "style"
                        Return
                End Select

                ' script and style must not be output
                Dim [text] As String = (CType(node, HtmlAgilityPack.HtmlTextNode)).Text

                ' is it in fact a special closing node output as text?
                If HtmlAgilityPack.HtmlNode.IsOverlappedClosingElement([text]) Then
                    ' The parser can emit a closing tag as text when elements overlap; such text
                    ' is dropped rather than written out.
                    Return
                End If

                ' check the text is meaningful and not a bunch of whitespaces
                If [text].Trim().Length > 0 Then
                    ' A space is appended before entities are decoded, so adjacent text nodes do
                    ' not run together in the output.
                    outText.Write(HtmlAgilityPack.HtmlEntity.DeEntitize([text] & " "))
                End If
            ' Elements write nothing themselves except for "p", which writes a CRLF before its
            ' children.
            Case HtmlAgilityPack.HtmlNodeType.Element
                Select Case node.Name
                    Case "p"
                        ' treat paragraphs as crlf
                        outText.Write(vbCrLf)
                End Select

                If node.HasChildNodes Then
                    ConvertContentTo(node, outText)
                End If
            ' Comment nodes, and any node type not listed here, produce no output.
            Case HtmlAgilityPack.HtmlNodeType.Comment
        End Select
    End Sub

    ''' <summary>
    ''' Sends each child of the node back through ConvertTo in document order.
    ''' </summary>
    Private Shared Sub ConvertContentTo(node As HtmlAgilityPack.HtmlNode, outText As System.IO.TextWriter)
        For Each subNode As HtmlAgilityPack.HtmlNode In node.ChildNodes
            ConvertTo(subNode, outText)
        Next
    End Sub

#End Region

#Region "add_ons"
    ''' <summary>
    '''   Refresh Schedule
    ''' </summary>
    ''' <param name="scheduleType">The type of schedule. e.g. GoLive or Expired</param>
    ''' <example>
    ''' This example refreshes the expired schedule.
    ''' <code>
    '''    Dim requestInfo as New Jallavik.Cms.CommonApi()
    '''    Dim reqInfo As Jallavik.Cms.Common.EkRequestInformation = requestInfo.RequestInformationRef
    '''    Dim contentApi As New Jallavik.Cms.ContentApi(reqInfo)
    '''    contentApi.RefreshSchedule("Expired")
    '''</code>
    ''' </example>
    ''' <remarks>Results are ignored</remarks>
    Public Sub RefreshSchedule(ByVal scheduleType As String)
        ' The refresh is delegated to EkContentRW, and any failure is passed to
        ' EkException.ThrowException. pApprove calls this with "Expired" and "GoLive".
        Try
            Dim contentrw As New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
            contentrw.RefreshSchedule(scheduleType)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
#End Region


#Region "Approval System Methods"

    ''' <summary>
    ''' Returns the inner XML of the first initial-document node in a design package. It returns an
    ''' empty string when that node is missing or the XML cannot be parsed, because the exception is
    ''' swallowed.
    ''' </summary>
    Private Function GetInitialDocument(ByVal PackageXSLT As String) As String
        Dim xmlContentNode As Xml.XmlNode = Nothing
        Dim xmlContentString As String = ""
        Dim xmlDoc As New Xml.XmlDocument

        Try
            ' With no resolver, external references in the package are not fetched while it loads.
            xmlDoc.XmlResolver = Nothing
            xmlDoc.LoadXml(PackageXSLT)
            xmlContentNode = xmlDoc.SelectSingleNode("//ektdesignpackage_forms/ektdesignpackage_form/ektdesignpackage_initialDocuments/ektdesignpackage_initialDocument")

            If Not xmlContentNode Is Nothing Then
                xmlContentString = xmlContentNode.InnerXml.ToString()
            End If
        Catch ex As Exception

        End Try

        Return xmlContentString
    End Function

    ''' <summary>
    ''' Returns True as soon as any entry in the content's approval list carries the given user ID.
    ''' Entries with no "userid" key, or an empty one, are skipped.
    ''' </summary>
    Private Function pIsUserInContentApprovalChain(ByVal contentID As Long, ByVal userID As Long) As Boolean
        Dim returnValue As Boolean = False
        Dim approvalChain As Collection = (New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)).GetItemApprovals(contentID, "Content")
        Dim approval As Collection

        For Each approval In approvalChain
            If (Jallavik.Cms.Common.EkFunctions.DoesKeyExist(approval, "userid") AndAlso Convert.ToString(approval("userid")) <> "") Then
                If CType(approval("userid"), Long) = userID Then
                    returnValue = True
                    Exit For
                End If
            End If
        Next

        Return returnValue
    End Function

    ''' <summary>
    ''' performs the approval process
    ''' </summary>
    ''' <param name="cId"></param>
    ''' <returns></returns>
    Private Function pApprove( _
        ByVal cId As Long, _
        Optional ByVal RequestType As String = "", _
        Optional ByVal OriginalFolderID As Long = -1, _
        Optional ByVal contentData As ContentData = Nothing, _
        Optional ByVal comment As String = ""
        ) As Boolean
        ' messageData collects keyed values that are passed on to the messaging, state, delete and
        ' notification calls below.
        Dim messageData As New Collection
        Dim contentapprovals As Collection
        Dim RetVal As Boolean
        Dim strError As String
        Dim newApproverList As String
        Dim cm As Cms.DataIO.EkContentRW
        Dim xmlIndex As EkXmlIndexing
        Dim currentDateGMT As DateTime
        Dim contentID As Long
        Dim ContentStatus As String
        Dim needToStopPendingAction As Boolean
        Dim state As String = ""
        Dim minidCount As Long
        Dim approvalMethod As Integer = -1
        Dim allowCheck As Boolean = False
        Dim contentType As Integer

        Dim lcmsObjTypeApprove As LocalizableCmsObjectType
        Dim dtNow As DateTime
        Try
            needToStopPendingAction = False
            cm = New Cms.DataIO.EkContentRW(m_RequestInfo)
            xmlIndex = New EkXmlIndexing(m_RequestInfo)

            'resolve intial content
            contentapprovals = cm.GetContentStatus(cId)

            ' A missing go-live date is treated as now, so the content takes the publish-now path
            ' below instead of being marked pending.
            If contentapprovals("CurrentGoLive") <> Nothing Then
                currentDateGMT = Common.EkFunctions.ReadDbDate(contentapprovals("CurrentGoLive"))
            Else
                currentDateGMT = DateTime.UtcNow
            End If

            ' The request type is lower-cased so it is compared case-insensitively with the
            ' submit-request literal below.
            If RequestType <> "" Then
                state = LCase(RequestType)
            End If

            ContentStatus = contentapprovals("ContentStatus")
            ' contentID holds the status's CurrentUserID, not a content ID. It is later passed as
            ' the first argument to pNotifyApprovalComplete.
            contentID = contentapprovals("CurrentUserID")
            contentType = contentapprovals("ContentType")

            ' approvalMethod stays -1 when the status has no approval method, which leaves
            ' allowCheck False.
            If Not (IsNothing(contentapprovals("ApprovalMethod"))) Then
                approvalMethod = contentapprovals("ApprovalMethod")
            End If

            ' Under ForceAll, any member of the approval chain may act. This flag bypasses the
            ' current-approver test for users and lets the chain finish once its index reaches its
            ' size.
            If approvalMethod = EkEnumeration.FolderApprovalType.ForceAll Then
                allowCheck = pIsUserInContentApprovalChain(cId, m_iCallerId)
            End If

            'resolve status, perform 1 step of action
            If ContentStatus = "S" Or ContentStatus = "M" Then
                'resolve should action while thinking about the approval type
                contentID = contentapprovals("CurrentUserID")
                contentapprovals = Nothing 'refresh
                ' The status collection is replaced by the approval state, so from here on its
                ' keys are ApprovalChainSizes, CurrentApprover, NextApprover, ChainIndex and the
                ' like.
                contentapprovals = pGetApprovalState(cId)
                minidCount = contentapprovals("ApprovalChainSizes")
                ' With an empty chain the caller checks are skipped and the code goes straight to
                ' final approval.
                If minidCount <> 0 Then
                    If Not needToStopPendingAction Then
                        If CStr(contentapprovals("CurrentApproverType")) = "User" Then
                            ' A caller who is neither the current user approver nor allowed by
                            ' ForceAll only triggers a message to that approver. The call then
                            ' throws for the submit-request type and returns False otherwise.
                            If Not (CLng(contentapprovals("CurrentApprover")) = m_iCallerId) And Not allowCheck Then
                                'caller is not the current approver: notify the approver
                                messageData.Add(cId, "ContentID")
                                messageData.Add(CLng(contentapprovals("CurrentApprover")), "NextApprover")
                                pApprove = pSendApprovalMessage(messageData, contentapprovals("CurrentApproverType"), comment)
                                If (state = "sunbmitrequest") Then
                                    strError = "com: caller not approver"
                                    Throw (New Exception(GetMessage(strError)))
                                Else
                                    Return False
                                End If
                            End If
                        Else
                            'get the usergroup members
                            If Not IsUserInUserGroup(CLng(contentapprovals("CurrentApprover"))) Then
                                'caller is not in the approving group: notify the approver
                                messageData.Add(cId, "ContentID")
                                messageData.Add(CLng(contentapprovals("CurrentApprover")), "NextApprover")
                                pApprove = pSendApprovalMessage(messageData, contentapprovals("CurrentApproverType"), comment)
                                If (state = "sunbmitrequest") Then
                                    strError = "com: caller not approver"
                                    Throw (New Exception(GetMessage(strError)))
                                Else
                                    Return False
                                End If
                            End If
                        End If
                    End If
                End If
                ' This is the final step when no next approver remains, or, under ForceAll, when
                ' the index has reached the chain size. For example, a chain size of 3 with
                ' ChainIndex 3 completes the chain.
                If (CStr(contentapprovals("NextApprover")).Length = 0) Or (allowCheck And (contentapprovals("ApprovalChainSizes") = contentapprovals("ChainIndex"))) Then
                    'get the final approver dig out gputing info
                    If ContentStatus = "M" Then
                        messageData.Add(m_iCallerId, "UserID")
                        messageData.Add(cId, "ContentID")
                        If (currentDateGMT <= DateTime.UtcNow) Or (currentDateGMT > DateTime.UtcNow) Then
                            'course is MPT in our case, final step in Delete 
                            messageData = cm.GetEditContent(cId)
                            pApprove = pDeleteContent(messageData)
                            If minidCount > 0 Then
                                RetVal = pNotifyApprovalComplete(contentID, cId, messageData) ' sends out the mail to author that the content is deleted
                            End If
                            Return False
                        Else
                            ' we're using ContentStatus = "I" since that's only the immediately following state, and doesn't pose a problem on recheck
                            RetVal = cm.SetContentPending(cId, "Delete")
                            If (RetVal = False) Then ' There is no state in the chain, Delete immdediately.	
                                If (minidCount > 0) Then
                                    RetVal = pNotifyApprovalComplete(contentID, cId, Nothing)
                                End If
                            End If
                            messageData = Nothing
                            cm = Nothing
                        End If
                    Else
                        ' Status "S" ends in publication, either now or as a pending publish.
                        messageData.Add(m_iCallerId, "UserID")
                        messageData.Add(cId, "ContentID")
                        Dim isLocalizable As Boolean = False
                        Dim objLocalizeData As BusinessObjects.Localization.ILocalizationObject = ObjectFactory.GetLocalizationObject(m_RequestInfo)
                        ' Localization is only considered when the caller passed contentData. Its
                        ' status is set first so the localization state is computed for this
                        ' approval.
                        If (contentData IsNot Nothing) Then
                            contentData.Status = ContentStatus
                            Dim contentLocalizationState As Localization.LocalizationState = objLocalizeData.GetContentLocalizationState(cId, contentData)
                            If (LocalizationState.Enabled = contentLocalizationState OrElse LocalizationState.TranslationAdded = contentLocalizationState) Then
                                isLocalizable = True
                                ' The object type stays 0 unless the content type is an asset
                                ' type, in which case it becomes ImageAsset.
                                lcmsObjTypeApprove = 0
                                If (EkConstants.IsAssetContentType(contentType, False)) Then
                                    lcmsObjTypeApprove = Localization.LocalizableCmsObjectType.ImageAsset
                                End If
                            End If
                        End If
                        'course is Published,
                        If (currentDateGMT <= DateTime.UtcNow) Then
                            Dim publishInfo As Collection = Nothing
                            ' publishInfo is read after this call, both for its end date and for
                            ' indexing.
                            RetVal = pPublish(cId, OriginalFolderID, publishInfo)

                            If (isLocalizable) Then
                                objLocalizeData.MarkReadyForTranslation(lcmsObjTypeApprove, cId, m_RequestInfo.ContentLanguage)
                            End If
                            ' Only content types 1 and 3 are XML-indexed after publishing.
                            If contentType = 1 Or contentType = 3 Then
                                xmlIndex.IndexDoc(cId, False, publishInfo)
                            End If
                            ' An end date whose calendar date is on or before today's UTC date
                            ' triggers the expired refresh. For example, an end date of today at
                            ' 23:00 with now at 10:00 gives the same date, so the refresh runs.
                            If (publishInfo("enddate") IsNot Nothing) Then
                                Dim dtEndDate As DateTime

                                dtEndDate = Convert.ToDateTime(publishInfo("enddate").ToString())
                                dtNow = DateTime.UtcNow
                                If (dtNow.Date >= dtEndDate.Date) Then
                                    RefreshSchedule("Expired")
                                End If
                            End If
                            ' When publishing returns False, non-1111 content notifies the author,
                            ' updates its workflow tasks and returns. The three task calls differ
                            ' only in their third argument, and the last one also passes True.
                            If (RetVal = False) Then
                                If (contentType <> 1111) Then
                                    If ((Convert.ToInt64(contentapprovals("ApprovalChainSizes")) > 0)) Then
                                        RetVal = pNotifyApprovalComplete(contentID, cId, Nothing)
                                    End If
                                    Dim task As EkTask
                                    task = New EkTask(m_RequestInfo)
                                    RetVal = task.UpdateStForUsrCntPrevSt(-1, cId, 1, 7, False)
                                    RetVal = task.UpdateStForUsrCntPrevSt(-1, cId, 2, 7, False)
                                    RetVal = task.UpdateStForUsrCntPrevSt(-1, cId, 5, 7, True)
                                    'No Startus Changed event once the wf task is deleted and the content publised
                                    Return False
                                End If
                            End If
                        Else
                            ' we're using ContentStatus = "P" since that's only the immediately following state, and doesn't pose a problem on recheck
                            RetVal = cm.SetContentPending(cId, "Publish")

                            If (isLocalizable) Then
                                objLocalizeData.MarkReadyForTranslation(lcmsObjTypeApprove, cId, m_RequestInfo.ContentLanguage)
                            End If

                            ' There is no state in the chain, publish immdediately.
                            If RetVal = False Then
                                ' Unlike the publish-now path, these task updates pass the
                                ' caller's ID and False for every call.
                                If ((Convert.ToInt64(contentapprovals("ApprovalChainSizes")) > 0)) Then
                                    RetVal = pNotifyApprovalComplete(contentID, cId, Nothing)
                                End If
                                Dim task As EkTask
                                task = New EkTask(m_RequestInfo)
                                RetVal = task.UpdateStForUsrCntPrevSt(m_iCallerId, cId, 1, 7, False)
                                RetVal = task.UpdateStForUsrCntPrevSt(m_iCallerId, cId, 2, 7, False)
                                RetVal = task.UpdateStForUsrCntPrevSt(m_iCallerId, cId, 5, 7, False)
                            End If
                            'Incase the content is scheduled call the method RefreshSchedule
                            dtNow = DateTime.UtcNow
                            ' The schedule is refreshed when go-live has not passed and falls
                            ' either on today's day number or on tomorrow's day number before
                            ' 02:00 UTC. For example, with now at 23:30 on the 14th, a go-live at
                            ' 01:15 on the 15th refreshes, while 03:00 on the 15th does not.
                            If ((dtNow <= currentDateGMT) And ((currentDateGMT.Day = dtNow.Day) Or ((currentDateGMT.Day = dtNow.AddDays(1).Day) And (currentDateGMT.Hour < 2)))) Then
                                RefreshSchedule("GoLive")
                            End If
                            ' RetVal here holds the result of the last call above: the final task
                            ' update if one ran, or else SetContentPending.
                            If RetVal = False Then
                                RetVal = cm.DeleteApprovalStatus(cId)
                            End If
                        End If
                    End If
                Else
                    'do the approval logic
                    messageData.Add(m_iCallerId, "UserID")
                    ' This is an intermediate approval. The caller is recorded as approved and the
                    ' chain advances by one to the next approver.
                    messageData.Add(cId, "ContentID")
                    messageData.Add("Update", "RequestType")
                    ' ApprovedIDs is a comma list: "12,40" with caller 57 becomes "12,40,57", and
                    ' an empty list becomes "57".
                    If (CStr(contentapprovals("ApprovedIDs")).Length = 0) Then
                        newApproverList = m_iCallerId
                    Else
                        newApproverList = CStr(contentapprovals("ApprovedIDs")) & "," & m_iCallerId
                    End If
                    messageData.Add(newApproverList, "ApprovedIDs")
                    ' Collection.Add throws on a duplicate key, so any existing NextApprover entry
                    ' is removed before the new one is added.
                    If Common.EkFunctions.DoesKeyExist(messageData, "NextApprover") Then
                        messageData.Remove("NextApprover")
                    End If
                    messageData.Add(CLng(contentapprovals("NextApprover")), "NextApprover")
                    messageData.Add(CStr(contentapprovals("NextApproverType")), "NextApproverType")
                    messageData.Add(CLng(contentapprovals("ChainIndex")) + 1, "ChainIndex")
                    ' The advanced state is saved before the next approver is messaged, so the
                    ' message goes out for the saved chain index.
                    RetVal = cm.SetApprovalStatev2_0(messageData)
                    RetVal = pSendApprovalMessage(messageData, contentapprovals("NextApproverType"), comment)
                End If
            Else
                ' Any status other than "S" or "M" cannot be approved and raises the localized
                ' error.
                strError = "com: incorrect state for call"
                Throw (New Exception(GetMessage(strError)))
            End If

            ' Every path that completes normally returns False, including the early returns above.
            Return False

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' References are cleared on every exit, including after an exception.
            contentapprovals = Nothing
            messageData = Nothing
            cm = Nothing
        End Try

    End Function

#End Region

#Region "Methods - Public submit/delete"

    Public Function SubmitForPublicationv2_0(ByVal cId As Long, ByVal FID As Long, Optional ByVal firstLink As String = "") As Boolean
        ' Forwards with -1 as the old folder.
        SubmitForPublicationv2_0(cId, FID, -1, firstLink)
    End Function

    Public Function SubmitForPublicationv2_0(ByVal cId As Long, ByVal FID As Long, ByVal oldFolder As Long, Optional ByVal firstLink As String = "") As Boolean
        Dim contentType As Long = 1

        ' The content type picks the handler: 1111 goes to threadeddiscussionSubmitBehavior, 3333
        ' to the catalog entry's Publish, and every other type to submitBehavior.
        contentType = GetContentType(cId)
        Select Case contentType
            Case 1111
                threadeddiscussionSubmitBehavior.Submit(cId, FID, oldFolder, firstLink, Nothing)
            Case 3333
                Jallavik.Cms.ObjectFactory.GetCatalogEntry(m_RequestInfo).Publish(cId, FID, oldFolder, firstLink, Nothing)
            Case Else
                submitBehavior.Submit(cId, FID, oldFolder, firstLink, Nothing)
        End Select

    End Function

    ''' <summary>
    ''' cId may be a single ID or a comma-separated list such as "10,11", and each ID is deleted in
    ''' turn.
    ''' </summary>
    Public Function SubmitForDeletev2_0(ByVal cId As String, ByVal FID As Long) As Boolean

        Dim tmpColl As New Collection
        Dim id() As String
        Dim index As Long
        Dim strError As String
        Dim contentType As Long = 1
        Dim eventException As New Cms.Exceptions.EventCancelledException()
        Dim committedExceptionMessage As String = String.Empty

        Try

            ''''''permissions check

            If InStr(1, cId, ",") Then
                ' The permission check only runs for a list. It passes for an admin, an
                ' Administrator role member, or a user with folder delete permission in the
                ' current language, and otherwise throws.
                If Not IsAllowed(0, 0, "users", "IsAdmin", 0) Then
                    If (Not (IsARoleMember(EkEnumeration.CmsRoleIds.Administrator, m_iCallerId, False))) Then
                        If Not (IsAllowed(FID, m_RequestInfo.ContentLanguage, "folder", "delete", 0)) Then
                            strError = "com: user does not have permission"
                            Throw (New Exception(GetMessage(strError)))
                        End If
                    End If
                End If
            End If
            id = Split(cId, ",")
            For index = LBound(id) To UBound(id)
                Try
                    ' Catalog entries, email-archive content and all other content are each
                    ' deleted through their own object.
                    contentType = GetContentType(id(index))
                    If contentType = 3333 Then
                        Jallavik.Cms.ObjectFactory.GetCatalogEntry(m_RequestInfo).Delete(id(index), Nothing)
                    ElseIf GetContentSubType(id(index)) = EkEnumeration.CMSContentSubtype.EmailArchive Then
                        Jallavik.Cms.ObjectFactory.GetWebEventManager(m_RequestInfo).Delete(id(index))
                    Else
                        Me.deleteBehavior.Delete(id(index), Nothing)
                    End If
                Catch ex As Cms.Exceptions.EventCancelledException
                    ' A cancelled delete of a single ID is rethrown at once. For a list, the loop
                    ' carries on, keeps the last cancellation, and appends its message with a "<br
                    ' />" separator.
                    If (id.Length = 1) Then
                        Throw ex
                    End If
                    eventException = ex
                    committedExceptionMessage &= ex.Message & "<br />"
                End Try
            Next
            ' A non-empty StrategyName marks that at least one delete was cancelled. A single
            ' combined exception is then raised with the collected messages, the last
            ' cancellation's strategy and event names, and the full ID list.
            If (Not String.IsNullOrEmpty(eventException.StrategyName)) Then
                Throw New Cms.Exceptions.EventCancelledException(committedExceptionMessage, eventException.StrategyName, eventException.EventName, cId)
            End If

        Catch ex As Exception
            ' Permission failures, the combined cancellation and any other error all pass through
            ' EkException.ThrowException.
            EkException.ThrowException(ex)
        Finally
        End Try

    End Function

#End Region

End Class
