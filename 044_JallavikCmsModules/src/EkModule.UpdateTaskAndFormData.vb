' Updates workflow tasks and e-mails the new assignees. It also wraps the module data layer for
' form submissions, form histograms, form field data and rules. UpdateTask reads the stored task
' and checks the caller's permission. It then writes the change through EkModuleRW and builds a
' plain-text message from the task fields, the linked content and the assigner. Finally it sends
' that message to whichever user, group members or content editors the assignment change selects.
' Every form member creates a fresh EkModuleRW from the shared m_RequestInfo, forwards its
' arguments, and hands any exception to EkException.ThrowException.
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Site

Partial Public Class EkModule

    ''' <summary>
    ''' Message helper created lazily by UpdateTask the first time a permission check fails, then
    ''' reused by later calls on the same instance.
    ''' </summary>
    Private m_refMsg As Jallavik.Cms.Common.EkMessageHelper

#Region "funtions"

#Region "Calendar"

#Region "Membership"
#Region "Subscription"

#End Region
#End Region

#End Region

#Region "Task"
    ' Task#

    ''' <summary>
    ''' Update Task#
    ''' </summary>
    ''' <param name="TaskObj"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function UpdateTask(ByVal TaskObj) As Object
        ' Returns the Boolean in ret, which holds the UpdateTaskByID result unless a later e-mail
        ' send overwrites it. With several recipients, it ends as the result of the last send.
        Dim UserBase As Jallavik.Cms.DataIO.EkUserRW
        Dim ContentBase As Jallavik.Cms.DataIO.EkContentRW
        Dim ModuleBase As Jallavik.Cms.DataIO.EkModuleRW
        Dim AssignedByUser As Collection
        Dim QuickLinkItems As Collection
        Dim TemplateInfo As TemplateData
        Dim ret As Boolean
        Dim CurrentTask As Collection
        Dim UsersWithPermission As New Collection
        Dim Subject As String
        Dim Message As String
        Dim ContentData As Collection = Nothing
        Dim GroupUsers As Collection
        Dim tmpStr() As String, IsADIntegration As String
        Dim siteObj As Jallavik.Cms.Site.EkSite
        Dim siteVars As Hashtable
        Dim sAddr As String = "", sPort As String, sHref As String
        Dim sPriority As String = "", sStatus As String = "", sDisplayName As String
        Dim UserId As Long = m_RequestInfo.CallerId
        Dim rtnVal As Object
        Try
            ContentBase = New Jallavik.Cms.DataIO.EkContentRW(m_RequestInfo)
            UserBase = New Jallavik.Cms.DataIO.EkUserRW(m_RequestInfo)
            ModuleBase = New Jallavik.Cms.DataIO.EkModuleRW(m_RequestInfo)
            ' Read before UpdateTaskByID so that CurrentTask keeps the stored, pre-update assignee
            ' and group, which the notification rules below compare against the new values.
            CurrentTask = ModuleBase.GetTaskByID(TaskObj("TaskID")) 'Pre-initialization
            If CurrentTask.Count > 0 Then
                ' A failed permission check throws a localized message. The Catch block then sets
                ' rtnVal to False, so the True set here never reaches the caller.
                If Not bTaskPermission(UserId, CurrentTask) Then
                    rtnVal = True
                    If m_refMsg Is Nothing Then
                        m_refMsg = New Jallavik.Cms.Common.EkMessageHelper(m_RequestInfo)
                    End If
                    Throw New System.Exception(m_refMsg.GetMessage("com: user does not have permission"))
                End If
            Else
                ' An empty result means no stored task has this TaskID, so nothing is updated and
                ' no mail is sent.
                Throw New System.Exception("The Task Does Not Exist In The System.")
            End If
            ret = ModuleBase.UpdateTaskByID(TaskObj)
            Subject = "A task has been assigned to you."
            Message = "Task Title: " & TaskObj("TaskTitle")
            Message = Message & vbCrLf & "Task ID: " & CStr(TaskObj("TaskID"))
            ' Content details and the content URL appear in the message only when ContentID is
            ' numeric. The content-editor branch further down relies on ContentData having been
            ' loaded here.
            If Jallavik.Cms.Common.EkFunctions.IsNumeric(TaskObj("ContentID")) Then
                ContentData = ContentBase.GetContentByID(TaskObj("ContentID"), False, False, True)

                tmpStr = Split(",", " ")
                ' The URL is built from the split pieces: element 7 equal to "on" (any case)
                ' selects https, element 5 is the host, element 6 is the port, and element 3 is
                ' the path prefix. For example, port "8080" gives ":8080", while "80" adds no
                ' port.
                If UBound(tmpStr) > 4 Then
                    If LCase(tmpStr(7)) = "on" Then
                        sHref = "https://"
                    Else
                        sHref = "http://"
                    End If
                    If tmpStr(6) <> "80" Then
                        sPort = ":" & tmpStr(6)
                    Else
                        sPort = ""
                    End If
                    QuickLinkItems = ContentBase.GetLibItemByContentAndParentv2_0("quicklinks", ContentData("ContentID"), ContentData("FolderID"))
                    ' A quicklink for the content wins, and its library filename is used as the
                    ' page. Otherwise the folder's template file is used with "?id=" and the
                    ' content ID, so content 42 gives "...template.aspx?id=42". Spaces become %20
                    ' in both cases.
                    If QuickLinkItems.Count <> 0 Then
                        sAddr = sHref & tmpStr(5) & sPort & tmpStr(3) & Replace(QuickLinkItems(1)("LibraryFilename"), " ", "%20")
                    Else
                        TemplateInfo = ContentBase.GetTemplateByFolderId(ContentData("FolderID"))
                        sAddr = sHref & tmpStr(5) & sPort & tmpStr(3) & Replace(TemplateInfo.FileName, " ", "%20") & "?id=" & CLng(ContentData("ContentID"))
                    End If
                End If
                Message = Message & vbCrLf & "Associated Content: (" & CStr(ContentData("ContentID")) & ") " & CStr(ContentData("ContentTitle"))
                Message = Message & vbCrLf & "Content URL: " & sAddr
            End If
            AssignedByUser = UserBase.GetUserByID(TaskObj("AssignedByUserID"), False, False)
            'bug fix 46049
            'assigned by can be an AD domain user, so incase this is an AD user, send the full username.
            'include the domain if it is an AD user.
            siteObj = New Jallavik.Cms.Site.EkSite(m_RequestInfo)
            siteVars = siteObj.GetSiteVariables(UserId, False)
            ' The assigner may be a directory user, so the display name includes the domain only
            ' when AD integration is non-zero and the user has a domain. For example, UserName
            ' "editor" and Domain "corp" give "editor@corp".
            IsADIntegration = CLng(siteVars("ADIntegration"))
            If IsADIntegration = 0 Or AssignedByUser("Domain") = "" Then
                sDisplayName = AssignedByUser("UserName")
            Else
                sDisplayName = CStr(AssignedByUser("UserName")) & "@" & CStr(AssignedByUser("Domain"))
            End If
            'end bug fix 46049
            Message = Message & vbCrLf & "Assigned By: " & sDisplayName
            ' Priority codes "1" to "3" map to Low, Normal and High. Any other value leaves the
            ' line as "Priority: " with nothing after it.
            If TaskObj("Priority") = "1" Then
                sPriority = "Low"
            ElseIf TaskObj("Priority") = "2" Then
                sPriority = "Normal"
            ElseIf TaskObj("Priority") = "3" Then
                sPriority = "High"
            End If
            Message = Message & vbCrLf & "Priority: " & sPriority
            ' Status codes "1" to "5" map to the five named states, and any other value leaves the
            ' status text empty.
            If TaskObj("Status") = "1" Then
                sStatus = "Not Started"
            ElseIf TaskObj("Status") = "2" Then
                sStatus = "In Progress"
            ElseIf TaskObj("Status") = "3" Then
                sStatus = "Completed"
            ElseIf TaskObj("Status") = "4" Then
                sStatus = "Waiting on Someone Else"
            ElseIf TaskObj("Status") = "5" Then
                sStatus = "Deferred"
            End If
            Message = Message & vbCrLf & "Status: " & sStatus
            If TaskObj("StartDate") <> "" Then
                Message = Message & vbCrLf & "Start Date: " & TaskObj("StartDate")
            Else
                Message &= vbCrLf & "Start Date: [Not Specified]"
            End If
            If TaskObj("DueDate") <> "" Then
                Message = Message & vbCrLf & "Due Date: " & TaskObj("DueDate")
            Else
                Message &= vbCrLf & "Due Date: [Not Specified]"
            End If
            If TaskObj("Description") <> "" Then
                Message = Message & vbCrLf & "Description: " & vbCrLf & TaskObj("Description")
            Else
                Message &= vbCrLf & "Description: [Not Specified]"
            End If
            ' A direct user assignment takes precedence over a group. The assignee is mailed only
            ' when they are not the assigner and differ from the stored assignee, so saving a task
            ' without changing its assignee sends no repeat mail.
            If Jallavik.Cms.Common.EkFunctions.IsNumeric(TaskObj("AssignedToUserID")) Then
                If TaskObj("AssignedToUserID") <> TaskObj("AssignedByUserID") Then
                    If TaskObj("AssignedToUserID") <> CurrentTask("AssignedToUserID") Then
                        ret = Me.peMailUserMessage(TaskObj("AssignedToUserID"), Message, Subject)
                    End If
                End If
            ElseIf Jallavik.Cms.Common.EkFunctions.IsNumeric(TaskObj("AssignedToUserGroupID")) Then
                ' A non-zero group that differs from the stored group triggers mail to every
                ' member of that group except the assigner.
                If TaskObj("AssignedToUserGroupID") <> 0 Then
                    If TaskObj("AssignedToUserGroupID") <> CurrentTask("AssignedToUserGroupID") Then
                        GroupUsers = UserBase.GetUsersByGroupv2_0(TaskObj("AssignedToUserGroupID"), "")
                        For Each UsersWithPermission In GroupUsers
                            If UsersWithPermission("UserID") <> TaskObj("AssignedByUserID") Then
                                ret = Me.peMailUserMessage(UsersWithPermission("UserID"), Message, Subject)
                            End If
                            UsersWithPermission = Nothing
                            UsersWithPermission = New Collection
                        Next
                    End If
                ElseIf CurrentTask("AssignedToUserGroupID") <> "0" Then
                    If Jallavik.Cms.Common.EkFunctions.IsNumeric(TaskObj("ContentID")) Then
                        ' Inherited content takes its edit permissions from the folder it inherits
                        ' from, so that folder ID is queried. Otherwise the content's own
                        ' permissions are used.
                        If ContentData("Inherited") Then
                            GroupUsers = ContentBase.GetUsersWithPermission(ContentData("InheritedFrom"), "folder", "edit")
                        Else
                            GroupUsers = ContentBase.GetUsersWithPermission(TaskObj("ContentID"), "content", "edit")
                        End If
                        For Each UsersWithPermission In GroupUsers
                            ' Rows with an empty UserID are skipped, as is the assigner.
                            If UsersWithPermission("UserID") <> "" And UsersWithPermission("UserID") <> TaskObj("AssignedByUserID") Then
                                ret = Me.peMailUserMessage(UsersWithPermission("UserID"), Message, Subject)
                            End If
                            UsersWithPermission = Nothing
                            UsersWithPermission = New Collection
                        Next
                    End If
                End If
            End If
            rtnVal = ret
        Catch ex As Exception
            ' Marks the update as failed before the exception is passed on. The Finally block then
            ' clears the local references.
            rtnVal = False
            EkException.ThrowException(ex)
        Finally
            ModuleBase = Nothing
            siteObj = Nothing
            siteVars = Nothing
            GroupUsers = Nothing
            UsersWithPermission = Nothing
            ContentData = Nothing
            AssignedByUser = Nothing
            QuickLinkItems = Nothing
            CurrentTask = Nothing
        End Try
        Return (rtnVal)
    End Function

    '=============================================================

