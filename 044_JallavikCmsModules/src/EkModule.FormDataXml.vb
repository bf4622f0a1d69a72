Imports System.Text
Imports System.IO
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.DataFactory
Imports Jallavik.Cms.Content.EkContentCollection
Imports Jallavik.Cms.Instrumentation
Imports System.Text.RegularExpressions
Imports System.Globalization
Imports Jallavik.Cms.Framework
Imports Jallavik.Cms.BusinessObjects

Partial Public Class EkModule

    ''' <summary>
    ''' cForm may be a Collection read by key, or any object read late-bound through Id, Title,
    ''' Description and LastEditDate; its ID goes into the form_data_id attribute. A non-empty
    ''' sChartImg selects chart mode, which emits only the chart URL and TotalCount and leaves out
    ''' both the per-section items and the field list.
    ''' </summary>
    Public Function CreateHistogramFormDataXml(ByVal cForm As Object, ByVal TotalCount As Integer, ByVal aHistogram As ArrayList, ByVal tQuestions As Hashtable, Optional ByVal sChartImg As String = "") As String
        Dim aSectionResults As ArrayList
        Dim x As Integer
        Dim y As Integer
        Dim iSelection As Integer
        Dim iSelectionCountNow As Integer
        Dim nSum As Integer
        Dim iSelectionMax As Integer = 0
        Dim nTotal As Long = 0
        Dim sSectionTitle As String
        Dim sSelection As String
        Dim sSelectionCount As String
        Dim sFieldName As String
        Dim sTotalTitle As String
        Dim sSubTitle As String
        Dim sResults As String = ""
        Dim sFormTitle As String = ""
        Dim sFormDescription As String = ""
        Dim sDateModified As String = ""

        If TypeOf cForm Is Collection Then
            nTotal = cForm("FormID")
            sFormTitle = cForm("FormTitle")
            sFormDescription = cForm("FormDescription")
            sDateModified = cForm("LastEditDate")
        Else
            nTotal = cForm.Id
            sFormTitle = cForm.Title
            sFormDescription = cForm.Description
            sDateModified = Convert.ToString(cForm.LastEditDate)
        End If

        sResults = "<Form>" & vbCrLf
        sResults = sResults & "<Title>" & escapeXML(sFormTitle) & "</Title>" & vbCrLf
        sResults = sResults & "<Description>" & escapeXML(sFormDescription) & "</Description>" & vbCrLf
        sResults = sResults & "<SubmittedData>" & vbCrLf
        sResults = sResults & "<Date>" & sDateModified & "</Date>" & vbCrLf
        If Len(sChartImg) > 0 Then
            sResults = sResults & "<Data form_data_id=""" & nTotal & """ totalCount=""" & TotalCount & """>" & vbCrLf
            sResults = sResults & "<ChartUrl src=""" & sChartImg & """/>" & vbCrLf
            sResults = sResults & "</Data>" & vbCrLf
        Else
            ' The totalCount attribute gets a marker text that the Replace at the end swaps for
            ' iSelectionMax once every section has been read.
            sResults = sResults & "<Data form_data_id=""" & nTotal & """ totalCount=""TellaraTotalResponse"">" & vbCrLf
            For x = 0 To aHistogram.Count - 1
                ' Each entry of aHistogram is itself a list. Item 0 is the section title, used raw
                ' as the XML element name and as the tQuestions key, and items 1 onward are
                ' selection strings.
                aSectionResults = aHistogram.Item(x)
                If aSectionResults.Count > 0 Then
                    sSectionTitle = aSectionResults.Item(0).ToString
                    nSum = 0

                    sResults = sResults & "<" & sSectionTitle & ">" & vbCrLf
                    For y = 1 To aSectionResults.Count - 1
                        ' The label is everything before the last comma, minus a further five
                        ' characters. Tracing "abcdefghij,4/9": the last comma is at index 10, so
                        ' the label is "abcde"; the count part is "4/9", which gives iSelection 9
                        ' and iSelectionCountNow 4.
                        sSelection = aSectionResults.Item(y).ToString.Substring(0, aSectionResults.Item(y).ToString.LastIndexOf(",") - 5)
                        sSelectionCount = aSectionResults.Item(y).ToString.Substring(aSectionResults.Item(y).ToString.LastIndexOf(",") + 1)
                        ' These string-to-Integer assignments rely on implicit conversion and
                        ' throw if the text around the slash is not numeric.
                        iSelection = sSelectionCount.Substring(sSelectionCount.IndexOf("/") + 1)
                        iSelectionCountNow = sSelectionCount.Substring(0, sSelectionCount.IndexOf("/"))
                        ' iSelectionMax is never reset between sections, so it holds the largest
                        ' after-slash number seen in this section and every earlier one, while
                        ' nSum restarts at 0 for each section.
                        If iSelection > iSelectionMax Then iSelectionMax = iSelection
                        nSum = nSum + iSelectionCountNow
                        sResults = sResults & "<item value=""" & Jallavik.Cms.Common.EkFunctions.HtmlEncode(sSelection) & """ totalCount=""" & iSelectionCountNow & """>" & Jallavik.Cms.Common.EkFunctions.HtmlEncode(sSelection) & "</item>" & vbCrLf
                    Next
                    ' A section whose counts add up to less than iSelectionMax gets an extra
                    ' localized "no selection" item for the difference: counts 4 and 3 with a
                    ' maximum of 9 add an item with totalCount 2.
                    If iSelectionMax > nSum Then
                        ' Bug 70730 - compute unselected count from bucket selection data
                        If (m_refMsg Is Nothing) Then
                            m_refMsg = New EkMessageHelper(m_RequestInfo)
                        End If
                        sResults = sResults & "<item value=""" & m_refMsg.GetMessage("lbl no selection") & """ totalCount=""" & (iSelectionMax - nSum) & """>" & m_refMsg.GetMessage("lbl no selection") & "</item>" & vbCrLf
                    End If
                    sResults = sResults & "</" & sSectionTitle & ">" & vbCrLf
                End If
            Next
            sResults = sResults & "</Data>" & vbCrLf
        End If
        aSectionResults = Nothing
        sResults = sResults & "</SubmittedData>" & vbCrLf

        ' No need for field list if using chart image.
        If Len(sChartImg) = 0 Then
            sResults = sResults & "<ektdesignpackage_list>" & vbCrLf
            sResults = sResults & "<fieldlist>" & vbCrLf
            For x = 0 To aHistogram.Count - 1
                aSectionResults = aHistogram.Item(x)
                If aSectionResults.Count > 0 Then
                    sSectionTitle = aSectionResults.Item(0).ToString
                    sFieldName = CStr(tQuestions.Item(aSectionResults.Item(0).ToString))
                    sResults = sResults & "<field name=""" & sSectionTitle & """ title=""" & Jallavik.Cms.Common.EkFunctions.HtmlEncode(sFieldName) & """>" & sSectionTitle & "</field>" & vbCrLf
                End If
            Next
            sResults = sResults & "</fieldlist>" & vbCrLf
            sResults = sResults & "</ektdesignpackage_list>" & vbCrLf
        End If
        sResults = sResults & "</Form>" & vbCrLf
        ' The replacement runs over the whole text, so every totalCount marker receives the same
        ' largest value.
        sResults = sResults.Replace("TellaraTotalResponse", iSelectionMax)
        Return (sResults)
    End Function
    ''' <summary>
    ''' Converts the UTC value to the user's time zone. It then writes the sortable "s" form
    ''' (yyyy-MM-ddTHH:mm:ss) in the value attribute and the long "F" form as element text, followed
    ''' by the time zone name in parentheses.
    ''' </summary>
    Private Function SerializeDate(ByVal objDate As DateTime) As String
        If IsNothing(objDate) Then
            Return ""
        End If
        Dim objUserLastModified As DateTime = Jallavik.Cms.Common.EkFunctions.ConvertDateTimeUtcToClient(objDate, m_RequestInfo.UserTimeZone)
        Dim dtStyle As String
        Dim myCi As System.Globalization.CultureInfo = Nothing
        ' If no culture can be built from DefaultContentLanguage, the exception is swallowed and
        ' the "F" format falls back to the thread's current culture.
        Try
            myCi = System.Globalization.CultureInfo.GetCultureInfo(m_RequestInfo.DefaultContentLanguage)
        Catch ex As Exception
        End Try

        If myCi IsNot Nothing Then
            dtStyle = objUserLastModified.ToString("F", myCi)
        Else
            dtStyle = objUserLastModified.ToString("F")
        End If
        Return "<Date value=""" & CStr(objUserLastModified.ToString("s")) & """>" & escapeXML(dtStyle) & " (" & m_RequestInfo.UserTimeZone & ")</Date>" & vbCrLf

    End Function
    ''' <summary>
    ''' Returns an empty string for Nothing; otherwise returns one User element with id and member
    ''' attributes, the escaped name parts and the escaped username.
    ''' </summary>
    Private Function SerializeUser(ByVal objUser As UserData) As String
        If IsNothing(objUser) Then
            Return ""
        End If
        Dim sWriter As New StringBuilder
        With objUser
            sWriter.Append("<User id=""" & .Id & """")
            sWriter.Append(" member=""" & IIf(.IsMemberShip, "true", "false") & """")
            sWriter.Append(">" & vbCrLf)
            sWriter.Append("<Name><FirstName>" & escapeXML(.FirstName) & "</FirstName> <LastName>" & escapeXML(.LastName) & "</LastName></Name>" & vbCrLf)
            sWriter.Append("<Username>" & escapeXML(.Username) & "</Username>" & vbCrLf)
            sWriter.Append("<Email>" & .Email & "</Email>" & vbCrLf)
            sWriter.Append("</User>" & vbCrLf)
        End With
        Return (sWriter.ToString)
    End Function
    ''' <summary>
    ''' Returns Nothing when the data layer yields no collection or an empty one; failures go to
    ''' EkException.ThrowException.
    ''' </summary>
    Private Function GetUserById(ByVal Id As Int64) As UserData
        Dim UserInfo As Collection = Nothing
        Dim User As UserData = Nothing
        Dim userManager As Jallavik.Cms.DataIO.EkUserRW = Nothing

        Try
            userManager = New Jallavik.Cms.DataIO.EkUserRW(m_RequestInfo)
            UserInfo = userManager.GetUserByID(Id, False, False)
            If (Not IsNothing(UserInfo)) AndAlso (UserInfo.Count > 0) Then
                User = New UserData
                With User
                    .Id = UserInfo.Item("UserID")
                    .Username = UserInfo.Item("UserName")
                    .FirstName = UserInfo.Item("FirstName")
                    .LastName = UserInfo.Item("LastName")
                    .Email = UserInfo.Item("EmailAddr1")
                    .LanguageName = UserInfo.Item("LanguageName")
                    .LanguageId = UserInfo.Item("Language")
                    .IsMemberShip = UserInfo.Item("MemberShipUser")
                    .DisplayUserName = .Username
                    Dim domain As String = UserInfo.Item("Domain")
                    ' DisplayUserName is the username alone, or username@domain when a domain is
                    ' stored; for example "u1" with domain "d1" becomes "u1@d1".
                    If (domain <> String.Empty) Then
                        .DisplayUserName &= "@" & domain
                    End If
                End With
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            userManager = Nothing
            UserInfo = Nothing
        End Try
        Return (User)
    End Function
    ''' <summary>
    ''' Returns the text between the delimiters only when Text starts with Chr(171) and ends with
    ''' Chr(187); for Chr(171) &amp; "send_email" &amp; Chr(187) it returns "send_email". Any other
    ''' text, including Nothing, gives an empty string, which is how LegacyEmailFormDataXml decides
    ''' whether a form mail setting names a posted field.
    ''' </summary>
    Private Function ExtractFieldName(ByVal Text As String) As String
        If IsNothing(Text) Then
            Return ""
        End If
        If Text.StartsWith(Chr(171)) And Text.EndsWith(Chr(187)) Then
            Return Text.Substring(1, Text.Length - 2)
        End If
        Return ""
    End Function
    ''' <summary>
    ''' There are three body paths. SendDataAsIs mails the HTML-encoded XML unchanged; a
    ''' MailPreamble containing "&lt;xsl:stylesheet" is itself used as the stylesheet; otherwise the
    ''' stock stylesheets under controls\forms\ are applied. MailBodyText starts as the preamble but
    ''' is always overwritten before SendMail.
    ''' </summary>
    Public Sub EmailFormFieldData(ByVal FormInfo As FormData, ByVal SubmittedDataXml As String, Optional ByVal SendDataAsIs As Boolean = False)
        Dim objMail As EkMailService
        Dim sBody As String
        Dim objArgs As Jallavik.Cms.Xslt.ArgumentList
        Dim sFormsPath As String
        Dim sXsltPath As String
        Dim sXslt As String
        Try
            objMail = New EkMailService(m_RequestInfo)
            sBody = ""
            With objMail
                .MailTo = FormInfo.MailTo
                .MailFrom = FormInfo.MailFrom
                .MailCC = FormInfo.MailCc
                .MailBCC = ""
                .MailSubject = FormInfo.MailSubject
                .MailBodyText = FormInfo.MailPreamble
                ' An empty sender falls back to the recipient address.
                If .MailFrom = "" Then
                    .MailFrom = .MailTo
                End If
            End With
            If SendDataAsIs Then
                objMail.MailBodyText = Jallavik.Cms.Common.EkFunctions.HtmlEncode(SubmittedDataXml)
            Else
                Try
                    sBody = FormInfo.MailPreamble
                    If sBody.IndexOf("<xsl:stylesheet") > -1 Then
                        sBody = Jallavik.Cms.Common.EkFunctions.XSLTransform(SubmittedDataXml, sBody, False, False, Nothing, False, Nothing)
                    Else
                        ' This is a two-stage transform. UpdateFieldList.xslt turns the submitted
                        ' XML into a new stylesheet, and that stylesheet runs against an empty
                        ' <root/> with the baseURL and LangType parameters to rebuild
                        ' SubmittedDataXml. DefaultFormEmailBody.xslt then renders the body from
                        ' the rebuilt XML.
                        sFormsPath = Jallavik.Cms.Common.EkFunctions.TellaraMapPath(m_RequestInfo.ApplicationPath) & "controls\forms\"
                        objArgs = New Jallavik.Cms.Xslt.ArgumentList
                        sXslt = ""
                        sXsltPath = sFormsPath & "UpdateFieldList.xslt"
                        objArgs.AddParam("baseURL", String.Empty, FullyQualifyURL(""))
                        objArgs.AddParam("LangType", String.Empty, Convert.ToString(m_RequestInfo.ContentLanguage))
                        sXslt = Jallavik.Cms.Common.EkFunctions.XSLTransform(SubmittedDataXml, sXsltPath, True, False, Nothing, False, Nothing)
                        SubmittedDataXml = EkXml.XSLTransform("<root/>", sXslt, False, False, objArgs, False, Nothing, "", True)
                        sBody = Jallavik.Cms.Common.EkFunctions.XSLTransform(SubmittedDataXml, Jallavik.Cms.Common.EkFunctions.QualifyURL(sFormsPath, "DefaultFormEmailBody.xslt"), True, False, Nothing, False, Nothing)
                    End If
                Catch exLoad As FileLoadException
                    ' A FileLoadException switches to the built-in FormDefaultXSLT. If the
                    ' exception came from the last transform, SubmittedDataXml already holds the
                    ' rebuilt XML rather than the original.
                    sBody = Jallavik.Cms.Common.EkFunctions.XSLTransform(SubmittedDataXml, FormDefaultXSLT(), False, False, Nothing, False, Nothing)
                Catch exXslt As Exception
                    ' Any other failure leaves sBody as the preamble, or as whatever was assigned
                    ' before the failure, and appends the escaped raw XML.
                    sBody = sBody & "<br /><br />" & escapeXML(SubmittedDataXml)
                End Try
                ' Mail formats "Text" and "0" both get the HTML stripped to plain text.
                If m_RequestInfo.MailFormat = "Text" Or m_RequestInfo.MailFormat = "0" Then
                    sBody = ConvertHtmlToText(sBody)
                End If
                objMail.MailBodyText = sBody
            End If
            objMail.SendMail()
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
    Private Function FullyQualifyURL(ByVal URL As String) As String
        Try
            Dim sPort As String
            Dim sProtocol As String
            If "on" = m_RequestInfo.HttpsProtocol.ToLower() Then
                sProtocol = "https://"
            Else
                sProtocol = "http://"
            End If
            If m_RequestInfo.HostPort <> "80" Then
                sPort = ":" & m_RequestInfo.HostPort
            Else
                sPort = ""
            End If
            Return Jallavik.Cms.Common.EkFunctions.QualifyURL(sProtocol & m_RequestInfo.HostUrl & sPort, URL)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        ' Reached only if the exception handler returns instead of throwing.
        Return ""
    End Function
    ''' <summary>
    ''' Fallback stylesheet used when a stylesheet file cannot be loaded. It matches the
    ''' SubmittedData element and renders each child of Data as a table row holding the element's
    ''' local name and a copy of its content.
    ''' </summary>
    Private Function FormDefaultXSLT() As String
        Dim sXslt As New StringBuilder
        sXslt.Append("<?xml version=""1.0"" encoding=""utf-8""?>" & vbCrLf)
        sXslt.Append("<xsl:stylesheet version=""1.0"" xmlns:xsl=""http://www.w3.org/1999/XSL/Transform"">" & vbCrLf)
        sXslt.Append(vbCrLf)
        sXslt.Append("<xsl:template match=""SubmittedData"">" & vbCrLf)
        sXslt.Append(vbTab & "<xsl:param name=""fieldlist""/>" & vbCrLf)
        sXslt.Append(vbTab & "<table border=""1"" cellpadding=""4"" cellspacing=""0"">" & vbCrLf)
        sXslt.Append(vbTab & vbTab & "<col valign=""top"" />" & vbCrLf)
        sXslt.Append(vbTab & vbTab & "<col valign=""top"" />" & vbCrLf)
        sXslt.Append(vbTab & vbTab & "<thead>" & vbCrLf)
        sXslt.Append(vbTab & vbTab & vbTab & "<tr>" & vbCrLf)
        sXslt.Append(vbTab & vbTab & vbTab & vbTab & "<th>Field</th>" & vbCrLf)
        sXslt.Append(vbTab & vbTab & vbTab & vbTab & "<th>Value</th>" & vbCrLf)
        sXslt.Append(vbTab & vbTab & vbTab & "</tr>" & vbCrLf)
        sXslt.Append(vbTab & vbTab & "</thead>" & vbCrLf)
        sXslt.Append(vbTab & vbTab & "<tbody>" & vbCrLf)
        sXslt.Append(vbTab & vbTab & vbTab & "<xsl:for-each select=""Data/*"">" & vbCrLf)
        sXslt.Append(vbTab & vbTab & vbTab & "<tr>" & vbCrLf)
        sXslt.Append(vbTab & vbTab & vbTab & vbTab & "<td><xsl:copy-of select=""local-name()""/></td> <!-- Name -->" & vbCrLf)
        sXslt.Append(vbTab & vbTab & vbTab & vbTab & "<td><xsl:copy-of select=""./node()""/></td> <!-- Value -->" & vbCrLf)
        sXslt.Append(vbTab & vbTab & vbTab & "</tr>" & vbCrLf)
        sXslt.Append(vbTab & vbTab & vbTab & "</xsl:for-each>" & vbCrLf)
        sXslt.Append(vbTab & vbTab & "</tbody>" & vbCrLf)
        sXslt.Append(vbTab & "</table>" & vbCrLf)
        sXslt.Append("</xsl:template>" & vbCrLf)
        sXslt.Append(vbCrLf)
        sXslt.Append("</xsl:stylesheet>" & vbCrLf)
        Return sXslt.ToString
    End Function
    ''' <summary>
    ''' Order matters. Comments go first, so tags inside them are not turned into line breaks.
    ''' Specific closing tags become line breaks or tabs before the generic closing-tag rule deletes
    ''' the rest, and only then do the remaining opening tags become line breaks.
    ''' </summary>
    Private Function ConvertHtmlToText(ByVal Content As String) As String
        Dim objRegex As Regex
        Dim sText As String = Content
        objRegex = New Regex("")
        sText = Regex.Replace(sText, "<\!\-\-[\s\S]*?\-\->", "")
        ' This pattern allows at most one character between br and >, so "<br />" is left for the
        ' last rule, which still turns it into a line break.
        sText = Regex.Replace(sText, "<br[\s\/]?>", vbCrLf, RegexOptions.IgnoreCase)
        sText = Regex.Replace(sText, "<\/p>", vbCrLf & vbCrLf, RegexOptions.IgnoreCase)
        sText = Regex.Replace(sText, "<\/tr>", vbCrLf, RegexOptions.IgnoreCase)
        sText = Regex.Replace(sText, "<\/t[dh]>", vbTab, RegexOptions.IgnoreCase)
        sText = Regex.Replace(sText, "<\/\w[^>]*>", "", RegexOptions.IgnoreCase)
        ' Tracing "<tr><td>a</td><td>b</td></tr>": </tr> becomes CRLF and each </td> a tab, then
        ' <tr> and both <td> tags each become CRLF. The result is two line breaks, then "a" plus a
        ' tab, a line break, and "b" plus a tab and a line break.
        sText = Regex.Replace(sText, "<\w[^>]*>", vbCrLf, RegexOptions.IgnoreCase)
        Return sText
    End Function
    ''' <summary>
    ''' SendEmail starts False and becomes True only when at least one ordinary field with a
    ''' non-empty value is written into Data, so a post holding only mail-control or ignored fields
    ''' leaves it False.
    ''' </summary>
    Private Function LegacyEmailFormDataXml(ByVal FormInfo As FormData, ByVal Data As FormSubmittedData, ByRef SendEmail As Boolean) As String
        Dim iItem As Integer
        Dim sXml As String
        Dim sValue As String
        Dim sData As String
        Dim sName As String
        Dim sMail As String
        Dim sSuffix As String
        With Data
            SendEmail = False
            Try
                sData = "<Data>"
                For iItem = 0 To .DataItems.Length - 1
                    With .DataItems(iItem)
                        sName = .FieldName
                        sValue = CStr(.DataValue)
                    End With
                    Select Case LCase(sName)
                        ' A posted mail field counts only where the form's own mail setting
                        ' names it; else the mail keeps the form's settings.
                        Case "send_email"
                            If LCase(ExtractFieldName(FormInfo.MailTo)) = "send_email" Then FormInfo.MailTo = sValue
                        Case "send_from"
                            If LCase(ExtractFieldName(FormInfo.MailFrom)) = "send_from" Then FormInfo.MailFrom = sValue
                        Case "send_cc"
                            If LCase(ExtractFieldName(FormInfo.MailCc)) = "send_cc" Then FormInfo.MailCc = sValue
                        Case "send_subject"
                            If LCase(ExtractFieldName(FormInfo.MailSubject)) = "send_subject" Then FormInfo.MailSubject = sValue
                        Case "send_preamble"
                            If LCase(ExtractFieldName(FormInfo.MailPreamble)) = "send_preamble" Then FormInfo.MailPreamble = sValue
                        ' Matching is on the lower-cased name, so with FormInfo.Id 42 the fields
                        ' "ApplicationAPI", "applicationapi42" and "__VIEWSTATE" are all skipped.
                        Case "applicationapi", "applicationapi" & FormInfo.Id, "__viewstate"
                            ' not form data
                        Case Else
                            ' Names ending in ".x" or ".y", in any letter case, are skipped, as
                            ' are fields with empty values.
                            sSuffix = LCase(Right(sName, 2))
                            If Not (".x" = sSuffix Or ".y" = sSuffix) Then
                                If Len(sValue) > 0 Then
                                    SendEmail = True
                                    ' Spaces become underscores, and EncodeLocalName escapes any
                                    ' other character not allowed in an XML name, so "First Name"
                                    ' becomes "First_Name" and "2nd" becomes "_x0032_nd".
                                    sName = System.Xml.XmlConvert.EncodeLocalName(Replace(sName, " ", "_"))
                                    sData = sData & "<" & sName & ">" & escapeXML(sValue) & "</" & sName & ">"
                                End If
                            End If
                    End Select
                Next
                ' This is the same sender fallback as in EmailFormFieldData, applied after any
                ' posted send_email value has replaced MailTo.
                If FormInfo.MailFrom = "" Then
                    FormInfo.MailFrom = FormInfo.MailTo
                End If
                sData = sData & "</Data>"
                sMail = "<cmsMail>"
                sMail = sMail & "<FormTitle>" & escapeXML(FormInfo.Title) & "</FormTitle>"
                sMail = sMail & "<FormDescription>" & escapeXML(FormInfo.Description) & "</FormDescription>"
                ' CStr formats DateSubmitted with the current culture.
                sMail = sMail & "<date>" & escapeXML(CStr(.DateSubmitted)) & "</date>"
                sMail = sMail & "<MailTo>" & escapeXML(FormInfo.MailTo) & "</MailTo>"
                sMail = sMail & "<MailFrom>" & escapeXML(FormInfo.MailFrom) & "</MailFrom>"
                sMail = sMail & "<MailCc>" & escapeXML(FormInfo.MailCc) & "</MailCc>"
                sMail = sMail & "<MailSubject>" & escapeXML(FormInfo.MailSubject) & "</MailSubject>"
                sMail = sMail & "<MailPreamble>" & escapeXML(FormInfo.MailPreamble) & "</MailPreamble>"
                sMail = sMail & sData
                sMail = sMail & "</cmsMail>"
                sXml = sMail
            Catch ex As Exception
                sXml = ""
                EkException.ThrowException(ex)
            End Try
        End With
        Return sXml
    End Function
    ''' <summary>
    ''' Unlike GetFormFieldList, this method passes errors to EkException.ThrowException.
    ''' </summary>
    Public Function GetFormFieldListXml(ByVal FormId As Long) As String
        Dim objContent As Jallavik.Cms.Content.EkContent
        Dim sXml As String = ""
        Try
            objContent = New Jallavik.Cms.Content.EkContent(m_RequestInfo)
            sXml = objContent.GetFormFieldListXml(FormId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return sXml
    End Function
    ''' <summary>
    ''' Emits a script defining a refresh function that reloads the current page with
    ''' location.replace, so no new history entry is added. When sOverrideParam is non-empty and not
    ''' already anywhere in the URL, it is appended with "&amp;" if the URL has a query string, else
    ''' with "?": "p.aspx?a=1" with "x=1" becomes "p.aspx?a=1&amp;x=1".
    ''' </summary>
    Public Function InsertRefreshReportJS(Optional ByVal sOverrideParam As String = "") As String
        Dim sScript As New StringBuilder
        sScript.AppendLine("<script type=""text/javascript"" defer=""defer"">")
        sScript.AppendLine("<!--")
        sScript.AppendLine("function tellaraRefreshReport(sUrl)")
        sScript.AppendLine("{")
        sScript.AppendLine(vbTab & "var href = window.location.href;")
        If sOverrideParam.Length > 0 Then
            sScript.AppendLine("  if (-1 == href.indexOf(""" & sOverrideParam & """))")
            sScript.AppendLine(vbTab & "{")
            sScript.AppendLine(vbTab & vbTab & "if (href.indexOf(""?"") > -1) ")
            sScript.AppendLine(vbTab & vbTab & "{")
            sScript.AppendLine(vbTab & "  href = href + ""&" & sOverrideParam & """;")
            sScript.AppendLine(vbTab & vbTab & "}")
            sScript.AppendLine(vbTab & vbTab & "else")
            sScript.AppendLine(vbTab & vbTab & "{")
            sScript.AppendLine(vbTab & vbTab & vbTab & "href = href + ""?" & sOverrideParam & """;")
            sScript.AppendLine(vbTab & vbTab & "}")
            sScript.AppendLine(vbTab & "}")
        End If
        sScript.AppendLine(vbTab & "window.location.replace(href);")
        sScript.AppendLine("}")
        sScript.AppendLine("// -->")
        sScript.AppendLine("</script>")
        Return sScript.ToString
    End Function
    ''' <summary>
    ''' Any failure, including a deserialization error rethrown by DeserializeFormFieldList, is
    ''' swallowed and yields Nothing.
    ''' </summary>
    Public Function GetFormFieldList(ByVal FormId As Long) As FormFieldList
        Dim objList As FormFieldList
        Try
            Dim objContent As New Jallavik.Cms.Content.EkContent(m_RequestInfo)
            objList = DeserializeFormFieldList(objContent.GetFormFieldListXml(FormId))
        Catch ex As Exception
            objList = Nothing
        End Try
        Return objList
    End Function
    ''' <summary>
    ''' Deserializes the field-list XML through EkXml into a FormFieldList; the final Return is
    ''' reached only if the exception handler returns.
    ''' </summary>
    Private Function DeserializeFormFieldList(ByVal FormFieldListXml As String) As FormFieldList
        Try
            Return CType(EkXml.Deserialize(GetType(FormFieldList), FormFieldListXml), FormFieldList)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' The inverse of DeserializeFormFieldList; it returns an empty string only if the exception
    ''' handler returns.
    ''' </summary>
    Private Function SerializeFormFieldList(ByVal FieldList As FormFieldList) As String
        Try
            Return EkXml.Serialize(GetType(FormFieldList), FieldList)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return ""
    End Function

End Class
