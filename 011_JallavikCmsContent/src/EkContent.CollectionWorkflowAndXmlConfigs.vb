' Manages content collections: it reorders their items, runs their checkout, publish, submit and
' decline steps, and reads editor and XML configuration records. Each public method builds a fresh
' DataIO.EkContentRW from m_RequestInfo, hands the work to it, and routes any exception through
' EkException.ThrowException. Permission checks use IsAllowed and IsARoleMember against the caller
' in m_RequestInfo and m_iCallerId. Submit and decline calls may notify people by mail through
' peMailUserMessage. For submits, GetCollectionApproversIds supplies the recipients; for declines,
' the collection's stored UserID does.
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.Web.HttpContext
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Common.EkEnumeration
Imports Jallavik.Cms.Content.EkContentCollection
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Settings.User
Imports Jallavik.Cms.Common.Calendar
Imports Jallavik.Cms.DataIO.LicenseManager
Imports Jallavik.Cms.Framework.Settings.TaxonomySettings
Imports Jallavik.Cms.Framework.Settings
Imports Jallavik.Cms.Instrumentation

Partial Public Class EkContent
	Implements Jallavik.Cms.DataIO.IPermission

    ''' <summary>
    ''' Updates the item display order for a collection
    ''' </summary>
    ''' <param name="CollectionID">collection ID</param>
    ''' <param name="ItemList">list of ItemIDs (comma-delimited) in the display order</param>
    ''' <returns>Boolean: whether the request was successful</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function UpdateEcmCollectionItemOrder(ByVal CollectionID As Long, ByVal ItemList As String) As Boolean
        Dim dbHelper As DataIO.EkContentRW
        Dim CollData As Collection
        Dim UserData As Collection
        Dim CollItemData As Collection
        Dim idx As Long
        Dim i As Long
        Dim ContentCollectionData As New Collection
        Dim rawItems As String()
        Dim ItemListArray ' as array of items, each item data in array sub-element
        Dim EkUserRW As New DataIO.EkUserRW(m_RequestInfo)

        Try
            dbHelper = New DataIO.EkContentRW(m_RequestInfo)

            ' Reads the collection with content language 0. When approval is required, it reads it
            ' again with the fourth flag set, and that second result replaces the first.
            CollData = dbHelper.GetEcmCollectionByID(CollectionID, 0, True, False, False, Nothing, True)

            If CBool(CollData("ApprovalRequired")) Then
                ' using versions, this code gets the checked in data in contentlanguage 0
                CollData = dbHelper.GetEcmCollectionByID(CollectionID, 0, True, True, False, Nothing, True)
            End If

            If (CollData.Count = 0) Then
                Throw New Exception(GetMessage("com: collection not found"))
            End If

            ' An empty ItemList splits into one empty element, so the check below rejects it
            ' rather than treating it as an empty reorder.
            rawItems = Split(ItemList, ",")
            If (rawItems(LBound(rawItems)) = "") Then
                Throw New Exception("com: update collection request error; first elem is" & rawItems(LBound(rawItems)))
            End If

            ' The request must name exactly as many items as the collection holds. For example,
            ' "10|1033,12|1033" against a three-item collection is rejected as "2 <> 3".
            If ((UBound(rawItems) - LBound(rawItems) + 1) <> CollData("Contents").Count) Then
                Throw New Exception("com: update collection request error; " & UBound(rawItems) - LBound(rawItems) + 1 & " <> " & CollData("Contents").Count)
            End If

            ' Any one of these grants access: the Collections permission on the folder, or
            ' membership in AminCollectionMenu or CollectionAdmin.
            If Not IsAllowed(CType(CollData("FolderID"), Long), 0, "Folder", "Collections", 0) AndAlso _
                Not Me.IsARoleMember(EkEnumeration.CmsRoleIds.AminCollectionMenu, m_RequestInfo.CallerId, False) AndAlso _
                    Not Me.IsARoleMember(EkEnumeration.CmsRoleIds.CollectionAdmin, m_RequestInfo.CallerId, False) Then
                Throw New Exception(GetMessage("com: user does not have permission"))
            End If

            ' The caller's first and last names fill the editor fields of the header update below.
            UserData = EkUserRW.GetUserByID(Me.m_iCallerId, False, False)

            ' Title, template and description are HTML-decoded before being passed back to
            ' UpdateEcmCollectionItem. The other header fields are copied from the stored
            ' collection unchanged.
            CollItemData = New Collection
            CollItemData.Add(CollData("ApprovalRequired"), "ApprovalRequired")

            CollItemData.Add(EkFunctions.HtmlDecode(CStr(CollData("CollectionTitle"))), "CollectionTitle")
            CollItemData.Add(EkFunctions.HtmlDecode(CStr(CollData("CollectionTemplate"))), "CollectionTemplate")
            CollItemData.Add(EkFunctions.HtmlDecode(CStr(CollData("CollectionDescription"))), "CollectionDescription")
            CollItemData.Add(CollData("Recursive"), "Recursive")
            CollItemData.Add(CollData("FolderID"), "FolderID")
            CollItemData.Add(CollData("CollectionID"), "CollectionID")
            CollItemData.Add(UserData("FirstName"), "EditorFName")
            CollItemData.Add(UserData("LastName"), "EditorLName")
            CollItemData.Add(CollData("EnableReplication"), "EnableReplication")
            CollItemData.Add(Me.m_iCallerId, "UserID")
            dbHelper.UpdateEcmCollectionItem(CollItemData)

            ' The order request starts with two keyed fields, CollectionID and ApprovalRequired.
            ' One unkeyed sub-collection per item follows, in request order.
            CollItemData = New Collection
            CollItemData.Add(CollectionID, "CollectionID")
            CollItemData.Add(CollData("ApprovalRequired"), "ApprovalRequired")
            ' Order numbers count down from the item total, so the first listed item gets the
            ' highest value. For "10|1033,12|1033,15|1033", items 10, 12 and 15 get orders 3, 2
            ' and 1.
            idx = rawItems.Length

            For i = LBound(rawItems) To UBound(rawItems)
                ' Each element must have the form ContentID|ContentLanguage. An element without
                ' "|" has no index 1, and the resulting error goes to the catch block.
                ItemListArray = Split(rawItems(i), "|")
                ContentCollectionData.Add(ItemListArray(0), "ContentID")
                ContentCollectionData.Add(ItemListArray(1), "ContentLanguage")
                ContentCollectionData.Add(idx, "CollectionOrder")
                CollItemData.Add(ContentCollectionData, Nothing)
                ' A new collection for each item keeps every added entry a separate object.
                ' Reusing one instance would make all entries share the last item's values.
                ContentCollectionData = New Collection
                idx = idx - 1
            Next

            ' The boolean result of the data layer's order update is what the caller receives.
            Return dbHelper.UpdateEcmCollectionOrder(CollItemData)

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' Clears the local references on every exit path, including after an exception.
            dbHelper = Nothing
            CollData = Nothing
            CollItemData = Nothing
            UserData = Nothing
            ContentCollectionData = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Thin wrapper that passes the checkout to the data layer. No permission check is made here.
    ''' </summary>
    Public Function CheckoutEcmCollection(ByVal collectionId As Long) As Boolean
        Try
            Dim dbHelper As DataIO.EkContentRW = New DataIO.EkContentRW(m_RequestInfo)
            Return dbHelper.CheckoutEcmCollection(collectionId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Thin wrapper over the data layer's undo-checkout. Errors go through
    ''' EkException.ThrowException.
    ''' </summary>
    Public Function UndoCheckoutEcmCollection(ByVal collectionId As Long) As Boolean
        Try
            Dim dbHelper As DataIO.EkContentRW = New DataIO.EkContentRW(m_RequestInfo)
            Return dbHelper.UndoCheckoutEcmCollection(collectionId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Thin wrapper over the data layer's publish. Errors go through EkException.ThrowException.
    ''' </summary>
    Public Function PublishEcmCollection(ByVal collectionId As Long) As Boolean

        Try
            Dim dbHelper As DataIO.EkContentRW = New DataIO.EkContentRW(m_RequestInfo)
            Return dbHelper.PublishEcmCollection(collectionId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Submits a collection for approval. Approvers are mailed when the data layer returns False.
    ''' </summary>
    Public Function SubmitEcmCollection(ByVal collectionId As Long) As Boolean

        Dim success As Boolean = True
        Dim approverIDs As String()
        Dim mailBody As String = ""
        Dim mailSubject As String = ""
        Dim collectionTitle As String = ""

        Try
            ' fetch collection title for the stage collection
            Dim stgCollection As Collection = Nothing
            ' The title is read from the staged collection before submission, so it is available
            ' for the mail text. If the lookup returns Nothing, the title stays empty.
            stgCollection = GetEcmStageCollectionByID(collectionId, False, True, Nothing, False, False, True, "", "")
            If stgCollection IsNot Nothing Then
                collectionTitle = CStr(stgCollection("CollectionTitle"))
            End If

            Dim dbHelper As DataIO.EkContentRW = New DataIO.EkContentRW(m_RequestInfo)
            success = dbHelper.SubmitEcmCollection(collectionId)

            ' notify approver if approvers exists
            If success = False Then
                ' Entries that are empty or non-numeric are skipped below. This covers the leading
                ' empty entry that GetCollectionApproversIds always produces.
                approverIDs = GetCollectionApproversIds()
                If approverIDs IsNot Nothing Then
                    For Each approverStr As String In approverIDs
                        If approverStr <> "" AndAlso EkFunctions.IsNumeric(approverStr) Then
                            mailBody = GetMessage("email body: collection request for approval")
                            ' The @appCollectionTitle@ placeholder is replaced with the title
                            ' wrapped in double quotes. For example, a collection titled News
                            ' appears as "News" in the mail.
                            mailBody = mailBody.Replace("@appCollectionTitle@", """" & collectionTitle & """")
                            mailSubject = GetMessage("email subject: collection request for approval")
                            Me.peMailUserMessage(CLng(approverStr), mailBody, mailSubject)
                        End If
                    Next
                End If
            End If

            Return success

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same flow as SubmitEcmCollection, but uses the data layer's delete submission
    ''' and the "request for delete" message texts.
    ''' </summary>
    Public Function SubmitDeleteEcmCollection(ByVal collectionId As Long) As Boolean
        Dim success As Boolean = True
        Dim approverIDs As String()
        Dim mailBody As String = ""
        Dim mailSubject As String = ""

        Try
            ' fetch collection title
            Dim stgCollection As Collection = Nothing
            Dim collectionTitle As String = ""
            ' Reads the staged title before the delete submission, for use in the approver mail.
            stgCollection = GetEcmStageCollectionByID(collectionId, False, True, Nothing, False, False, True, "", "")
            If stgCollection IsNot Nothing Then
                collectionTitle = CStr(stgCollection("CollectionTitle"))
            End If

            Dim dbHelper As DataIO.EkContentRW = New DataIO.EkContentRW(m_RequestInfo)
            success = dbHelper.SubmitDeleteEcmCollection(collectionId)

            ' notify approver if approvers exists
            If success = False Then
                approverIDs = GetCollectionApproversIds()
                If approverIDs IsNot Nothing Then
                    For Each approverStr As String In approverIDs
                        If approverStr <> "" AndAlso EkFunctions.IsNumeric(approverStr) Then
                            mailBody = GetMessage("email body: collection request for delete")
                            mailBody = mailBody.Replace("@appCollectionTitle@", """" & collectionTitle & """")
                            mailSubject = GetMessage("email subject: collection request for delete")
                            Me.peMailUserMessage(CLng(approverStr), mailBody, mailSubject)
                        End If
                    Next
                End If
            End If

            Return success

        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Declines a pending approval. When the data layer returns False, the user recorded on the
    ''' collection is mailed, with the reason appended.
    ''' </summary>
    Public Function ApprovalDeclineEcmCollection(ByVal collectionId As Long, ByVal reason As String) As Boolean
        Dim success As Boolean = True
        Dim mailBody As String = ""
        Dim mailSubject As String = ""
        Dim collectionTitle As String = ""

        Try
            success = True
            Dim dbHelper As DataIO.EkContentRW
            dbHelper = New DataIO.EkContentRW(m_RequestInfo)
            success = dbHelper.ApprovalDeclineEcmCollection(collectionId)

            ' if the decline action finished without any exception, find the UserID(initiator of 
            ' the request) and send email to it saying declined
            If success = False Then
                ' The recipient is taken from the collection's UserID field. The mail is skipped
                ' when that field is empty or 0.
                Dim stagingCollection As Collection = GetEcmCollectionByID(collectionId, False, True, "", False, False, True, "", "")
                If stagingCollection IsNot Nothing Then
                    ' fetch collection title
                    collectionTitle = CStr(stagingCollection("CollectionTitle"))

                    If (stagingCollection("UserID").ToString() <> "" AndAlso stagingCollection("UserID") <> 0) Then
                        ' send the email to userid
                        mailBody = GetMessage("email body: collection request for approval denied")
                        mailBody = mailBody.Replace("@appCollectionTitle@", """" & collectionTitle & """")
                        mailSubject = GetMessage("email subject: collection request for approval denied")
                        ' The decline reason follows the message body after a single space. An
                        ' empty reason leaves just a trailing space.
                        Me.peMailUserMessage(CLng(stagingCollection("UserID")), mailBody & " " & reason, mailSubject)
                    End If
                End If

            End If
            success = False
            Return success
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors ApprovalDeclineEcmCollection, but mails the "request for delete denied" texts to the
    ''' recorded user.
    ''' </summary>
    Public Function DeleteDeclineEcmCollection(ByVal collectionId As Long, ByVal reason As String) As Boolean
        Dim success As Boolean = True
        Dim mailBody As String = ""
        Dim mailSubject As String = ""
        Dim collectionTitle As String = ""
        Try
            success = True
            Dim dbHelper As DataIO.EkContentRW
            dbHelper = New DataIO.EkContentRW(m_RequestInfo)
            success = dbHelper.ApprovalDeclineEcmCollection(collectionId)

            ' if the decline action finished without any exception, find the UserID(initiator of 
            ' the request) and send email to it saying declined
            If success = False Then
                Dim stagingCollection As Collection
                ' Looks up the collection to get the title and UserID for the mail. The mail is
                ' skipped if the lookup returns Nothing.
                stagingCollection = GetEcmCollectionByID(collectionId, False, True, "", False, False, True, "", "")
                If stagingCollection IsNot Nothing Then
                    'fetch collection title
                    collectionTitle = CStr(stagingCollection("CollectionTitle"))
                    If (CStr(stagingCollection("UserID")) <> "" AndAlso stagingCollection("UserID") <> 0) Then
                        ' send the email to userid
                        mailBody = GetMessage("email body: collection request for delete denied")
                        mailBody = mailBody.Replace("@appCollectionTitle@", """" & collectionTitle & """")
                        mailSubject = GetMessage("email subject: collection request for delete denied")
                        Me.peMailUserMessage(CLng(stagingCollection("UserID")), mailBody & " " & reason, mailSubject)
                    End If
                End If

            End If
            success = False
            Return success
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function
    ''' <summary>
    ''' Gathers approver user IDs from two sources for role 19: direct user members, then the users
    ''' of each member group. The result is a string array.
    ''' </summary>
    Private Function GetCollectionApproversIds() As String()
        Dim approverIDs As String = ""
        Dim intApproverIDs As String() = Nothing
        Dim EkUserRW As DataIO.EkUserRW
        Dim approverList As Collection
        Dim cmsAllGroupsRoles As RoleMemberData()
        Try
            EkUserRW = New DataIO.EkUserRW(m_RequestInfo)
            ' Starts as a one-element array holding "". If no approvers are found, callers receive
            ' that single empty entry rather than Nothing.
            ReDim intApproverIDs(0)
            intApproverIDs(0) = ""

            ' Get the role users for "Collections Approver" role
            cmsAllGroupsRoles = GetAllRoleUsers(19)
            If (Not cmsAllGroupsRoles Is Nothing) Then
                For Each cmsGroupRole As RoleMemberData In cmsAllGroupsRoles
                    If ((Not cmsGroupRole Is Nothing) AndAlso (cmsGroupRole.MemberType = RoleMemberData.RoleMemberType.User)) Then
                        ' Each ID is prefixed with a comma, so the joined string starts with ",".
                        ' For users 5 and 7 this gives ",5,7".
                        approverIDs &= "," & cmsGroupRole.MemberId
                    End If
                Next
            End If

            ' Get the role groups for "Collections Approver" role
            cmsAllGroupsRoles = GetAllRoleGroups(19)
            If (Not cmsAllGroupsRoles Is Nothing) Then
                For Each grpApproval As RoleMemberData In cmsAllGroupsRoles
                    If ((Not grpApproval Is Nothing) AndAlso (grpApproval.MemberType = RoleMemberData.RoleMemberType.Group)) Then
                        ' Expands each approving group into its users; every returned item is a
                        ' collection carrying a UserID field. A user who is both a direct member
                        ' and in a group appears twice, and the callers' loops mail each entry.
                        approverList = EkUserRW.GetUsersByGroupv2_0(grpApproval.MemberId, "username")
                        If (Not approverList Is Nothing) Then
                            For Each group As Collection In approverList
                                If (Not group Is Nothing) Then
                                    approverIDs &= "," & group("UserID")
                                End If
                            Next
                        End If
                    End If
                Next
            End If

            If (approverIDs <> "") Then
                ' The leading comma makes the split's first element empty. For example, ",5,7"
                ' becomes {"", "5", "7"}, and callers skip the empty element.
                intApproverIDs = approverIDs.Split(",")
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return intApproverIDs
    End Function
    ''' <summary>
    ''' Returns editor configuration options for the user and content IDs given in ConfigObj.
    ''' Reading one's own settings needs only a login; reading another user's needs admin rights.
    ''' </summary>
    Public Function GetEditorConfig(ByVal ConfigObj As Collection) As Collection
        Dim dt As New Collection
        Dim uID As Long = 0
        Dim ctntID As Long = 0
        Dim sXml As String = ""
        Dim sXsl As String = ""


        Try
            ' ConfigObj must contain the UserID and ContentID keys. A missing key raises an error
            ' that goes to the catch block.
            uID = ConfigObj("UserID")
            ctntID = ConfigObj("ContentID")

            'check permissions
            If (m_iCallerId <> uID) Then
                If Not (IsAllowed(0, 0, "folder", "IsAdmin", 0)) Then
                    Throw New Exception(GetMessage("com: user does not have permission"))
                End If
            Else
                If Not (IsAllowed(0, 0, "folder", "IsLoggedIn", 0)) Then
                    Throw New Exception(GetMessage("com: user does not have permission"))
                End If
            End If
            ' get options
            dt = New DataIO.EkContentRW(m_RequestInfo).GetConfigOptions(uID, sXsl, sXml, ctntID)

            Return dt
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try


        ' Reached only if the catch block returns without throwing.
        Return Nothing
    End Function

    ''' <summary>
    ''' Convenience overload that passes no type filter and keeps the permission check on.
    ''' </summary>
    Public Function GetAllXmlConfigurations(ByVal OrderBy As String) As Collection
        Return GetAllXmlConfigurations(OrderBy, Nothing)
    End Function

    ''' <summary>
    ''' Convenience overload that forwards the given type and turns permission checking on.
    ''' </summary>
    Public Function GetAllXmlConfigurations(ByVal OrderBy As String, ByVal Type As Nullable(Of EkEnumeration.XmlConfigType)) As Collection
        Return GetAllXmlConfigurations(OrderBy, Type, True)
    End Function

    ''' <summary>
    ''' Lists XML configurations in the requested order, optionally filtered by type.
    ''' </summary>
    Public Function GetAllXmlConfigurations(ByVal OrderBy As String, ByVal Type As Nullable(Of EkEnumeration.XmlConfigType), ByVal checkPermissions As Boolean) As Collection
        Dim dt As Collection = Nothing


        Try
            If (checkPermissions) Then
                ' A logged-in user or a member of AdminXmlConfig passes. With checkPermissions False, no
                ' check is made at all.
                If (False = IsAllowed(0, 0, "users", "IsLoggedIn", 0) AndAlso Not Me.IsARoleMember(EkEnumeration.CmsRoleIds.AdminXmlConfig, Me.m_RequestInfo.CallerId, False)) Then
                    Throw New Exception(GetMessage("com: user does not have permission"))
                End If
            End If

            ' Both the checked and unchecked paths use the same private loader, so the permission
            ' check is the only difference between them.
            dt = pGetAllXmlConfigurations(OrderBy, Type)
            Return dt
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Private loader overload that passes Nothing as the type.
    ''' </summary>
    Private Function pGetAllXmlConfigurations(ByVal OrderBy As String) As Collection
        Return pGetAllXmlConfigurations(OrderBy, Nothing)
    End Function

    ''' <summary>
    ''' Loads the list straight from the data layer with no permission check. This is why only the
    ''' public overload applies one.
    ''' </summary>
    Private Function pGetAllXmlConfigurations(ByVal OrderBy As String, ByVal Type As Nullable(Of EkEnumeration.XmlConfigType)) As Collection
        Dim dt As New Collection

        Try
            dt = New DataIO.EkContentRW(m_RequestInfo).GetAllXmlConfigurations(OrderBy, Type)
            Return dt
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other members, this one logs the exception and rethrows it with Throw, which
    ''' keeps the original stack trace.
    ''' </summary>
    Public Function GetXMLConfigType(ByVal xmlConfigId As Long) As EkEnumeration.XmlConfigType
        Try
            Return New DataIO.EkContentRW(m_RequestInfo).GetXMLConfigType(xmlConfigId)
        Catch ex As Exception
            EkException.LogException(ex)
            Throw
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Public entry point for one XML configuration. It relies on the private loader for path
    ''' completion.
    ''' </summary>
    Public Function GetXmlConfiguration(ByVal XmlID As Long) As Collection
        Dim xmlConfig As Collection = Nothing

        Try
            xmlConfig = pGetXmlConfiguration(XmlID)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return xmlConfig
    End Function

    ''' <summary>
    ''' Loads one XML configuration and passes it through pCompleteXmlPaths before returning it.
    ''' </summary>
    Private Function pGetXmlConfiguration(ByVal XmlID As Long) As Collection
        Dim xmlConfig As New Collection
        Dim result As Collection = Nothing

        Try
            xmlConfig = New DataIO.EkContentRW(m_RequestInfo).GetXmlConfiguration(XmlID)
            ' pCompleteXmlPaths receives the loaded collection. That same collection object is
            ' what gets returned.
            pCompleteXmlPaths(xmlConfig)
            result = xmlConfig
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' Clearing xmlConfig does not affect the return, because result still references the
            ' same collection.
            xmlConfig = Nothing
        End Try

        Return result
    End Function
End Class