#End Region

#Region "FormInfo"

    ''' <summary>
    ''' Forwards a form submission to the data layer and returns the Long that it gives back.
    ''' </summary>
    Public Function AddFormData(ByVal FormId As Object, ByVal FormKeys As Collection, ByVal FormData As Collection, ByVal UserID As Long, Optional ByVal sLanguageId As String = "") As Long
        Dim ModuleBase As Jallavik.Cms.DataIO.EkModuleRW
        Try
            ModuleBase = New Jallavik.Cms.DataIO.EkModuleRW(Me.m_RequestInfo)
            AddFormData = ModuleBase.AddFormData(FormId, FormKeys, FormData, UserID, sLanguageId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ModuleBase = Nothing
        End Try
    End Function

    Public Function AddNewFormHistogram(ByVal FormId As Long) As Boolean
        ' The field list is fetched outside the Try block, so errors from GetFormFieldList do not
        ' pass through this method's handler.
        Dim FieldList As Jallavik.Cms.FormFieldList = GetFormFieldList(FormId)
        Dim retBool As Boolean
        Dim ContentBase As Jallavik.Cms.DataIO.EkModuleRW
        Try
            ' With no field list, nothing is written and the method returns False.
            If Not FieldList Is Nothing Then
                ContentBase = New Jallavik.Cms.DataIO.EkModuleRW(Me.m_RequestInfo)
                retBool = ContentBase.AddNewFormHistogram(FormId, FieldList)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ContentBase = Nothing
        End Try

        Return retBool
    End Function

    ''' <summary>
    ''' Gets a fresh list of fields from the form
    ''' and updates histogram table according to its content.
    ''' </summary>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Function UpdateFormHistogram(ByVal FormId As Long) As Boolean
        ' Unlike AddNewFormHistogram, this passes the field list on even when it is Nothing.
        Dim FieldList As FormFieldList = GetFormFieldList(FormId)
        Dim ContentBase As EkModuleRW
        Dim retBool As Boolean
        Try
            ContentBase = New EkModuleRW(Me.m_RequestInfo)
            retBool = ContentBase.UpdateFormHistogram(FormId, FieldList)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ContentBase = Nothing
        End Try

        Return retBool
    End Function

    Public Function AddFormHistogramInfo(ByVal FormId As Object, ByVal FormKeys As Collection, ByVal FormData As Collection) As Boolean
        Dim ContentBase As Jallavik.Cms.DataIO.EkModuleRW
        Try
            ContentBase = New Jallavik.Cms.DataIO.EkModuleRW(Me.m_RequestInfo)
            ' Stores histogram data for one submission by passing the key and data collections
            ' straight to the data layer.
            AddFormHistogramInfo = ContentBase.AddFormHistogramInfo(FormId, FormKeys, FormData)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ContentBase = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the data layer's DataSet for the criteria in FormData.
    ''' </summary>
    Public Function GetAllFormRawData(ByVal FormData As Collection) As DataSet
        Dim DS As DataSet
        Dim DBAccess As Jallavik.Cms.DataIO.EkModuleRW
        Try
            DBAccess = New Jallavik.Cms.DataIO.EkModuleRW(m_RequestInfo)
            DS = DBAccess.GetAllFormRawData(FormData)
            Return DS
        Catch ex As Exception
            GetAllFormRawData = Nothing
            EkException.ThrowException(ex)
        End Try
    End Function
    ''' <summary>
    ''' Same query criteria as GetAllFormRawData, returned as a Collection instead of a DataSet.
    ''' </summary>
    Public Function GetAllFormData(ByVal FormData As Collection) As Collection
        Dim BaseObjects As Collection
        Dim DBAccess As Jallavik.Cms.DataIO.EkModuleRW
        Try
            DBAccess = New Jallavik.Cms.DataIO.EkModuleRW(m_RequestInfo)
            BaseObjects = DBAccess.GetAllFormData(FormData)
            Return BaseObjects
        Catch ex As Exception
            GetAllFormData = Nothing
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Turns the ordered rows for one submission into a FormSubmittedData object. The first row
    ''' supplies the data ID and submit date, and every row adds one name/value item. For example,
    ''' three rows fill DataItems(0) to DataItems(2). When no rows come back, the method returns
    ''' Nothing.
    ''' </summary>
    Public Function GetFormFieldDataByDataId(ByVal FormID As Long, ByVal FormDataId As Long) As FormSubmittedData
        Dim ContentBase As EkModuleRW
        Dim FormDataCollection As Collection
        Dim cResultFormData As FormSubmittedData = Nothing
        Dim FormFieldDataObject As Collection
        Dim iRowCount As Integer
        Dim sFormFieldName As String
        Dim iFieldValueObject As Object
        ' Asks the data layer for the rows in order, so DataItems keeps the field order.
        Const ORDERED As Boolean = True

        Try
            ContentBase = New EkModuleRW(Me.m_RequestInfo)
            FormDataCollection = ContentBase.GetFormFieldDataByDataId(FormID, FormDataId, ORDERED)

            If (FormDataCollection.Count > 0) Then
                cResultFormData = New FormSubmittedData()
                ' The array is sized to the row count up front, and iRowCount is the fill index.
                ReDim cResultFormData.DataItems(FormDataCollection.Count - 1)

                iRowCount = 0
                For Each FormFieldDataObject In FormDataCollection
                    If (iRowCount = 0) Then
                        cResultFormData.FormDataID = FormFieldDataObject("form_data_id")
                        cResultFormData.DateSubmitted = EkFunctions.ReadDbDate(FormFieldDataObject("date_modified"))
                    End If
                    sFormFieldName = FormFieldDataObject("form_field_name")
                    iFieldValueObject = FormFieldDataObject("form_field_value")
                    cResultFormData.DataItems(iRowCount) = New FormFieldDataItem()
                    With cResultFormData.DataItems(iRowCount)
                        .FieldName = sFormFieldName
                        .DataValue = iFieldValueObject
                    End With
                    iRowCount += 1
                Next
            End If
            Return cResultFormData
        Catch ex As Exception
            ' Errors go to EkException.ThrowException, as in the other members.
            EkException.ThrowException(ex)
            Return cResultFormData
        Finally
            FormDataCollection = Nothing
            ContentBase = Nothing
        End Try
    End Function

    ''' <summary>
    ''' When SubmittedData is Nothing, the method returns without creating a data-layer object or
    ''' writing anything.
    ''' </summary>
    Public Sub UpdateFormFieldData(ByVal FormID As Long, ByVal FormDataId As Long, ByVal SubmittedData As FormSubmittedData, ByVal UserID As Long)
        Dim ContentBase As EkModuleRW

        Try
            If IsNothing(SubmittedData) Then
                Return
            End If
            ContentBase = New EkModuleRW(Me.m_RequestInfo)
            ContentBase.UpdateFormFieldData(FormID, FormDataId, SubmittedData, UserID)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ContentBase = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns the field definitions that the data layer gives for the form.
    ''' </summary>
    Public Function GetFormFieldsById(ByVal FormId As Long) As Collection
        Dim ContentBase As EkModuleRW
        Dim FieldCollection As Collection
        Try
            ContentBase = New EkModuleRW(Me.m_RequestInfo)
            FieldCollection = ContentBase.GetFormFieldsById(FormId)
            Return FieldCollection
        Catch ex As Exception
            GetFormFieldsById = Nothing
            EkException.ThrowException(ex)
        Finally
            ContentBase = Nothing
            FieldCollection = Nothing
        End Try
    End Function

    ''' <summary>
    ''' PagingData is ByRef, so when the caller passes nothing, the default created here (page 1,
    ''' 1000 rows per page) is visible to the caller after the call.
    ''' </summary>
    Public Function TransferFormVariable(ByVal objForm As Collection, Optional ByRef PagingData As PageRequestData = Nothing) As Collection
        Dim ContentBase As EkModuleRW
        Dim FormDefs As Collection
        If IsNothing(PagingData) Then
            PagingData = New PageRequestData
            PagingData.CurrentPage = 1
            PagingData.PageSize = 1000
        End If
        Try
            ContentBase = New EkModuleRW(Me.m_RequestInfo)
            FormDefs = ContentBase.TransferFormVariable(objForm, PagingData)
            Return FormDefs
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return Nothing
        Finally
            ContentBase = Nothing
            FormDefs = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Forwards the rule definition to the data layer and returns the Long that it gives back.
    ''' </summary>
    Public Function AddRule(ByVal RuleData) As Long
        Dim ContentBase As Jallavik.Cms.DataIO.EkModuleRW
        Try
            ContentBase = New Jallavik.Cms.DataIO.EkModuleRW(m_RequestInfo)
            AddRule = ContentBase.AddRule(RuleData)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ContentBase = Nothing
        End Try
    End Function

#End Region

#End Region

End Class
