' Sends workflow notification emails about content approval outcomes for the EkContent class. Each
' method loads a content record as a Collection and picks a message template through GetMessage.
' It then replaces the @app...@ tokens with record values, builds an absolute link to the content,
' and mails the result through peMailUserMessage. Line breaks are CRLF or "<br>", depending on the
' request's mail format.
Imports System.Data.Common
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Helper
Imports Jallavik.Cms.Extensibility.Events
Imports Jallavik.Cms.Workarea
Imports Jallavik.Cms.Framework.Events
Imports Jallavik.Cms.Events
Imports ekFunc = Jallavik.Cms.Common.EkFunctions

Partial Public Class EkContent

    ''' <summary>
    ''' Status "A" or "P" produces a change notice mailed to OwnerId. Any other status produces a
    ''' deletion notice mailed to the calling user, m_iCallerId. Passing cCont reuses an
    ''' already-loaded record and skips the database read. Returns False on this path.
    ''' </summary>
    Private Function pNotifyApprovalComplete(ByVal OwnerId As Long, ByVal RequestID As Long, Optional ByRef cCont As Collection = Nothing) As Boolean
        Dim dtr As Jallavik.Cms.DataIO.EkContentRW
        Dim fldr As Collection
        Dim cSubject, cMailContent, cNewline, sLink, sHost As String
        Dim strReplaceWith As String
        sLink = ""
        sHost = ""
        Try
            dtr = New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)

            ' A MailFormat of "Text" or "0" is treated as plain text and gets CRLF. Every other
            ' value is treated as HTML. The chosen break replaces the @appCRLF@ token.
            If (m_RequestInfo.MailFormat = "Text") Or (m_RequestInfo.MailFormat = "0") Then
                cNewline = Chr(13) & Chr(10)
            Else
                cNewline = "<br>"
            End If

            ' The record is read only when the caller supplied none. The last flag is True here,
            ' unlike the other reads.
            If IsNothing(cCont) Then
                fldr = dtr.GetContentByID(RequestID, False, False, True)
            Else
                fldr = cCont
            End If
            Dim goLive As Object = fldr("GoLive")
            ' A GoLive value of only whitespace is reset to Nothing before the date tests below.
            ' DBNull is left as it is.
            If Not IsNothing(goLive) AndAlso Not IsDBNull(goLive) AndAlso CType(goLive, String).Trim().Length = 0 Then goLive = Nothing

            ' Uses And, not AndAlso, so both status comparisons are always evaluated.
            If (fldr("ContentStatus") <> "A") And (fldr("ContentStatus") <> "P") Then
                ' A GoLive that is still later than the current UTC time counts as scheduled. In
                ' that case the "approved" template is used, with the date formatted as
                ' day-month-year plus time. Otherwise the "has been deleted" template is used.
                If Not IsDBNull(fldr("GoLive")) AndAlso Len(fldr("GoLive")) > 0 And ekFunc.ReadDbDate(goLive) > Date.UtcNow Then
                    cSubject = GetMessage("email subject: content deletion approved")
                    cMailContent = Replace(Replace(GetMessage("email body: content deletion approved"), "@appContentTitle@", fldr("ContentTitle")), "@appDeletionDateTime@", Format(ekFunc.ReadDbDate(fldr("GoLive")), "dd-MMM-yyyy HH:mm:ss tt"))
                Else
                    cSubject = GetMessage("email subject: content has been deleted")
                    cMailContent = Replace(GetMessage("email body: content has been deleted"), "@appContentTitle@", fldr("ContentTitle"))
                End If
                cMailContent = Replace(cMailContent, "@appCRLF@", cNewline)
                ' Deletion notices go to the user making this call, not to OwnerId.
                peMailUserMessage(m_iCallerId, cMailContent, cSubject)
            Else
                ' Same scheduled-versus-immediate test as the deletion branch, using the change
                ' templates and the @appChangeDateTime@ token.
                If Not IsDBNull(fldr("GoLive")) AndAlso Len(fldr("GoLive")) > 0 And ekFunc.ReadDbDate(goLive) > Date.UtcNow Then
                    cSubject = GetMessage("email subject: content changes approved")
                    cMailContent = Replace(Replace(GetMessage("email body: content changes approved"), "@appContentTitle@", fldr("ContentTitle")), "@appChangeDateTime@", Format(ekFunc.ReadDbDate(fldr("GoLive")), "dd-MMM-yyyy HH:mm:ss tt"))
                Else
                    cSubject = GetMessage("email subject: content has been changed")
                    cMailContent = Replace(GetMessage("email body: content has been changed"), "@appContentTitle@", fldr("ContentTitle"))
                End If

                ' Add the link to the content
                sLink = QualifyForDomainURL(m_RequestInfo.HostUrl, fldr("StagingDomain"), fldr("ProductionDomain"), m_RequestInfo.SitePath, fldr("Quicklink"))
                ' QualifyForDomainURL may already return a full URL. Only a link without "://"
                ' gets a scheme and host prefix. HostPort is appended verbatim right after HostUrl
                ' unless it is the protocol default. For example, with HTTPS on and port "8443"
                ' the port is added, but with port "443" it is left out.
                If sLink.IndexOf("://") = -1 Then
                    If (m_RequestInfo.HttpsProtocol.ToLower() = "on") Then
                        sHost = ekFunc.TellaraGetHttpType(m_RequestInfo)
                        sHost += m_RequestInfo.HostUrl
                        If (m_RequestInfo.HostPort <> "443") Then
                            sHost += m_RequestInfo.HostPort
                        End If
                    Else
                        sHost = ekFunc.TellaraGetHttpType(m_RequestInfo)
                        sHost += m_RequestInfo.HostUrl
                        If (m_RequestInfo.HostPort <> "80") Then
                            sHost += m_RequestInfo.HostPort
                        End If
                    End If
                    sLink = sHost & sLink
                End If

                ' Optional fields are checked with DoesKeyExist. If a key is absent, its token
                ' stays in the text unchanged.
                If ekFunc.DoesKeyExist(fldr, "EditorFName") Then
                    cMailContent = Replace(cMailContent, "@appSubmitterFirstName@", fldr("EditorFName"))
                End If
                If ekFunc.DoesKeyExist(fldr, "EditorLName") Then
                    cMailContent = Replace(cMailContent, "@appSubmitterLastName@", fldr("EditorLName"))
                End If
                If ekFunc.DoesKeyExist(fldr, "FolderID") Then
                    cMailContent = Replace(cMailContent, "@appFolderPath@", GetFolderPath(fldr("FolderID")))
                End If
                If ekFunc.DoesKeyExist(fldr, "LastEditDate") Then
                    ' The edit date is converted to OwnerId's time zone. Both spellings of the
                    ' submitted-time token get the same value.
                    strReplaceWith = GetTimezonedDateTimeByUser(OwnerId, CDate(fldr("LastEditDate")))
                    cMailContent = Replace(cMailContent, "@appSubmitterDateTime@", strReplaceWith)
                    cMailContent = Replace(cMailContent, "@appSubmittedDateTime@", strReplaceWith)
                End If
                If ekFunc.DoesKeyExist(fldr, "Comment") Then
                    cMailContent = Replace(cMailContent, "@appComment@", fldr("Comment"))
                End If
                ' Replace with Relative Path
                cMailContent = cMailContent.Replace("@appContentLink@", sLink)
                ' CRLF substitution runs after all other replacements. Any @appCRLF@ that appears
                ' inside inserted values is therefore converted too.
                cMailContent = Replace(cMailContent, "@appCRLF@", cNewline)
                peMailUserMessage(OwnerId, cMailContent, cSubject)
            End If
            Return False
        Catch ex As Exception
            ' Callers receive a plain Exception that carries only the original message text.
            Throw (New Exception(ex.Message))
        Finally
            dtr = Nothing
            fldr = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds a decline notice from the edit version of the content, the caller's first and last
    ''' name, and Reason. By default it goes to the content's UserID. If an advanced workflow
    ''' instance is active and escalated, it goes to the current approver instead. Returns False on
    ''' the normal path.
    ''' </summary>
    Friend Function pDeclineApprovalRequest(ByVal RequestID As Long, Optional ByVal Reason As String = "") As Boolean
        Dim dtr As Jallavik.Cms.DataIO.EkContentRW
        Dim fldr, actuser, thedata, trow, RSCol As Collection
        Dim cSubject, cMailContent, cNewline, sLink, sHost As String
        Dim dtu As New Jallavik.Cms.DataIO.EkUserRW(m_RequestInfo)
        sLink = ""
        sHost = ""
        Try
            dtr = New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
            thedata = dtr.GetEditContent(RequestID)
            actuser = dtu.GetUserByID(m_iCallerId, False, False)
            If (m_RequestInfo.MailFormat = "Text") Or (m_RequestInfo.MailFormat = "0") Then
                cNewline = Chr(13) & Chr(10)
            Else
                cNewline = "<br>"
            End If
            cSubject = GetMessage("email subject: approval request declined")
            ' Replacements run inside-out in this order: title, decliner first name, decliner last
            ' name, reason, then CRLF. Here CRLF is substituted before the submitter fields below,
            ' unlike in pNotifyApprovalComplete.
            cMailContent = Replace(Replace(Replace(Replace(Replace(GetMessage("email body: approval request declined"), "@appContentTitle@", thedata("ContentTitle")), "@appDeclinerFirstName@", actuser("FirstName")), "@appDeclinerLastName@", actuser("LastName")), "@appDeclinerReason", Reason), "@appCRLF@", cNewline)
            If ekFunc.DoesKeyExist(thedata, "EditorFName") Then
                cMailContent = Replace(cMailContent, "@appSubmitterFirstName@", thedata("EditorFName"))
            End If
            If ekFunc.DoesKeyExist(thedata, "EditorLName") Then
                cMailContent = Replace(cMailContent, "@appSubmitterLastName@", thedata("EditorLName"))
            End If
            If ekFunc.DoesKeyExist(thedata, "FolderID") Then
                cMailContent = Replace(cMailContent, "@appFolderPath@", GetFolderPath(thedata("FolderID")))
            End If
            If ekFunc.DoesKeyExist(thedata, "LastEditDate") Then
                ' The edit date is formatted with a fixed pattern and no time-zone conversion. In
                ' pNotifyApprovalComplete it is converted to the owner's zone.
                cMailContent = Replace(cMailContent, "@appSubmitterDateTime@", Format(thedata("LastEditDate"), "dd-MMM-yyyy HH:mm:ss tt"))
                cMailContent = Replace(cMailContent, "@appSubmittedDateTime@", Format(thedata("LastEditDate"), "dd-MMM-yyyy HH:mm:ss tt"))
            End If
            If ekFunc.DoesKeyExist(thedata, "Comment") Then
                cMailContent = Replace(cMailContent, "@appComment@", thedata("Comment"))
            End If

            ' Add the link to the content
            sLink = QualifyForDomainURL(m_RequestInfo.HostUrl, thedata("StagingDomain"), thedata("ProductionDomain"), m_RequestInfo.SitePath, thedata("Quicklink"))
            ' Same host-prefixing rule as pNotifyApprovalComplete. A link that lacks "://" gets
            ' the scheme, HostUrl and any non-default HostPort.
            If sLink.IndexOf("://") = -1 Then
                If (m_RequestInfo.HttpsProtocol.ToLower() = "on") Then
                    sHost = ekFunc.TellaraGetHttpType(m_RequestInfo)
                    sHost += m_RequestInfo.HostUrl
                    If (m_RequestInfo.HostPort <> "443") Then
                        sHost += m_RequestInfo.HostPort
                    End If
                Else
                    sHost = ekFunc.TellaraGetHttpType(m_RequestInfo)
                    sHost += m_RequestInfo.HostUrl
                    If (m_RequestInfo.HostPort <> "80") Then
                        sHost += m_RequestInfo.HostPort
                    End If
                End If
                sLink = sHost & sLink
            End If

            ' Replace with Relative Path
            cMailContent = cMailContent.Replace("@appContentLink@", sLink)

            ' Escalation changes who is notified. The workflow's current approver row decides the
            ' recipient instead of the submitter.
            If (dtr.IsAdvancedWorkflowInstanceActiveandEscalated(RequestID, m_RequestInfo.ContentLanguage, False)) Then
                RSCol = dtr.GetContentWorkflowGetInstanceApprover(RequestID, m_RequestInfo.ContentLanguage, False)
                If (RSCol.Count <> 0) Then
                    ' UserType 1 marks the approver as a group, so the group is expanded and each
                    ' member is mailed separately. Any other type mails the single UserId.
                    If CType(RSCol("UserType"), Integer) = 1 Then
                        trow = dtu.GetUsersByGroupv2_0(RSCol("UserId"), "username")
                        ' fldr is reused here as the loop variable for each group member's record.
                        For Each fldr In trow
                            peMailUserMessage(fldr("UserID"), cMailContent, cSubject)
                        Next
                    Else
                        peMailUserMessage(RSCol("UserId"), cMailContent, cSubject)
                    End If
                Else
                    ' An escalated instance with no approver row falls back to mailing the
                    ' submitter.
                    peMailUserMessage(thedata("UserID"), cMailContent, cSubject)
                End If
            Else
                peMailUserMessage(thedata("UserID"), cMailContent, cSubject)
            End If
            Return False
        Catch tmpErr As Exception
            ' Errors are handed to EkException.ThrowException rather than rethrown here directly.
            EkException.ThrowException(tmpErr)
        Finally
            dtr = Nothing
            actuser = Nothing
            thedata = Nothing
        End Try
    End Function

End Class
