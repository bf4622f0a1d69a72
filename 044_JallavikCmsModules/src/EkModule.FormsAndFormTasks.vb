#Region "Imports"
Imports System.Linq
Imports System.Collections.Generic
Imports System.Xml
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Library

#End Region

Partial Public Class EkModule

#Region "Members"

#End Region

#Region "FORMS"
    ''' <summary>
    ''' Creates a form as a content item, then adds a form record, a task and a library entry, in
    ''' that order. It returns the ID produced by the data layer's AddNewFormV42 call. When
    ''' RefLanguage and a positive FormId are given, the HTML and post-back teaser are copied from
    ''' that existing form in the reference language, so this is also the path for adding a form in
    ''' another language.
    ''' </summary>
    Public Function AddNewFormV42(ByVal formObj As Collection) As Long
        'content
        Dim contentReader As Jallavik.Cms.Content.EkContent
        'form
        Dim objModuleDataReader As Jallavik.Cms.DataIO.EkModuleRW
        'library
        Dim qrCollection2 As Collection
        ' Declared outside the Try so the Finally block can clear it.
        Dim oTemplateData As TemplateData = Nothing
        Try
            Dim qResult As Boolean = False
            Dim qrCollection As Collection
            Dim qrOriginalContent As Collection
            Dim contentDataReader As Jallavik.Cms.DataIO.EkContentRW = New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
            Dim strDefaultHtml As String
            Dim strDefaultPostBackHtml As String
            Dim lContentID As Long
            Dim objLibrary As EkLibrary
            Dim qrResult As Long
            Dim lLibraryID As Long
            Dim strTitle As String
            Dim bIsUpdatingExistingForm As Boolean = False

            Dim strUrlDelimiter As String

            If m_refMsg Is Nothing Then
                m_refMsg = New Jallavik.Cms.Common.EkMessageHelper(m_RequestInfo)
            End If
            ' The default body is a localized placeholder paragraph and a submit button, both in
            ' the current content language. A non-empty InitialForm value replaces it below.
            strDefaultHtml = "<p>&#160;</p>" & _
                             "<p align=""center"">" & m_refMsg.GetMessageForLanguage("lbl place form elements here", m_RequestInfo.ContentLanguage) & "</p>" & _
                             "<p>&#160;</p>" & _
                             "<p align=""center""><input type=""submit"" value=""" & m_refMsg.GetMessageForLanguage("button submit form", m_RequestInfo.ContentLanguage) & """ /></p>"
            ' DoesKeyExist is checked first because Collection.Item throws for a missing key. An
            ' empty InitialForm keeps the default.
            If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(formObj, "InitialForm") Then
                If CStr(formObj.Item("InitialForm")) <> "" Then
                    strDefaultHtml = formObj.Item("InitialForm")
                End If
            End If
            ' The post-back message is stored as the content teaser, not the body. InitialResponse
            ' overrides it under the same rules as InitialForm.
            strDefaultPostBackHtml = "<p>&#160;</p>" & _
                                       "<p>" & m_refMsg.GetMessageForLanguage("lbl place post back message here", m_RequestInfo.ContentLanguage) & "</p>"
            If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(formObj, "InitialResponse") Then
                If CStr(formObj.Item("InitialResponse")) <> "" Then
                    strDefaultPostBackHtml = formObj.Item("InitialResponse")
                End If
            End If
            '=================================================================
            'permission check
            If (Not IsAllowedv2_0(m_RequestInfo.CallerId, formObj.Item("FolderID"), "folder", "Add")) Then
                If m_refMsg Is Nothing Then
                    m_refMsg = New Jallavik.Cms.Common.EkMessageHelper(m_RequestInfo)
                End If
                Throw New Exception(m_refMsg.GetMessage("com: user does not have permission"))
            End If
            '=================================================================
            'add content
            contentReader = New Jallavik.Cms.Content.EkContent(m_RequestInfo)
            ' FormID 0 is passed because no form exists yet. A title that is blank after trimming
            ' throws before any content is written.
            strTitle = pMakeFormTitleUnique(CType(formObj.Item("FolderID"), Long), 0, CType(formObj.Item("FormTitle"), String))
            qrOriginalContent = New Collection
            Dim bIsUpdate As Boolean = False
            objModuleDataReader = New Jallavik.Cms.DataIO.EkModuleRW(m_RequestInfo)
            Dim iCurrentLang As Integer = Me.m_RequestInfo.ContentLanguage
            ' VB's And does not short-circuit, so FormId is converted to Long even when
            ' RefLanguage is empty. It must therefore always be numeric.
            If CType(formObj.Item("RefLanguage"), String) <> "" And CType(formObj.Item("FormId"), Long) > 0 Then
                ' ContentLanguage is shared request state. It is switched to the reference
                ' language only to read the original content and is set back right after, so the
                ' new content is added under the caller's language.
                m_RequestInfo.ContentLanguage = CType(formObj.Item("RefLanguage"), Integer)
                qrOriginalContent = contentDataReader.GetContentByID(CType(formObj.Item("FormId"), Long), False, False, True)
                m_RequestInfo.ContentLanguage = iCurrentLang
                ' Both sides are trimmed before the comparison. Only a real difference in HTML
                ' sets bIsUpdate, which later triggers PopulateFormValidation. The teaser is
                ' always taken from the original.
                If Trim(strDefaultHtml) <> Trim(CType(qrOriginalContent.Item("ContentHtml"), String)) Then
                    strDefaultHtml = Trim(CType(qrOriginalContent.Item("ContentHtml"), String))
                    bIsUpdate = True
                End If
                strDefaultPostBackHtml = Trim(CType(qrOriginalContent.Item("ContentTeaser"), String))
            End If
            ' These are the keys AddNewContentv2_0 receives. FormId is passed through as
            ' ContentID, and ContentLanguage is the caller's language, restored above.
            qrCollection = New Collection
            qrCollection.Add(strDefaultHtml, "ContentHtml")
            qrCollection.Add(strTitle, "ContentTitle")
            qrCollection.Add(formObj.Item("FormId"), "ContentID")
            qrCollection.Add("", "Comment")
            qrCollection.Add(formObj.Item("FolderID"), "FolderID")
            qrCollection.Add(m_RequestInfo.ContentLanguage, "ContentLanguage")
            qrCollection.Add("", "SearchText")
            qrCollection.Add("", "GoLive")
            qrCollection.Add("", "EndDate")
            qrCollection.Add(False, "AddToQlink")
            qrCollection.Add(Common.EkEnumeration.CMSContentType.Forms, "ContentType")
            '=================================================================
            'add summary, we need to pass form elements later.
            qrCollection.Add("", "ContentText")
            ' Left empty at creation. The real teaser is written by UpdateSummary once the content
            ' exists.
            qrCollection.Add("", "ContentTeaser")
            qrCollection.Add("", "ManualAlias")
            'add content
            lContentID = contentReader.AddNewContentv2_0(qrCollection)

            'update content/summary
            qrCollection = Nothing
            ' Reloaded so UpdateSummary gets the full stored record. Content whose status is not
            ' "O" is checked out first, and it is checked in once the summary is saved.
            qrCollection = contentDataReader.GetContentByID(lContentID, False, False, True)
            If qrCollection.Item("ContentStatus") <> "O" Then
                qResult = contentReader.CheckContentOutv2_0(lContentID)
            End If
            ' VB Collection keys ignore case, so removing "ContentTeaser" and adding
            ' "Contentteaser" replaces the teaser value under the same key.
            qrCollection.Remove("ContentTeaser")
            qrCollection.Add(strDefaultPostBackHtml, "Contentteaser")
            ' qResult is overwritten by each step and is not part of the return value.
            qResult = contentDataReader.UpdateSummary(qrCollection)
            qResult = contentReader.CheckIn(lContentID, "")

            qrCollection = Nothing
            'end adding 
            '=============================================================================
            'add formObj for placeholder form(form content).
            qrCollection2 = New Collection
            ' The form record gets the unique title and the new content ID, which ties the form to
            ' the content item created above.
            qrCollection2.Add(strTitle, "FormTitle")
            qrCollection2.Add(formObj.Item("FormDescription"), "FormDescription")
            qrCollection2.Add(formObj.Item("FormOutput"), "FormOutput")
            qrCollection2.Add(formObj.Item("Autofill"), "Autofill")
            qrCollection2.Add(formObj.Item("MailTo"), "MailTo")
            qrCollection2.Add(formObj.Item("MailCc"), "MailCc")
            qrCollection2.Add(formObj.Item("MailFrom"), "MailFrom")
            qrCollection2.Add(formObj.Item("MailSubject"), "MailSubject")
            qrCollection2.Add(formObj.Item("MailPreamble"), "MailPreamble")
            qrCollection2.Add(lContentID, "ContentID")
            qrCollection2.Add(formObj.Item("SendXmlPacket"), "SendXmlPacket") 'send xml packet to server

            ' This ID is what the function returns. Later steps do not change it.
            qrResult = objModuleDataReader.AddNewFormV42(qrCollection2)
            bIsUpdatingExistingForm = False
            ' Adds a GreenLit-type task for the new content. AddFormTask decides how the assignee
            ' is chosen.
            bIsUpdatingExistingForm = AddFormTask(formObj, lContentID, strTitle)
            ' Runs only when the HTML was taken from the reference-language form. It runs under
            ' RefLanguage and passes the request's OriginalLanguageId as FormLanguage.
            If True = bIsUpdate Then
                m_RequestInfo.ContentLanguage = CType(formObj.Item("RefLanguage"), Integer)
                Dim objParams As New Collection
                objParams.Add(lContentID, "FormId")
                objParams.Add(m_RequestInfo.OriginalLanguageId, "FormLanguage")
                objParams.Add(strDefaultHtml, "DefaultHtml")
                objParams.Add(m_RequestInfo.UserId, "UserId")
                Dim objValidation As Object = contentDataReader.PopulateFormValidation(objParams)
                objParams = Nothing
            End If

            ' adding library item for content 
            m_RequestInfo.ContentLanguage = m_RequestInfo.OriginalLanguageId
            ' ContentLanguage has just been set to OriginalLanguageId, so the library item is
            ' added under that language whichever branch ran above.
            objLibrary = New EkLibrary(m_RequestInfo)
            qrCollection2 = Nothing

            qrCollection2 = New Collection
            qrCollection2.Add("forms", "LibraryType")
            qrCollection2.Add(2, "ContentType") 'form id
            qrCollection2.Add(strTitle, "LibraryTitle")
            qrCollection2.Add(CLng(formObj.Item("FolderID")), "ParentID")
            qrCollection2.Add(m_RequestInfo.CallerId, "UserID")
            qrCollection2.Add(lContentID, "ContentID")

            ' check for the querystring to add as same 
            oTemplateData = contentDataReader.GetTemplateByFolderId(formObj.Item("FolderID"))
            If InStr(1, oTemplateData.FileName, "?") > 0 Then
                strUrlDelimiter = "&"
            Else
                strUrlDelimiter = "?"
            End If

            qrCollection2.Add((oTemplateData.FileName & strUrlDelimiter & "ekfrm=" & lContentID), "LibraryFilename")

            ' The item is added as EkConstants.InternalAdmin, and the ContentType from the
            ' collection is passed again as the third argument.
            lLibraryID = CLng(objLibrary.AddLibraryItemv2_0(qrCollection2, EkConstants.InternalAdmin, qrCollection2.Item("ContentType")))

            'object to send back to client
            AddNewFormV42 = qrResult
        Catch ex As Exception
            EkException.ThrowException(ex) 'propagate the exception to top.
        Finally
            ' Only local references are cleared here. No step above is undone when a later one
            ' fails.
            contentReader = Nothing
            objModuleDataReader = Nothing
            qrCollection2 = Nothing
            oTemplateData = Nothing
        End Try
    End Function ' end addnewform

    ''' <summary>
    ''' Adds one task for a form's content and returns AddTask's result, or False when no GreenLit
    ''' task type is found. formObj must hold the AssignTaskToUser and AssignTaskToUserGroup keys,
    ''' because Collection.Item throws for a missing key. TaskDescription is optional.
    ''' </summary>
    Private Function AddFormTask(ByVal formObj As Collection, ByVal lContentID As Long, ByVal strTitle As String) As Boolean
        Try
            Dim objTaskType As Jallavik.Cms.Content.EkTaskType = New Jallavik.Cms.Content.EkTaskType(m_RequestInfo)
            Dim objTask As Jallavik.Cms.Content.EkTask = New Jallavik.Cms.Content.EkTask(m_RequestInfo)
            Dim qrResult As Boolean = False
            Dim qrColl As Collection
            '' Add task
            With objTask
                .TaskTitle = strTitle
                ' An assignment to a user wins over one to a group. If both are empty, neither ID
                ' is set.
                If formObj.Item("AssignTaskToUser") <> "" Then
                    .AssignedToUserID = formObj.Item("AssignTaskToUser")
                ElseIf formObj.Item("AssignTaskToUserGroup") <> "" Then
                    .AssignToUserGroupID = formObj.Item("AssignTaskToUserGroup")
                End If
                .AssignorUserId = m_RequestInfo.UserId
                .ContentID = lContentID
                If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(formObj, "TaskDescription") Then
                    .Description = formObj.Item("TaskDescription")
                Else
                    .Description = ""
                End If
                ' New form tasks start with State 0. The tasks AssignFormTask creates from a
                ' submission use State 1.
                .State = 0
                .ContentLanguage = m_RequestInfo.ContentLanguage
                .LanguageID = m_RequestInfo.ContentLanguage
                ' The task type is the one registered for the GreenLit activity. The lookup must
                ' return a non-empty collection, otherwise no task is added.
                qrColl = objTaskType.GetTaskTypeByActivity(Common.EkEnumeration.TaskTypeActivity.GreenLit)
                If Not IsNothing(qrColl) Then
                    If (qrColl.Count > 0) Then
                        .TaskTypeID = qrColl.Item("task_type_id")
                        qrResult = .AddTask()
                    End If
                End If
            End With
            AddFormTask = qrResult

        Catch ex As Exception
            EkException.ThrowException(ex) 'propagate the exception to top.
        End Try
    End Function
    ''' <summary>
    ''' For each task on the form that is assigned to a user or a group, adds a new Publish-type
    ''' task with the same assignment, dates and priority. Its description is built from the
    ''' submitted data XML. Only the last AddTask result is returned, so an earlier failure followed
    ''' by a success returns True. With no qualifying tasks the result is False.
    ''' </summary>
    Public Function AssignFormTask(ByVal FormInfo As FormData, ByVal SubmittedDataXml As String) As Boolean
        Try

            Dim qrResult As Boolean = False
            Dim i As Long
            Dim objInTask As Jallavik.Cms.Content.EkTask = New Jallavik.Cms.Content.EkTask(m_RequestInfo)
            Dim objOutTask As Jallavik.Cms.Content.EkTask
            Dim objOutTasks As Jallavik.Cms.Content.EkTasks
            Dim strTemp As String
            Dim objTaskType As Jallavik.Cms.Content.EkTaskType
            Dim qrColl As Collection
            Dim lPublicTypeId As Long
            ' Tasks are looked up with the same arguments UpdateFormInfo uses to find a form's
            ' task.
            objOutTasks = objInTask.GetTasks(FormInfo.Id, 0, -1, 11, "", 0, Nothing, "")
            If Not (IsNothing(objOutTasks)) Then
                If (objOutTasks.Count > 0) Then
                    objTaskType = New Jallavik.Cms.Content.EkTaskType(m_RequestInfo)
                    ' If no Publish task type is found, lPublicTypeId stays 0 and the new tasks
                    ' are added with that type ID.
                    qrColl = objTaskType.GetTaskTypeByActivity(Common.EkEnumeration.TaskTypeActivity.Publish)
                    If Not IsNothing(qrColl) Then
                        If qrColl.Count > 0 Then
                            lPublicTypeId = qrColl.Item("task_type_id")
                        End If
                    End If
                    For i = 1 To objOutTasks.Count
                        objOutTask = objOutTasks.Item(i)
                        ' UpdateFormInfo uses -1 for no assignment. A task with neither a user nor
                        ' a group is skipped.
                        If (objOutTask.AssignedToUserID > -1) Or (objOutTask.AssignToUserGroupID > -1) Then
                            strTemp = objOutTask.Description 'maybe the description contains task default xsl
                            If IsNothing(strTemp) Then
                                strTemp = ""
                            End If

                            Try
                                ' A description holding an XSLT stylesheet is used as the
                                ' transform and is replaced by its output. Any other description
                                ' is kept as a prefix, and the output of
                                ' DefaultFormTaskDescription.xslt from controls\forms is appended
                                ' to it.
                                If (strTemp.IndexOf("<xsl:stylesheet") > -1) Then
                                    strTemp = Common.EkFunctions.XSLTransform(SubmittedDataXml, strTemp, False, False, Nothing, False, Nothing)
                                Else
                                    Dim strFormPath As String
                                    strFormPath = Common.EkFunctions.TellaraMapPath(m_RequestInfo.ApplicationPath) & "controls\forms\"

                                    strTemp = strTemp & Common.EkFunctions.XSLTransform(SubmittedDataXml, Common.EkFunctions.QualifyURL(strFormPath, "DefaultFormTaskDescription.xslt"), True, False, Nothing, False, Nothing)
                                End If
                            Catch ex As Exception
                                ' If either transform fails, the HTML-encoded submitted XML is
                                ' appended instead. In the stylesheet branch, strTemp still holds
                                ' the stylesheet text at that point, so the encoded data follows
                                ' it.
                                strTemp = strTemp & Common.EkFunctions.HtmlEncode(SubmittedDataXml)
                            End Try
                            ' The same EkTask instance is refilled and added for every qualifying
                            ' task, so each field set here overwrites the value from the previous
                            ' iteration.
                            With objInTask
                                .TaskTitle = objOutTask.TaskTitle
                                .AssignedToUserID = objOutTask.AssignedToUserID
                                .AssignToUserGroupID = objOutTask.AssignToUserGroupID
                                .AssignorUserId = objOutTask.AssignorUserId
                                .Priority = objOutTask.Priority
                                .Status = objOutTask.Status
                                .StartDate = objOutTask.StartDate
                                .DueDate = objOutTask.DueDate
                                .Description = strTemp
                                .State = 1
                                .ContentLanguage = objOutTask.ContentLanguage
                                .LanguageID = objOutTask.LanguageID
                                .TaskTypeID = lPublicTypeId
                                .ImpersonateUser = True
                                qrResult = .AddTask()
                            End With
                        End If
                    Next
                End If
            End If
            AssignFormTask = qrResult
        Catch ex As Exception
            EkException.ThrowException(ex) 'propagate the exception to top.
        End Try
    End Function
    ''' <summary>
    ''' Returns the forms in a folder that the caller may read. The caller needs ReadOnly on the
    ''' folder, or an exception is raised. Forms that inherit permissions are then kept, and the
    ''' rest only if the caller has ReadOnly on that form's content. An empty folder gives an empty
    ''' collection.
    ''' </summary>
    Public Function GetFormsByFolderID(ByVal folderID As Long) As Collection
        Dim i As Integer
        Dim qrColl As Collection
        Dim qrCollFilter As New Collection
        Dim objModuleDataReader As Jallavik.Cms.DataIO.EkModuleRW
        Try
            If (Not IsAllowedv2_0(m_RequestInfo.CallerId, folderID, "folder", "ReadOnly")) Then
                If m_refMsg Is Nothing Then
                    m_refMsg = New Jallavik.Cms.Common.EkMessageHelper(m_RequestInfo)
                End If
                Throw New Exception(m_refMsg.GetMessage("com: user does not have permission"))
            End If

            objModuleDataReader = New Jallavik.Cms.DataIO.EkModuleRW(m_RequestInfo)
            qrColl = objModuleDataReader.GetFormsByFolderID(folderID, "")
            'filter out records based on content permission.
            If qrColl.Count <> 0 Then
                For i = 1 To qrColl.Count
                    If Not CType(qrColl.Item(i)("InheritPermissions"), Boolean) Then
                        If IsAllowedv2_0(m_RequestInfo.CallerId, CType(qrColl.Item(i)("ContentID"), Long), "content", "ReadOnly") Then
                            qrCollFilter.Add(qrColl.Item(i))
                        End If
                    Else
                        qrCollFilter.Add(qrColl.Item(i))
                    End If
                Next
            End If
            ' The function's return value holds its own reference, so clearing qrCollFilter in
            ' Finally does not empty the result.
            GetFormsByFolderID = qrCollFilter
        Catch ex As Exception
            GetFormsByFolderID = Nothing
            EkException.ThrowException(ex) 'propagate the exception to top.
        Finally
            objModuleDataReader = Nothing
            qrColl = Nothing
            qrCollFilter = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves a form's settings, then updates or creates its task and renames its library item. It
    ''' returns the result of the last of these steps that ran: the library update when a library
    ''' item exists, otherwise the task update or add.
    ''' </summary>
    Public Function UpdateFormInfo(ByVal formObj As Collection) As Boolean
        Dim col As Collection
        Dim coltemp As Collection
        Dim colParam As Collection
        Dim objModuleDataReader As Jallavik.Cms.DataIO.EkModuleRW
        Try
            Dim retValue As Boolean
            Dim strTitle As String
            Dim i As Long
            Dim lFormTitleSave As String
            objModuleDataReader = New Jallavik.Cms.DataIO.EkModuleRW(m_RequestInfo)
            lFormTitleSave = CType(formObj.Item("FormTitle"), String)
            strTitle = lFormTitleSave

            ' Every form is scanned, not just those in this form's folder. When another form has
            ' exactly the requested title, the title goes through pMakeFormTitleUnique for this
            ' form's folder. With no clash it is saved as given, without trimming.
            col = objModuleDataReader.GetAllFormsInfo("form_title")
            If col.Count <> 0 Then
                For Each coltemp In col
                    lFormTitleSave = coltemp.Item("FormTitle")
                    i = CType(coltemp.Item("FormID"), Long)
                    ' FormIDs are compared as strings so the form being updated is not counted as
                    ' its own clash.
                    If (CType(formObj.Item("FormID"), String) <> CType(coltemp.Item("FormID"), String)) Then
                        If (CType(coltemp.Item("FormTitle"), String) = CType(formObj.Item("FormTitle"), String)) Then
                            strTitle = pMakeFormTitleUnique(CType(formObj.Item("FolderID"), Long), CType(formObj.Item("FormID"), Long), lFormTitleSave)
                        End If
                    End If
                Next coltemp
            End If
            colParam = New Collection
            colParam.Add(formObj.Item("FormID"), "FormID")
            colParam.Add(strTitle, "FormTitle")
            colParam.Add(formObj.Item("FormDescription"), "FormDescription")
            colParam.Add(formObj.Item("FormOutput"), "FormOutput")
            colParam.Add(formObj.Item("Autofill"), "Autofill")
            colParam.Add(formObj.Item("MailTo"), "MailTo")
            colParam.Add(formObj.Item("MailCc"), "MailCc")
            colParam.Add(formObj.Item("MailFrom"), "MailFrom")
            colParam.Add(formObj.Item("MailSubject"), "MailSubject")
            colParam.Add(formObj.Item("MailPreamble"), "MailPreamble")
            colParam.Add(formObj.Item("SendXmlPacket"), "SendXmlPacket")
            retValue = objModuleDataReader.UpdateFormById(colParam)
            ' adding task
            Dim objTask As Jallavik.Cms.Content.EkTask = New Jallavik.Cms.Content.EkTask(m_RequestInfo)
            Dim objTasks As Jallavik.Cms.Content.EkTasks
            Dim qrColl As Collection
            ' Only the first task found for the form is updated. If none exists, one is created
            ' with AddFormTask.
            objTasks = objTask.GetTasks(CType(formObj.Item("FormID"), Long), 0, -1, 11, "", 0, Nothing, "")
            If Not IsNothing(objTasks) AndAlso objTasks.Count > 0 Then
                objTask = objTasks.Item(1)
                With objTask
                    ' Both assignments are reset to -1 first, so switching from a user to a group,
                    ' or to neither, clears the old assignment.
                    .AssignedToUserID = -1
                    .AssignToUserGroupID = -1
                    If formObj.Item("AssignTaskToUser") <> "" Then
                        .AssignedToUserID = formObj.Item("AssignTaskToUser")
                    ElseIf formObj.Item("AssignTaskToUserGroup") <> "" Then
                        .AssignToUserGroupID = formObj.Item("AssignTaskToUserGroup")
                    End If
                    .AssignedByUserID = CType(m_RequestInfo.UserId, String)
                    ' Without a TaskDescription key, the existing description is kept.
                    If Jallavik.Cms.Common.EkFunctions.DoesKeyExist(formObj, "TaskDescription") Then
                        .Description = formObj.Item("TaskDescription")
                    End If

                End With
                retValue = objTask.UpdateTask()
            Else
                ' The new task takes the requested FormTitle from formObj, not the checked
                ' strTitle.
                retValue = AddFormTask(formObj, CType(formObj.Item("FormID"), Long), formObj.Item("FormTitle"))
            End If
            ' handle update in library
            Dim objLibrary As EkLibrary
            objLibrary = New EkLibrary(m_RequestInfo)
            ''get library item
            qrColl = objLibrary.GetLibraryItemByContentID(formObj.Item("FormID"), -9999, False)
            If Not IsNothing(qrColl) Then

                If (qrColl.Count > 0) Then
                    colParam = Nothing
                    colParam = New Collection
                    colParam.Add(qrColl.Item("libraryID"), "LibraryId")
                    colParam.Add(qrColl.Item("ParentID"), "ParentID")
                    colParam.Add(qrColl.Item("libraryFilename"), "libraryFilename")
                    colParam.Add(qrColl.Item("ContentType"), "ContentType")
                    colParam.Add(formObj.Item("FormID"), "ContentId")
                    colParam.Add("forms", "LibraryType")
                    colParam.Add(strTitle, "LibraryTitle")
                    retValue = objLibrary.UpdateLibraryItemByIDv2_0(colParam, m_RequestInfo.CallerId, -1)
                End If
            End If
            ' retValue holds only the last step's result, because each step overwrites the one
            ' before.
            UpdateFormInfo = retValue
        Catch ex As Exception
            EkException.ThrowException(ex) 'propagate the exception to top.
        Finally
            col = Nothing
            coltemp = Nothing
            objModuleDataReader = Nothing
            colParam = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Delegates the check to the data layer. If EkException.ThrowException returns instead of
    ''' throwing, the caller gets "".
    ''' </summary>
    Public Function IsEmailOrDb(ByVal strData As String) As String
        Dim objModuleDataReader As Jallavik.Cms.DataIO.EkModuleRW
        Try
            objModuleDataReader = New Jallavik.Cms.DataIO.EkModuleRW(m_RequestInfo)
            IsEmailOrDb = objModuleDataReader.IsEmailOrDb(strData)
        Catch ex As Exception
            IsEmailOrDb = ""
            EkException.ThrowException(ex) 'propagate the exception to top.
        Finally
            objModuleDataReader = Nothing
        End Try
    End Function
#End Region





    ''' <summary>
    ''' Delegates to the data layer. pollFieldName defaults to "" and is passed through unchanged.
    ''' </summary>
    Public Function GetFormSubmissionCountById(ByVal cID As Long, Optional ByVal pollFieldName As String = "") As Long
        Dim qrColl As Collection
        Dim objModuleDataReader As Jallavik.Cms.DataIO.EkModuleRW
        Try

            objModuleDataReader = New Jallavik.Cms.DataIO.EkModuleRW(m_RequestInfo)

            Return objModuleDataReader.GetFormSubmissionCountById(cID, pollFieldName)

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            objModuleDataReader = Nothing
            qrColl = Nothing
        End Try
    End Function
End Class
