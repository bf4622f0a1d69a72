Imports System.Text
Imports Jallavik.Cms.Common
''' <summary>
''' Provides access to User properties and methods.
''' </summary>
Partial Public NotInheritable Class EkUser
    Implements Jallavik.Cms.DataIO.IPermission

#Region "Private members"

#End Region

#Region "Unsubscribe User"

    ''' <summary>
    ''' Confirms the account exists before unsubscribing it. Any exception, including the "User not
    ''' found." one thrown below, goes to EkException.ThrowException, so the result stays False
    ''' unless the data layer's UnsubscribeUser call completes.
    ''' </summary>
    Public Function UnsubscribeUser(ByVal Username As String, Optional ByVal Password As String = "") As Boolean
        Dim value As Boolean = False
        Dim m_refUser As DataIO.EkUserRW
        Try
            m_refUser = New DataIO.EkUserRW(m_RequestInfo)
            ' The lookup is only an existence check. A non-empty result is enough to go on, and
            ' the Password argument is passed on to the data layer unchanged.
            If m_refUser.GetUserByUserNamev2_0(Username, "", False, True).Count > 0 Then
                value = m_refUser.UnsubscribeUser(Username, Password)
            Else
                Throw New Exception("User not found.")
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return value
    End Function

#End Region

#Region "Verify Users Before Adding"

    ''' <summary>
    ''' Loads the site variables into m_site_data and caches the VerifyUserOnAdd setting in
    ''' m_VerifyUsersBeforeAdding. The email methods below read SystemEmail from m_site_data, so
    ''' they fall back to "admin@" as the sender until this has run. The parameterless
    ''' ResetMembershipUserPassword reads the cached flag.
    ''' </summary>
    Public Function VerifyUsersBeforeAdding() As Boolean
        Dim siteObj As DataIO.EkSiteRW
        Try
            siteObj = New DataIO.EkSiteRW(m_RequestInfo)
            m_site_data = siteObj.GetSiteVariables()
            If (Not (m_site_data Is Nothing)) Then
                ' The flag changes only when site variables come back. If the load fails, the
                ' empty Catch swallows the error, and the value returned is whatever was cached
                ' before.
                m_VerifyUsersBeforeAdding = m_site_data("VerifyUserOnAdd")
            End If
        Catch ex As Exception
        End Try
        Return m_VerifyUsersBeforeAdding
    End Function

#End Region

