' Sends "request for approval" e-mails for a content item and runs go-live checks on a single
' content item. pSendApprovalMessage reads the content's status row and builds two links: one on
' the request host and one on the production or staging domain. It then builds a dash-separated
' approver list with the current approver in brackets, and fills the message template's @app...@
' placeholders. The result goes through peMailUserMessage either to each member of a user group or
' to one user. peMailUserMessageV_2 sends only when site messaging is on and a system address is
' set. The CheckGoLive overloads load the content row and pass its ContentStatus and GoLive values
' to pCheckGoLive.
#Region "Imports"
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Site
Imports Jallavik.Cms.Community
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Workarea
Imports Jallavik.Cms.Framework.Organization
Imports System.Web
Imports Jallavik.Cms.Interfaces

#End Region

Partial Public Class EkContent : Implements Jallavik.Cms.DataIO.IPermission

#Region "Member Variables"
#End Region
#Region "Private Methods"

    ''' <summary>
    ''' cNext must supply "ContentID" and, on the non-advanced-workflow paths, "NextApprover". The
    ''' uType value "UserGroup" mails every member of the group; workflow data can overwrite uType
    ''' before that choice is made. A non-empty comment replaces the stored CurrentComment in the
    ''' body. Errors go to EkException.ThrowException.
    ''' </summary>
    Private Function pSendApprovalMessage(ByVal cNext As Collection, ByVal uType As String, Optional ByVal comment As String = "") As Boolean
        Dim rdr As EkContentRW
        Dim row As Collection
        Dim EMailAddr As Collection
        Dim ContentTable As Collection
        Dim LinkTable As New Collection
        Dim TemplateTable As TemplateData
        Dim SubMsg As String = ""
        Dim message As String
        Dim ContentRow As Collection
        Dim contentArray As New Collection

        Dim ApprovalsArray As New Collection
        Dim approval As New Collection
        Dim subj As String
        Dim body As String
        Dim detail As String
        Dim ubo As New EkUserRW(m_RequestInfo)
        Dim productionLink As String = ""
        Dim productionLinkBodyContentLink As String = ""
        Dim crlfBody As String
        ' Set once the first row flagged CurrentApprover has been bracketed, so that at most one
        ' name in the list gets brackets on the flag-based paths.
        Dim dummy As Boolean = False

        Try
            Dim approver As Collection = Nothing

            dummy = False
            rdr = New EkContentRW(m_RequestInfo)
            ' This row supplies the domains, folder, content type, asset id and version, editor
            ' names, title, stored comment and last edit date used throughout the message.
            ContentRow = rdr.GetContentStatus(CLng(cNext("ContentID")))

            'append a slash to the end of content link if there is none
            If EkFunctions.DoesKeyExist(ContentRow, "ProductionDomain") Then
                ' A staging request uses StagingDomain instead. A trailing slash is ensured by
                ' appending "/" and collapsing "//": "cms.test" gives "cms.test/", and "cms.test/"
                ' gives "cms.test//" and then "cms.test/".
                productionLink = ContentRow("ProductionDomain")
                If m_RequestInfo.IsStaging Then
                    productionLink = ContentRow("StagingDomain")
                End If
                If (productionLink <> String.Empty) Then
                    productionLink = (productionLink & "/").Replace("//", "/")
                End If
            End If

            SubMsg = GetFolderPath(ContentRow("FolderID"))
            ' A mail format of "Text" or "0" uses CRLF line breaks in the body; any other value is
            ' treated as HTML and uses <br>.
            If (m_RequestInfo.MailFormat = "Text" Or m_RequestInfo.MailFormat = "0") Then
                crlfBody = vbCrLf
            Else
                crlfBody = "<br>"
            End If

            ' This value is the first part of every link built below, for both the host link and
            ' the domain link.
            Dim type As String = EkFunctions.TellaraGetHttpType(m_RequestInfo)
            Dim hostPort As String

            ' The port is appended only when it is not "80"; for example "8080" becomes ":8080"
            ' after the host URL.
            If (m_RequestInfo.HostPort <> "80") Then
                hostPort = ":" & m_RequestInfo.HostPort
            Else
                hostPort = ""
            End If

            ' Content types 2 and 4 are looked up under the "forms" library; all other types are
            ' looked up under "quicklinks". The first item found, if any, drives the link.
            If ContentRow("ContentType") = 2 Or ContentRow("ContentType") = 4 Then
                LinkTable = rdr.GetLibItemByContentAndParentv2_0("forms", CLng(cNext("ContentID")), CLng(ContentRow("FolderID")))
            Else
                LinkTable = rdr.GetLibItemByContentAndParentv2_0("quicklinks", CLng(cNext("ContentID")), CLng(ContentRow("FolderID")))
            End If
            Dim approvalLink As String
            Dim approvalLinkBodyContentLink As String

            If LinkTable.Count Then
                ' An asset library item links to downloadasset.aspx with the row's AssetID and
                ' AssetVersion. Any other item links to its library file name, with spaces written
                ' as %20.
                If (LinkTable(1)("ContentType") = EkEnumeration.CMSContentType.Assets) Then
                    approvalLink = type & m_RequestInfo.HostUrl & hostPort & m_RequestInfo.SitePath & "assetmanagement/downloadasset.aspx?id=" & ContentRow("AssetID") & "&LangType=" & _
                                            m_RequestInfo.ContentLanguage & "&version=" & ContentRow("AssetVersion")

                    approvalLinkBodyContentLink = type & productionLink & "assetmanagement/downloadasset.aspx?id=" & ContentRow("AssetID") & "&LangType=" & _
                                            m_RequestInfo.ContentLanguage & "&version=" & ContentRow("AssetVersion")
                Else

                    approvalLink = type & m_RequestInfo.HostUrl & hostPort & m_RequestInfo.SitePath & Replace(LinkTable(1)("LibraryFilename"), " ", "%20")
                    approvalLinkBodyContentLink = type & productionLink & Replace(LinkTable(1)("LibraryFilename"), " ", "%20")

                End If

                ' LangType is joined with "&" when the link already has a query string and with
                ' "?" otherwise; for example "page.aspx" becomes "page.aspx?LangType=1033".
                If (InStr(approvalLink, "?") > 0) Then
                    approvalLink = approvalLink & "&LangType=" & m_RequestInfo.ContentLanguage
                    approvalLinkBodyContentLink = approvalLinkBodyContentLink & "&LangType=" & m_RequestInfo.ContentLanguage
                Else
                    approvalLink = approvalLink & "?LangType=" & m_RequestInfo.ContentLanguage

                    approvalLinkBodyContentLink = approvalLinkBodyContentLink & "?LangType=" & m_RequestInfo.ContentLanguage
                End If
            Else
                ' With no library item, types 2 and 4 use the folder's template file with ekfrm
                ' set to the content id, which requires the folder to return a template. Other
                ' types fall back to the asset download link.
                TemplateTable = Nothing
                TemplateTable = rdr.GetTemplateByFolderId(CLng(ContentRow("FolderID")))
                If ContentRow("ContentType") = 2 Or ContentRow("ContentType") = 4 Then
                    approvalLink = type & m_RequestInfo.HostUrl & hostPort & m_RequestInfo.SitePath & Replace(TemplateTable.FileName, " ", "%20") & "?ekfrm=" & CLng(cNext("ContentID"))

                    approvalLinkBodyContentLink = type & productionLink & Replace(TemplateTable.FileName, " ", "%20") & "?ekfrm=" & CLng(cNext("ContentID"))
                Else

                    approvalLink = type & m_RequestInfo.HostUrl & hostPort & m_RequestInfo.SitePath & "assetmanagement/downloadasset.aspx?id=" & ContentRow("AssetID") & "&LangType=" & _
                                            m_RequestInfo.ContentLanguage & "&version=" & ContentRow("AssetVersion")

                    approvalLinkBodyContentLink = type & productionLink & "assetmanagement/downloadasset.aspx?id=" & ContentRow("AssetID") & "&LangType=" & _
                                            m_RequestInfo.ContentLanguage & "&version=" & ContentRow("AssetVersion")

                End If

                If (InStr(approvalLink, "?") > 0) Then
                    approvalLink = approvalLink & "&LangType=" & m_RequestInfo.ContentLanguage
                    approvalLinkBodyContentLink = approvalLinkBodyContentLink & "&LangType=" & m_RequestInfo.ContentLanguage
                Else
                    approvalLink = approvalLink & "?LangType=" & m_RequestInfo.ContentLanguage
                    approvalLinkBodyContentLink = approvalLinkBodyContentLink & "?LangType=" & m_RequestInfo.ContentLanguage
                End If
            End If

            Dim contentInfo As Collection = New Collection

            contentInfo = rdr.GetContentByID(CLng(cNext("ContentID")), False, False, True)
            Dim approvalMethod As String
            ' An ApprovalMethod of 0 reads "Do Not Force All Approvers"; any other value reads
            ' "Force All Approvers".
            If contentInfo("ApprovalMethod") = 0 Then
                approvalMethod = "Do Not Force All Approvers"
            Else
                approvalMethod = "Force All Approvers"
            End If

            'append CMS mode to query string so now shows Preview in title bar when user clicks ht email link
            If contentInfo("Published") = 0 Then
                ' "&" is always correct here because the LangType step above has already given
                ' both links a query string.
                approvalLink = approvalLink & "&cmsMode=Preview"
                approvalLinkBodyContentLink = approvalLinkBodyContentLink & "&cmsMode=Preview"
            End If

            If (approvalLink.Length > 0) Then
                ' Both links become anchors with CRLF before and the format's line break after.
                ' The anchor markup is added in text format as well.
                approvalLink = vbCrLf & "<a href=""" & approvalLink & """>" & approvalLink & "</a> " & crlfBody
                approvalLinkBodyContentLink = vbCrLf & "<a href=""" & approvalLinkBodyContentLink & """>" & approvalLinkBodyContentLink & "</a> " & crlfBody
            End If
            ' Ordered approver rows; the branches below read Name, CurrentApprover, ID and
            ' ApproverType from them by 1-based index or in order.
            contentArray = pGetCurrentApprovalInfoByIDv1_1(CLng(cNext("ContentID")))
            Dim approvers As String = ""
            Dim currentLanguageID As Long = 0
            Dim workflowContentID As Long = 0
            Dim nextApproverID As Long = 0
            ' Inherited 1 looks the workflow definition up by InheritedFrom with content id 0, and
            ' Inherited 0 uses the FolderID and this content id. Any other value leaves both ids
            ' at 0.
            If CInt(contentInfo("Inherited")) = 1 Then
                ' we're inheriting
                currentLanguageID = contentInfo("InheritedFrom")
                workflowContentID = 0
            ElseIf CInt(contentInfo("Inherited")) = 0 Then
                currentLanguageID = contentInfo("FolderID")
                workflowContentID = CLng(cNext("ContentID"))
            End If

            ' Each approver adds "-" and then its name, with the current one in brackets; for
            ' example names A, B and C with current order 2 give "-A-[B]-C".
            If (rdr.IsAdvancedWorkflowInstanceActiveandEscalated(CLng(cNext("ContentID")), m_RequestInfo.ContentLanguage, False)) Then
                If (contentArray.Count) Then
                    ' The instance approver's ApprovalOrder is matched against the 1-based loop
                    ' index. A UserType of 1 switches mailing to the group named by UserId.
                    approver = rdr.GetContentWorkflowGetInstanceApprover(CLng(cNext("ContentID")), m_RequestInfo.ContentLanguage, True)
                    If (approver.Count) Then
                        For i As Integer = 1 To contentArray.Count
                            approvers = approvers & "-"
                            If (i = CInt(approver("ApprovalOrder"))) Then
                                approvers = approvers & "[" & contentArray(i)("Name") & "]"
                            Else
                                approvers = approvers & contentArray(i)("Name")
                            End If
                        Next i
                        If (CInt(approver("UserType")) = 1) Then
                            uType = "UserGroup"
                        End If
                        nextApproverID = approver("UserId")
                    Else
                        ' With no instance approver, the first row flagged CurrentApprover is
                        ' bracketed and the recipient comes from cNext.
                        For Each row In contentArray
                            approvers = approvers & "-"
                            If ((row("CurrentApprover") And dummy = False)) Then
                                dummy = True
                                approvers = approvers & "[" & row("Name") & "]"
                            Else
                                approvers = approvers & row("Name")
                            End If
                        Next
                        nextApproverID = CLng(cNext("NextApprover"))
                    End If
                End If
            Else
                ' When an advanced workflow definition is active, the first approver is always
                ' bracketed and always becomes the recipient, and its ApproverType replaces uType.
                ' This needs at least one approver row, or contentArray(1) fails.
                If (rdr.IsAdvancedWorkflowDefActive(workflowContentID, currentLanguageID)) Then
                    For i As Integer = 1 To contentArray.Count
                        approvers = approvers & "-"
                        If (i = 1) Then
                            approvers = approvers & "[" & contentArray(i)("Name") & "]"
                        Else
                            approvers = approvers & contentArray(i)("Name")
                        End If
                    Next
                    nextApproverID = contentArray(1)("ID")
                    uType = contentArray(1)("ApproverType")
                Else
                    For Each row In contentArray
                        approvers = approvers & "-"
                        If ((row("CurrentApprover") And dummy = False)) Then
                            dummy = True
                            approvers = approvers & "[" & row("Name") & "]"
                        Else
                            approvers = approvers & row("Name")
                        End If
                    Next
                    nextApproverID = CLng(cNext("NextApprover"))
                End If
            End If
            ' Drops the leading "-", turning "-A-[B]-C" into "A-[B]-C". At least one name is
            ' required, since an empty list passes a length of -1, which Right rejects with an
            ' exception.
            approvers = Right(approvers, Len(approvers) - 1)

            ' The group path sends one e-mail per member; the subject sent is message, and subj is
            ' not used afterwards.
            If (uType = "UserGroup") Then
                EMailAddr = ubo.GetUsersByGroupv2_0(nextApproverID, "username")
                For Each row In EMailAddr
                    ' The last edit date is rendered in each recipient's own time zone, so the
                    ' body is rebuilt for every member.
                    detail = GetTimezonedDateTimeByUser(row("UserID"), ContentRow("CurrentLastEditDate"))
                    message = GetMessage("email subject: request for approval")
                    subj = GetMessage("email subject: request for approval")
                    body = Replace(m_refMsg.GetMessage("email body: request for approval"), "@appContentTitle@", ContentRow("ContentTitle"))
                    body = Replace(body, "@appCRLF@", crlfBody)
                    body = Replace(body, "@appSubmitterFirstName@", ContentRow("CurrentEditorFName"))
                    body = Replace(body, "@appSubmitterLastName@", ContentRow("CurrentEditorLName"))
                    body = Replace(body, "@appFolderPath@", SubMsg)
                    body = Replace(body, "@appSubmitterDateTime@", detail)
                    body = Replace(body, "@appSubmittedDateTime@", detail)
                    body = Replace(body, "@appApprovalList@", approvers)
                    ' An explicit comment takes precedence over the comment stored on the content.
                    If String.IsNullOrEmpty(comment) Then
                        body = Replace(body, "@appComment@", ContentRow("CurrentComment"))
                    Else
                        body = Replace(body, "@appComment@", comment)
                    End If
                    body = Replace(body, "@appApprovalMethod@", approvalMethod)
                    ' When a production or staging domain is known, the domain link is used;
                    ' otherwise the request-host link is used.
                    If (productionLink = String.Empty) Then
                        body = Replace(body, "@appContentLink@", approvalLink)
                    Else
                        body = Replace(body, "@appContentLink@", approvalLinkBodyContentLink)
                    End If
                    peMailUserMessage(row("UserID"), body, message)
                Next
            Else
                message = GetMessage("email subject: request for approval")
                subj = GetMessage("email subject: request for approval")
                body = Replace(m_refMsg.GetMessage("email body: request for approval"), "@appContentTitle@", ContentRow("ContentTitle"))
                body = Replace(body, "@appCRLF@", crlfBody)
                body = Replace(body, "@appSubmitterFirstName@", ContentRow("CurrentEditorFName"))
                body = Replace(body, "@appSubmitterLastName@", ContentRow("CurrentEditorLName"))
                body = Replace(body, "@appFolderPath@", SubMsg)
                ' On the single-recipient path the date is shown in the next approver's time zone.
                detail = GetTimezonedDateTimeByUser(nextApproverID, ContentRow("CurrentLastEditDate"))
                body = Replace(body, "@appSubmitterDateTime@", detail)
                body = Replace(body, "@appSubmittedDateTime@", detail)
                body = Replace(body, "@appApprovalList@", approvers)

                If String.IsNullOrEmpty(comment) Then
                    body = Replace(body, "@appComment@", ContentRow("CurrentComment"))
                Else
                    body = Replace(body, "@appComment@", comment)
                End If

                body = Replace(body, "@appApprovalMethod@", approvalMethod)
                If (productionLink = String.Empty) Then
                    body = Replace(body, "@appContentLink@", approvalLink)
                Else
                    body = Replace(body, "@appContentLink@", approvalLinkBodyContentLink)
                End If
                ' The send result is ignored; whether mail actually goes out is decided inside
                ' peMailUserMessageV_2.
                peMailUserMessage(nextApproverID, body, message)
            End If

            ' Returns False whenever it finishes without an exception, so callers cannot use the
            ' result to tell whether mail was sent.
            Return False
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ContentRow = Nothing
            ContentTable = Nothing
            row = Nothing
            EMailAddr = Nothing
            LinkTable = Nothing
            contentArray = Nothing
            approval = Nothing
        End Try
    End Function

#End Region

#Region "Public Methods"

    ' mails a message to a user 
    Public Function peMailUserMessage(ByVal UserID As Long, ByVal body As String, ByVal subject As String) As Boolean
        ' Passes forceSend as False, so a user's DisableMsg setting is honoured. No value is
        ' assigned, so this function returns the default False.
        peMailUserMessageV_2(UserID, body, subject, False)
    End Function

    ' mails a message to a user that is passed as a parameter
    Public Function peMailUserMessageV_2(ByVal UserID As Long, ByVal body As String, ByVal subject As String, Optional ByVal forceSend As Boolean = False) As Boolean
        Dim mailer As EkMailService
        Dim EMailAddr As Collection
        Dim vars As System.Collections.Hashtable
        Dim ubo As New EkUserRW(m_RequestInfo)
        Dim sbo As New EkSite(m_RequestInfo)
        Try
            Dim rdr As EkContentRW = New EkContentRW(m_RequestInfo)

            vars = sbo.GetSiteVariables()
            ' A non-zero length of SystemEmail counts as true, and this address becomes the
            ' sender.
            If CBool(vars("EnableMessaging")) And Len(vars("SystemEmail")) Then
                mailer = New EkMailService(m_RequestInfo)
                If (IsReference(mailer)) Then
                    EMailAddr = ubo.GetUserByID(UserID, False, False)
                    If EMailAddr.Count Then
                        ' Only EmailAddr1 is used, and an empty address is never mailed, even when
                        ' forceSend is True.
                        If (Not (CBool(EMailAddr("DisableMsg"))) Or forceSend) And CStr(EMailAddr("EmailAddr1")) <> "" Then
                            mailer.MailFrom = vars("SystemEmail")
                            mailer.MailTo = EMailAddr("EmailAddr1")
                            mailer.MailSubject = subject
                            mailer.MailBodyText = body
                            mailer.SendMail()
                        End If
                    End If
                End If
            End If
            ' Returns False after both a send and a skip.
            Return False
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            mailer = Nothing
            EMailAddr = Nothing
            vars = Nothing
        End Try
    End Function

    ''' <summary>
    ''' NOTE: needs to get content before rotate.
    ''' Rotates a piece of content that will go live in the future (Language not specified)
    ''' </summary>
    ''' <param name="id"></param>
    ''' <remarks></remarks>
    Public Sub CheckGoLive(ByVal id As Long)
        Dim info As Collection
        Dim rdr As EkContentRW

        info = New Collection
        Try
            'NOTE: needs to get content before rotate.
            rdr = New EkContentRW(m_RequestInfo)

            ' The row fetched here supplies ContentStatus and GoLive, which pCheckGoLive receives
            ' together with the id.
            info = rdr.GetContentToShow(id)

            ' check if these have passed
            pCheckGoLive(info("ContentStatus"), id, info("GoLive"))
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            info = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' NOTE: needs to get content before rotate.
    ''' Rotates a piece of content that will go live in the future (Language, subType specified)
    ''' </summary>
    ''' <param name="id"></param>
    ''' <param name="subType"></param>
    ''' <remarks></remarks>
    Public Sub CheckGoLive(ByVal id As Long, ByVal subType As EkEnumeration.CMSContentSubtype)
        Dim info As Collection
        Dim rdr As EkContentRW

        info = New Collection
        Try
            rdr = New EkContentRW(m_RequestInfo)

            ' Identical to the overload above except that the content row is looked up with the
            ' given subtype.
            info = rdr.GetContentToShow(id, subType)
            pCheckGoLive(info("ContentStatus"), id, info("GoLive"))
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            info = Nothing
        End Try
    End Sub
#End Region
End Class