#Region "Private methods"
    Private Function GetHTTPAppPath() As String
        Dim HTTPPath As String = ""
        Dim RequestState As String = m_RequestInfo.HttpsProtocol.ToString()
        ' An empty HttpsProtocol value is treated the same as any value other than "on": plain
        ' http with a default port of 80.
        If (RequestState <> "") Then
            If RequestState = "on" Then
                HTTPPath = "https://"
                HTTPPath = HTTPPath & m_RequestInfo.HostUrl
                If (m_RequestInfo.HostPort <> 443) Then
                    HTTPPath = HTTPPath & ":" & m_RequestInfo.HostPort
                End If
            Else
                HTTPPath = "http://"
                HTTPPath = HTTPPath & m_RequestInfo.HostUrl
                If (m_RequestInfo.HostPort <> 80) Then
                    HTTPPath = HTTPPath & ":" & m_RequestInfo.HostPort
                End If
            End If
        Else
            HTTPPath = "http://"
            HTTPPath = HTTPPath & m_RequestInfo.HostUrl
            If (m_RequestInfo.HostPort <> 80) Then
                HTTPPath = HTTPPath & ":" & m_RequestInfo.HostPort
            End If
        End If
        ' A slash is always inserted between the host part and ApplicationPath. The activation
        ' template below then appends "activateuser.aspx" directly to this result.
        HTTPPath = HTTPPath & ("/" & m_RequestInfo.ApplicationPath)
        Return (HTTPPath)
    End Function

    ''' <summary>
    ''' Packs the address and user name under the keys the private overload reads. The other keys it
    ''' reads (first name, last name, display name, avatar, signature) are absent, so those
    ''' placeholders are replaced with empty text.
    ''' </summary>
    Public Sub SendReqActivateAccEmail(ByVal EmailTo As String, ByVal UserName As String, ByVal AccountGUID As String)
        Dim c As New Collection
        c.Add(EmailTo, "EmailAddr1")
        c.Add(UserName, "UserName")
        SendReqActivateAccEmail(c, AccountGUID)
        c = Nothing
    End Sub

    Private Sub SendReqActivateAccEmail(ByVal cUser As Collection, ByVal AccountGUID As String)
        ' This sender address is kept only when m_site_data has not been loaded, for example when
        ' VerifyUsersBeforeAdding has not run.
        Dim EmailFrom As String = "admin@"
        Dim Subject As String = ""
        Dim Message As String = ""
        Dim emailMsg As EmailMessageData = Nothing

        Dim emailTo As String = ""
        Dim userName As String = ""
        Dim firstName As String = ""
        Dim lastName As String = ""
        Dim displayName As String = ""
        Dim avatar As String = ""
        Dim signature As String = ""
        ' This scheme prefix is used only for the @appQueryLink@ expansion. It checks
        ' RequestInformation.HttpsProtocol for exactly "off" rather than going through
        ' GetHTTPAppPath, so any other value produces an https link.
        Dim HTTPPath As String = IIf(RequestInformation.HttpsProtocol = "off", "http:", "https:") & "//"

        Try
            emailTo = EkFunctions.GetSafeValue(cUser, "EmailAddr1", "")
            userName = EkFunctions.GetSafeValue(cUser, "UserName", "")
            firstName = EkFunctions.GetSafeValue(cUser, "FirstName", "")
            lastName = EkFunctions.GetSafeValue(cUser, "LastName", "")
            displayName = EkFunctions.GetSafeValue(cUser, "DisplayName", "")
            avatar = EkFunctions.GetSafeValue(cUser, "Avatar", "")
            signature = EkFunctions.GetSafeValue(cUser, "Signature", "")
            ' A missing or empty address ends the method silently, with no email and no error.
            If emailTo = "" Then Exit Sub

            If (Not (m_site_data Is Nothing)) Then
                EmailFrom = m_site_data("SystemEmail")
            End If
            ' A configured message counts only when it exists and has a positive Id. An Id of 0
            ' falls through to the defaults below.
            emailMsg = (New Jallavik.Cms.Content.EkContent(m_RequestInfo).GetNotifyMessagesByType(EkEnumeration.EmailMessageTypes.ActivateAccount)).GetMessage(m_RequestInfo.ContentLanguage)
            If Not emailMsg Is Nothing AndAlso emailMsg.Id > 0 Then
                Subject = emailMsg.Subject
                Message = emailMsg.Text
            End If
            ' The subject and the body fall back independently, so a configured subject can be
            ' paired with the built-in body and vice versa.
            If String.IsNullOrEmpty(Subject) Then 'No override from notification messages
                Subject = MessageHelper.GetMessage("email subject: activate account")
            End If

            If String.IsNullOrEmpty(Message) Then  'No override from notification messages
                ' The built-in body relies on the @appUserName@ and @appActivateId@ replacements
                ' further down to complete its link. It writes line breaks as the two characters
                ' backslash-n, which are converted just before sending.
                Message = "Please visit the link below to confirm your registration. \n" & _
                    "To do so, <a href=""" & GetHTTPAppPath() & "activateuser.aspx?uid=@appUserName@&acc=@appActivateId@"">Click here.</a>  or copy and paste the link below to your web browser. \n" & _
                    GetHTTPAppPath() & "activateuser.aspx?uid=@appUserName@&acc=@appActivateId@"
            End If

            ' if overridden replace
            Message = Message.Replace("@appQuery@", "?uid=" + userName + "&acc=" + AccountGUID)
            ' The expanded link is the scheme prefix, then HostUrl, then ApplicationPath, joined
            ' directly with no slash added, unlike GetHTTPAppPath. The same URL is used as both
            ' the href and the visible link text.
            Message = Message.Replace("@appQueryLink@", "<a href=""" + HTTPPath + m_RequestInfo.HostUrl + m_RequestInfo.ApplicationPath + "activateuser.aspx?uid=" + userName + "&acc=" + AccountGUID + """>" + HTTPPath + m_RequestInfo.HostUrl + m_RequestInfo.ApplicationPath + "activateuser.aspx?uid=" + userName + "&acc=" + AccountGUID + "</a>")
            Message = Message.Replace("@appEmail@", emailTo)
            ' @appActivateId@ becomes the raw AccountGUID passed by the caller. Placeholders with
            ' no matching value from the collection become empty strings.
            Message = Message.Replace("@appActivateId@", AccountGUID)
            Message = Message.Replace("@appUserName@", userName)
            Message = Message.Replace("@appFirstName@", firstName)
            Message = Message.Replace("@appLastName@", lastName)
            Message = Message.Replace("@appDisplayName@", displayName)
            Message = Message.Replace("@appAvatar@", avatar)
            Message = Message.Replace("@appSignature@", signature)

            ' Turns the literal backslash-n sequences, from either the built-in body or a
            ' configured message, into real line breaks.
            Message = Message.Replace("\n", ControlChars.NewLine)
            SendEmail(EmailFrom, emailTo, Subject, Message)
        Catch ex As Exception
            ' Only the message text is kept, with the method name appended. The original exception
            ' object and its stack trace are not passed on.
            Throw New Exception(ex.Message & " [EkUser->SendReqActivateAccEmail]")
        End Try
    End Sub

    ''' <summary>
    ''' Sends the "request password reset" email that carries a reset link. Text is taken from a
    ''' configured RequestPasswordReset message if one exists, or else from resource strings. Both
    ''' subject and body then go through ReplaceRequestResetNotificationValues.
    ''' </summary>
    Private Sub SendReqResetMembershipPassEmail(ByVal EmailTo As String, ByVal UserName As String, ByVal AccountGUID As String)
        Dim EmailFrom As String = "admin@"
        Dim Subject As String = ""
        Dim Message As String = ""
        Dim emailMsg As EmailMessageData = Nothing
        Try
            Dim CRLF_Str As String
            ' @appCRLF@ becomes a real line break only for the "Text" or "0" mail formats. Every
            ' other format gets "<br>".
            If m_RequestInfo.MailFormat = "Text" Or m_RequestInfo.MailFormat = "0" Then
                CRLF_Str = ControlChars.NewLine
            Else
                CRLF_Str = "<br>"
            End If

            ' An empty recipient ends the method without sending and without raising an error.
            If EmailTo = "" Then Exit Sub

            If (Not (m_site_data Is Nothing)) Then
                EmailFrom = m_site_data("SystemEmail")
            End If

            ' The message's language is taken from RequestInformation.ContentLanguage, while the
            ' activation email reads it through m_RequestInfo.
            emailMsg = (New Jallavik.Cms.Content.EkContent(m_RequestInfo).GetNotifyMessagesByType(EkEnumeration.EmailMessageTypes.RequestPasswordReset)).GetMessage(RequestInformation.ContentLanguage)
            If Not emailMsg Is Nothing AndAlso emailMsg.Id > 0 Then
                Subject = emailMsg.Subject
                Message = emailMsg.Text
                ' A configured message always uses "<br>" for @appCRLF@, whatever the mail format.
                CRLF_Str = "<br>"
            End If

            If (m_refMsg Is Nothing) Then
                m_refMsg = New Common.EkMessageHelper(m_RequestInfo)
            End If

            ' m_refMsg is created on demand above so that these resource lookups work even when
            ' nothing earlier in the request initialised it.
            If String.IsNullOrEmpty(Subject) Then
                Subject = m_refMsg.GetMessage("email subject: password reset request")
            End If

            If String.IsNullOrEmpty(Message) Then
                Message = m_refMsg.GetMessage("email body: password reset request")
            End If

            ' The second resource key is tried only when the first one produced an empty body.
            If String.IsNullOrEmpty(Message) Then
                Message = m_refMsg.GetMessage("email body: password reset request2")
            End If

            ' The subject goes through the same placeholder replacement as the body, so it may
            ' also contain @app...@ tokens.
            Subject = ReplaceRequestResetNotificationValues(Subject, EmailFrom, EmailTo, UserName, AccountGUID, GetHTTPAppPath, CRLF_Str)
            Message = ReplaceRequestResetNotificationValues(Message, EmailFrom, EmailTo, UserName, AccountGUID, GetHTTPAppPath, CRLF_Str)
            SendEmail(EmailFrom, EmailTo, Subject, Message)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    Private Function ReplaceRequestResetNotificationValues(ByVal Message As String, ByVal emailFrom As String, ByVal emailTo As String, ByVal userName As String, ByVal accountGUID As String, ByVal HTTPAppPath As String, ByVal emailLineTerminator As String) As String
        Message = Message.Replace("@appEmailFrom@", emailFrom)
        Message = Message.Replace("@appEmailTo@", emailTo)
        Message = Message.Replace("@appUserName@", userName)
        Message = Message.Replace("@appHTTPAppPath@", HTTPAppPath)
        ' if overridden replace
        Message = Message.Replace("@appQuery@", "?uid=" + userName + "&resp=" + accountGUID)
        Message = Message.Replace("@appQueryLink@", "<a href=""" & "http://" + m_RequestInfo.HostUrl + m_RequestInfo.ApplicationPath + "resetpassword.aspx?uid=" + userName + "&resp=" + accountGUID + """>" + "http://" + m_RequestInfo.HostUrl + m_RequestInfo.ApplicationPath + "resetpassword.aspx?uid=" + userName + "&resp=" + accountGUID + "</a>")
        Message = Message.Replace("@appEmail@", emailTo)
        Message = Message.Replace("@appActivateId@", accountGUID)
        ' Backslash-n sequences become CRLF for every mail format. Only @appCRLF@ follows the
        ' format-dependent terminator passed in, for example "<br>" for HTML mail.
        Message = Message.Replace("\n", vbCrLf)
        Message = Replace(Message, "@appCRLF@", emailLineTerminator)
        Return Message
    End Function

    ''' <summary>
    ''' Emails a user their new password. A positive messageId picks that specific notification
    ''' message. Otherwise the ResetPassword type message for the content language is used, and if
    ''' neither exists, resource text with the password appended in quotes is sent.
    ''' </summary>
    Public Sub SendPasswordResetEmail(ByVal EmailTo As String, ByVal Password As String, Optional ByVal messageId As Long = 0)
        Dim EmailFrom As String = "admin@"
        Dim Subject As String = ""
        Dim Message As String = ""
        Dim emailMsg As EmailMessageData = Nothing
        Try
            Dim CRLF_Str As String
            If (m_RequestInfo.MailFormat = "Text") Or (m_RequestInfo.MailFormat = "0") Then
                CRLF_Str = ControlChars.NewLine
            Else
                CRLF_Str = "<br>"
            End If

            ' An empty recipient returns quietly before any sender or template lookup.
            If EmailTo = "" Then
                Exit Sub
            End If

            ' The empty-sender check happens only when site data is loaded. Without it the sender
            ' stays "admin@" and no error is raised.
            If (Not (m_site_data Is Nothing)) Then
                EmailFrom = m_site_data("SystemEmail")
                If EmailFrom = "" Then
                    EkException.ThrowException(New Exception("Please contact your administrator. The system email address is not set."))
                End If
            End If

            ' Unlike the other email builders, these lookups go through DataIO.EkContentRW rather
            ' than Content.EkContent.
            If messageId > 0 Then
                emailMsg = (New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo).GetNotifyMessageById(messageId)).GetMessage(m_RequestInfo.ContentLanguage)
            Else
                emailMsg = (New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo).GetNotifyMessagesByType(EkEnumeration.EmailMessageTypes.ResetPassword)).GetMessage(m_RequestInfo.ContentLanguage)
            End If

            ' When a configured message is used, @appCRLF@ becomes "<br/>", not "<br>" as in the
            ' reset-request email.
            If Not emailMsg Is Nothing AndAlso emailMsg.Id > 0 Then
                CRLF_Str = "<br/>"
                Subject = ReplaceResetNotificationValues(emailMsg.Subject, EmailFrom, EmailTo, Password, CRLF_Str)
                Message = ReplaceResetNotificationValues(emailMsg.Text, EmailFrom, EmailTo, Password, CRLF_Str)
            Else
                If (m_refMsg Is Nothing) Then
                    m_refMsg = New Common.EkMessageHelper(m_RequestInfo)
                End If
                Subject = ReplaceResetNotificationValues(m_refMsg.GetMessage("lbl password reset"), EmailFrom, EmailTo, Password, CRLF_Str)
                ' The fallback body is the "msg reset pwd" resource followed by a space and the
                ' password in double quotes. For example, a password of Ab12 is appended as "Ab12"
                ' in quotes.
                Message = ReplaceResetNotificationValues(m_refMsg.GetMessage("msg reset pwd") & " """ & Password & """", EmailFrom, EmailTo, Password, CRLF_Str)
            End If

            SendEmail(EmailFrom, EmailTo, Subject, Message)

        Catch ex As Exception
            Throw New Exception(ex.Message & " [EkUser->SendPasswordResetEmail]")
        End Try
    End Sub

    Private Function ReplaceResetNotificationValues(ByVal messagetext As String, ByVal emailFrom As String, ByVal emailTo As String, ByVal password As String, ByVal emailLineTerminator As String) As String
        messagetext = messagetext.Replace("@appEmailFrom@", emailFrom)
        messagetext = messagetext.Replace("@appEmailTo@", emailTo)
        messagetext = messagetext.Replace("@appPassworde@", password)
        messagetext = messagetext.Replace("@appPassword@", password)
        messagetext = messagetext.Replace("@appCRLF@", emailLineTerminator)
        Return (messagetext)
    End Function

    ''' <summary>
    ''' Builds a fresh EkMailService for each message, and that service sends it. Errors are
    ''' rethrown to the calling email builder, which adds its own context.
    ''' </summary>
    Private Sub SendEmail(ByVal EmailFrom As String, ByVal EmailTo As String, ByVal Subject As String, ByVal Message As String)
        Try
            Dim mailService As New Jallavik.Cms.Common.EkMailService(m_RequestInfo)
            With mailService
                .MailTo = EmailTo
                .MailFrom = EmailFrom
                .MailSubject = Subject
                .MailBodyText = Message
                .SendMail()
            End With
        Catch ex As Exception
            ' Throw (ex) rethrows the same exception object but restarts its stack trace at this
            ' point.
            Throw (ex)
        End Try
    End Sub

#End Region

#Region "Activate User Account"

    ''' <summary>
    ''' Activates the account by user name and the activation ID from the activation link. The user
    ''' is looked up first, so an unknown name raises "User not found." instead of reaching the data
    ''' layer.
    ''' </summary>
    Public Function ActivateUserAccount(ByVal Username As String, ByVal AccountID As String) As Boolean
        Dim value As Boolean = False
        Dim m_refUser As DataIO.EkUserRW
        Try
            m_refUser = New DataIO.EkUserRW(m_RequestInfo)
            ' AccountID is compared by the data layer. A mismatch comes back through the returned
            ' Boolean rather than as an exception here.
            If m_refUser.GetUserByUserNamev2_0(Username, "", False, True).Count > 0 Then
                value = m_refUser.ActivateUserAccount(Username, AccountID)
            Else
                Throw New Exception("User not found.")
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return value
    End Function

    ''' <summary>
    ''' Updates the user's record in the database so the account is active
    ''' </summary>
    ''' <param name="UserID">The id of the user</param>
    ''' <returns>True if activated.  If False, an error occured</returns>
    Public Function ActivateUserAccount(ByVal UserID As Long) As Boolean
        ' Assigning the function name sets the result used if the Catch path returns without
        ' throwing.
        ActivateUserAccount = False
        Dim m_refUser As DataIO.EkUserRW
        Try
            m_refUser = New DataIO.EkUserRW(m_RequestInfo)
            Return m_refUser.ActivateUserAccount(UserID)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function


    ''' <summary>
    ''' Updates the users' records in the database so the accounts are active.
    ''' </summary>
    ''' <param name="UserIds">List of the ids of the users</param>
    Public Sub ActivateUserAccounts(ByVal UserIds As String)
        ' UserIds is passed to the data layer as one string, unparsed, so its format is whatever
        ' EkUserRW.ActivateUserAccounts expects.
        Dim m_refUser As DataIO.EkUserRW
        Try
            m_refUser = New DataIO.EkUserRW(m_RequestInfo)
            m_refUser.ActivateUserAccounts(UserIds)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

#End Region

#Region "Lock User Account"

    ''' <summary>
    ''' Locks one account through the data layer. Failures are routed through
    ''' EkException.ThrowException, as in the other account methods.
    ''' </summary>
    Public Sub LockUserAccount(ByVal UserId As Long)
        Dim m_refUser As DataIO.EkUserRW

        Try
            m_refUser = New DataIO.EkUserRW(m_RequestInfo)
            m_refUser.LockAccount(UserId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

#End Region

#Region "Unlock User Account"

    ''' <summary>
    ''' The counterpart of LockUserAccount. It calls UnLockAccount for the given id with the same
    ''' error handling.
    ''' </summary>
    Public Sub UnLockUserAccount(ByVal UserId As Long)
        Dim m_refUser As DataIO.EkUserRW

        Try
            m_refUser = New DataIO.EkUserRW(m_RequestInfo)
            m_refUser.UnLockAccount(UserId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

#End Region

#Region "Reset Membership User Password"

    ''' <summary>
    ''' Resets a membership user's password by user name. An unknown name or a non-membership user
    ''' raises the "lbl only membership users reset" message. The method returns the new password,
    ''' or an empty string when the site requires verification and a reset link is emailed instead.
    ''' </summary>
    Public Function ResetMembershipUserPassword(ByVal Username As String, Optional ByVal messageId As Long = 0) As String
        Dim cUser As Collection
        Dim strPwd As String = ""

        Try
            cUser = GetMembershipUserByUserName(Username)
            If (cUser.Count = 0) Then
                If (m_refMsg Is Nothing) Then
                    m_refMsg = New Common.EkMessageHelper(m_RequestInfo)
                End If
                EkException.ThrowException(New Exception(m_refMsg.GetMessage("lbl only membership users reset")))
            End If
            ' m_VerifyUsersBeforeAdding is whatever was last cached, so its value depends on
            ' VerifyUsersBeforeAdding having been called earlier on this instance.
            If (Not m_VerifyUsersBeforeAdding) Then
                strPwd = pResetMembershipUserPassword(cUser, "", messageId)
            Else
                RequestResetMembershipPassword(cUser)
            End If
            Return (strPwd)
        Catch ex As Exception
            Throw New Exception(ex.Message & " [UserAPI->ResetMembershipUserPassword]")
        End Try
    End Function

    ''' <summary>
    ''' Sends a password reset link to the member with the specified email
    ''' address using the data access layer.
    ''' </summary>
    ''' <param name="emailAddress"> 
    ''' The email address of a member whose password will be recovered.
    ''' </param>
    ''' <returns> 
    ''' An empty string.
    ''' </returns>
    Public Function EmailUserPasswordResetLink(ByVal emailAddress As String) As String
        ' Looks up a user by email address and starts the emailed reset-link flow for them. Both a
        ' non-positive id and an empty record report "lbl unrecognized user". The return value is
        ' always the empty result string.
        Dim cUser As Collection
        Dim userId As Long
        Dim result As String = ""

        Try
            userId = GetUserIdFromEmailAddress(emailAddress)
            If (userId <= 0) Then
                EkException.ThrowException(New Exception(GetMessage("lbl unrecognized user")))
            End If
            ' Re-reads the full record by id, because RequestResetMembershipPassword needs the
            ' UserID, EmailAddr1 and UserName keys from it.
            cUser = (New DataIO.EkUserRW(m_RequestInfo)).GetUserByID(userId, False, False)
            If ((cUser Is Nothing) OrElse (cUser.Count = 0)) Then
                EkException.ThrowException(New Exception(GetMessage("lbl unrecognized user")))
            End If
            RequestResetMembershipPassword(cUser)
        Catch ex As Exception
            Throw New Exception(ex.Message & " [UserAPI->EmailUserPasswordResetLink]")
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Creates a one-time reset token, stores it against the user through the data layer, and
    ''' emails the link when messaging is enabled. The token is saved even when no email is sent.
    ''' </summary>
    Private Function RequestResetMembershipPassword(ByVal cUser As Collection) As Boolean
        Dim activationGUID As String = ""
        Try
            Dim userObj As New DataIO.EkUserRW(m_RequestInfo)
            ' Removing the dashes leaves the GUID's 32 hex digits, which go into the resp
            ' parameter of the reset link.
            activationGUID = System.Guid.NewGuid.ToString().Replace("-", "")
            userObj.RequestResetMembershipPassword(cUser("UserID"), activationGUID)

            If (m_RequestInfo.EnableMessaging) Then
                SendReqResetMembershipPassEmail(cUser("EmailAddr1"), cUser("UserName"), activationGUID)
            End If
            ' The method returns False even on success, so callers cannot use the result to detect
            ' that the request worked.
            Return (False)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Resets the password only when the collection's UserGUID equals accGUID. It then saves a
    ''' random password, flagged as needing a reset, through UpDateUserv2_0 and emails it if
    ''' messaging is on. On a mismatch nothing changes and an empty string is returned.
    ''' </summary>
    Private Function pResetMembershipUserPassword(ByRef cUser As Collection, ByVal accGUID As String, Optional ByVal messageId As Long = 0) As String
        Dim strNewPwd As String = ""

        If (cUser("UserGUID") = accGUID) Then
            strNewPwd = IUserService.GetRandomPasswordforDefaultRegex()
            ' Collection keys are unique, so the old Password entry is removed before the new one
            ' is added under the same key.
            cUser.Remove("Password")
            cUser.Add(strNewPwd, "Password")
            ' Add throws if the collection already holds a ResetPassword key, because this entry
            ' is not removed first.
            cUser.Add(True, "ResetPassword")
            ' cUser is passed ByRef, so the caller's collection also ends up holding the new
            ' Password and ResetPassword entries.
            UpDateUserv2_0(cUser)
            If (m_RequestInfo.EnableMessaging) Then
                SendPasswordResetEmail(cUser("EmailAddr1"), strNewPwd, messageId)
            End If
        End If
        Return (strNewPwd)
    End Function

    ''' <summary>
    ''' Completes a reset from the emailed link. AccGUID must match the user's UserGUID, or
    ''' pResetMembershipUserPassword changes nothing and an empty string is returned.
    ''' </summary>
    Public Function ResetMembershipUserPassword(ByVal Username As String, ByVal AccGUID As String, Optional ByVal messageId As Long = 0) As String
        Dim cUser As Collection
        Dim strNewPwd As String = ""

        Try
            cUser = GetUserByUsername(Username)
            If (cUser.Count = 0) Then
                Throw New Exception(m_refMsg.GetMessage("com: no user with id"))
            End If
            strNewPwd = pResetMembershipUserPassword(cUser, AccGUID, messageId)

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (strNewPwd)
    End Function

    ''' <summary>
    ''' Builds a string of random characters from the code range starting at 65 ('A'). Each code is
    ''' 26 times a random draw plus 65, and Convert.ToInt32 rounds it, so a draw of 0.5 gives 78,
    ''' which is 'N'.
    ''' </summary>
    Private Function RandomString(ByVal size As Integer) As String
        Dim builder As New StringBuilder()
        ' A new Random is seeded from the clock on each call, so two calls very close together can
        ' return the same string.
        Dim random As New Random()
        Dim ch As Char
        Dim i As Integer
        ' The loop bounds are inclusive, so size + 1 characters are appended; size 8 gives 9
        ' characters.
        For i = 0 To size
            ch = Convert.ToChar(Convert.ToInt32(26 * random.NextDouble() + 65))
            builder.Append(ch)
        Next i

        Return builder.ToString()
    End Function

#End Region

#Region "Delete Membership Users"

    ''' <summary>
    ''' Delete membership user 
    ''' </summary>
    ''' <param name="UserIds"> list of UserID to deleted </param>
    Public Sub DeleteMembershipUsers(ByVal UserIds As String)
        Try
            ' Deletion is allowed for a CMS admin, a member of the user-admin or member-admin
            ' role, or the internal admin caller. The role checks already return True for the
            ' internal admin, so the last test is reached only when they return False for other
            ' callers.
            If (IsAllowed(m_RequestInfo.CallerId, 0, "users", "IsAdmin", 0) OrElse _
                  IsARoleMember_UserAdmin() OrElse _
                  IsARoleMember_MemberAdmin() OrElse _
                  m_RequestInfo.CallerId = EkConstants.InternalAdmin) Then
                Dim m_refUser As DataIO.EkUserRW
                m_refUser = New DataIO.EkUserRW(m_RequestInfo)
                m_refUser.DeleteMembershipUsers(UserIds)
            Else
                If (m_refMsg Is Nothing) Then
                    m_refMsg = New Common.EkMessageHelper(m_RequestInfo)
                End If
                Throw New Exception(m_refMsg.GetMessage("com: user does not have permission"))
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally

        End Try
    End Sub


#End Region

#Region "GetAllPendingVerifiedUsers"

    ''' <summary>
    ''' Returns users still awaiting verification, each with a DisplayUserName entry added. Only
    ''' admins may call it. The record cap is 2000 when bMembershipUsers is True and 1000 otherwise,
    ''' and OrderBy is passed on to the data layer.
    ''' </summary>
    Public Function GetAllPendingVerifyUsers(ByVal OrderBy As String, Optional ByVal bMembershipUsers As Boolean = True) As Collection
        Dim cUser As Collection
        Dim cRetUser As New Collection
        Dim dataobj As DataIO.EkUserRW
        Dim iMaxRecs As Integer
        Dim iCallerId As Long

        ' The permission check uses the m_iCallerId field, while DeleteMembershipUsers checks
        ' m_RequestInfo.CallerId.
        iCallerId = m_iCallerId
        iMaxRecs = 1000
        Try
            If (Not IsAllowed(iCallerId, 0, "users", "IsAdmin", 0)) Then
                If (m_refMsg Is Nothing) Then
                    m_refMsg = New Common.EkMessageHelper(m_RequestInfo)
                End If
                Throw New Exception(m_refMsg.GetMessage("com: user does not have permission"))
            End If
            dataobj = New DataIO.EkUserRW(m_RequestInfo)
            If (bMembershipUsers) Then
                iMaxRecs = 2000
            End If
            cRetUser = dataobj.GetAllPendingVerifyUsers(iMaxRecs, OrderBy)
            For Each cUser In cRetUser
                ' The display name is built from the UserName and Domain entries. Each record is a
                ' Collection, and adding the key fails if a record already holds DisplayUserName.
                cUser.Add(FormatDisplayName(cUser("UserName"), cUser("Domain"), 0), "DisplayUserName")
            Next
            Return (cRetUser)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' The return value is fixed before Finally runs, so clearing these locals does not
            ' empty the collection the caller receives.
            cRetUser = Nothing
            cUser = Nothing
        End Try
        ' Reached only when the Catch path returns without throwing, and then the caller gets an
        ' empty collection.
        Return (New Collection)
    End Function

#End Region

#Region "Role Functions"

    ''' <summary>
    ''' Checks to see if a user or group is a member of a role, regardless of its permissions
    ''' </summary>
    ''' <param name="GroupFlag">True to check if a group is a member, False to check if a user is a member</param>
    Public Function IsARoleMember(ByVal RoleId As Long, ByVal UserId As Long, Optional ByVal GroupFlag As Boolean = False) As Boolean
        ' Delegates the role test to Content.EkContent. GroupFlag decides whether UserId is read
        ' as a user or a group id.
        Dim contentObj As Content.EkContent
        Try
            contentObj = New Content.EkContent(m_RequestInfo)
            Return (contentObj.IsARoleMember(RoleId, UserId, GroupFlag))
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try
        Return (False)
    End Function

    Public Function IsUserIdAdmin(ByVal userId As Long) As Boolean
        Try
            Return (UserRw.IsAdmin(userId))
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' The commerce-admin checks by id and by user name both go to a new EkUserRW. Unlike
    ''' IsARoleMember_CommerceAdmin, they have no shortcut for the internal admin.
    ''' </summary>
    Public Function IsUserIdCommerceAdmin(ByVal userId As Long) As Boolean
        Try
            Dim userApi As New DataIO.EkUserRW(m_RequestInfo)
            Return (userApi.IsUserIdCommerceAdmin(userId))
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally

        End Try
        Return (False)
    End Function

    Public Function IsUserNameCommerceAdmin(ByVal username As String) As Boolean
        Try
            Dim userApi As New DataIO.EkUserRW(m_RequestInfo)
            Return (userApi.IsUserNameCommerceAdmin(username))
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try
        Return (False)
    End Function

    Public Function IsAGroupMember(ByVal userId As Long, ByVal groupId As Long) As Boolean
        Try
            Dim userApi As New DataIO.EkUserRW(m_RequestInfo)
            Return (userApi.IsAGroupMember(userId, groupId))
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try
        Return (False)
    End Function

    ''' <summary>
    ''' Checks to see if a user or group is a member of a role for a SPECIFIC folder
    ''' </summary>
    ''' <param name="GroupFlag">True to check if a group is a member, False to check if a user is a member</param>
    Public Function IsARoleMemberForFolder(ByVal RoleId As Long, ByVal FolderId As Long, ByVal UserId As Long, Optional ByVal GroupFlag As Boolean = False) As Boolean
        Dim contentObj As Content.EkContent
        Try
            contentObj = New Content.EkContent(m_RequestInfo)
            Return (contentObj.IsARoleMemberForFolder(RoleId, FolderId, UserId, GroupFlag))
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try
        Return (False)
    End Function

    ''' <summary>
    ''' Returns whether currently logged-in user is a User Admin
    ''' </summary>
    Public Function IsARoleMember_UserAdmin() As Boolean
        ' The internal admin caller counts as a member without any role lookup. The two role
        ' checks below follow the same pattern.
        If m_RequestInfo.CallerId = EkConstants.InternalAdmin Then Return True
        Return IsARoleMember(EkEnumeration.CmsRoleIds.AdminUsers, m_RequestInfo.CallerId)
    End Function

    Public Function IsARoleMember_CommerceAdmin() As Boolean
        If m_RequestInfo.CallerId = EkConstants.InternalAdmin Then Return True
        Return IsARoleMember(EkEnumeration.CmsRoleIds.CommerceAdmin, m_RequestInfo.CallerId)
    End Function

    Public Function IsARoleMember_MemberAdmin() As Boolean
        If m_RequestInfo.CallerId = EkConstants.InternalAdmin Then Return True
        Return IsARoleMember(EkEnumeration.CmsRoleIds.MemberAdmin, m_RequestInfo.CallerId)
    End Function

#End Region


#Region "GetUserGroupList"
    ''' <summary>
    ''' Returns a list of the user groups of the given type
    ''' </summary>
    Public Function GetUserGroupList(ByVal GroupType As Common.EkEnumeration.UserTypes, ByVal OrderBy As String) As Generic.List(Of UserGroupData)
        ' GetAllUserGroups returns an array, which is copied into a list so callers get a
        ' Generic.List.
        Dim retObject As New Generic.List(Of UserGroupData)
        ' The zero-length starting array is replaced by the data-layer result before it is used.
        Dim returnable() As UserGroupData = Array.CreateInstance(GetType(UserGroupData), 0)

        Try
            returnable = (New DataIO.EkUserRW(m_RequestInfo)).GetAllUserGroups(GroupType, OrderBy)

            retObject.AddRange(returnable)

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally

        End Try
        Return (retObject)
    End Function

    ''' <summary>
    ''' Returns an array of ALL user groups that exist in this CMS
    ''' </summary>
    Public Function GetAllUserGroups(ByVal GroupType As Common.EkEnumeration.UserTypes, ByVal OrderBy As String) As Jallavik.Cms.UserGroupData()
        ' A PagingInfo created with 0 is passed to the paged overload, which returns the same
        ' array as the paged call.
        Dim totalPages As New PagingInfo(0)

        Return (GetAllUserGroups(GroupType, OrderBy, totalPages))
    End Function
#End Region

End Class
