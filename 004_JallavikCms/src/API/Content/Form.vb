' Exposes form operations by forwarding each call to the content API object: listing forms,
' reading one form with its title, fields, questions and a histogram, and submitting, updating,
' emailing or assigning a task for submitted data. Every method follows one sequence: store
' ContentApiInstance in contentAPI, make exactly one call on it, then call restoreActualUserID for
' the Content instance type in a Finally block. The Return expression is evaluated before Finally
' runs, so the restore comes after the forwarded call finishes, and also when that call throws.
' Nothing is caught here, so errors reach the caller unchanged.
Namespace API.Content
    ''' <summary>
    ''' Form API operates on forms created with the email form tool.  Email Forms
    ''' allow users to design forms that can be displayed to site visitors.  The form
    ''' data is persisted with the system.  Subscribers of the form are notified upon
    ''' form submission.
    ''' </summary>
    ''' <seealso cref="Jallavik.Cms.Framework.Content.FormManager"/>
    Public Class Form
        Inherits Content

        Public Function GetAllForms() As FormData()
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.GetAllForms
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        ''' <summary>
        ''' Returns the Boolean from AssignFormTask unchanged. SubmittedDataXml is passed as given;
        ''' SubmitFormFieldData's ByRef argument of the same name is one way a caller can obtain
        ''' such a string.
        ''' </summary>
        Public Function AssignFormTask(ByVal FormInfo As FormData, ByVal SubmittedDataXml As String) As Boolean
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.AssignFormTask(FormInfo, SubmittedDataXml)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        Public Sub EmailFormFieldData(ByVal FormInfo As FormData, ByVal SubmittedDataXml As String)
            Try
                contentAPI = ContentApiInstance
                contentAPI.EmailFormFieldData(FormInfo, SubmittedDataXml)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Sub

        ''' <summary>
        ''' Despite sharing the name GetAllForms, this overload sends Id to GetAllFormsByFolder, not
        ''' GetFormById, along with the sort string, language and result type.
        ''' </summary>
        Public Function GetAllForms(ByVal Id As Long, ByVal OrderBy As String, ByVal LanguageId As Integer, ByVal Type As ContentAPI.FormResultType) As FormData()
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.GetAllFormsByFolder(Id, OrderBy, LanguageId, Type)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        Public Function GetForm(ByVal Id As Long) As FormData
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.GetFormById(Id)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        Public Function GetFormDataHistogram(ByVal FormId As Long) As ArrayList
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.GetFormDataHistogramById(FormId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        ''' <summary>
        ''' Overload resolution picks among the three GetFormFieldData versions by argument types.
        ''' GetFormFieldData(5, 7) binds here because (Long, Long) matches exactly.
        ''' GetFormFieldData(5) binds to the date-range overload, with both dates defaulting to
        ''' empty strings.
        ''' </summary>
        Public Function GetFormFieldData(ByVal FormId As Long, ByVal FormDataId As Long) As FormSubmittedData
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.GetFormFieldDataByDataId(FormId, FormDataId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        ''' <summary>
        ''' Returns an array of submissions rather than a single one. StartDate and EndDate are
        ''' forwarded as unparsed strings.
        ''' </summary>
        Public Function GetFormFieldData(ByVal FormId As Long, Optional ByVal StartDate As String = "", Optional ByVal EndDate As String = "") As FormSubmittedData()
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.GetFormFieldDataById(FormId, StartDate, EndDate)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        ''' <summary>
        ''' Reaches a second GetFormFieldDataById overload. It differs from the date-range one by
        ''' its Long third argument.
        ''' </summary>
        Public Function GetFormFieldData(ByVal FormId As Long, ByVal FormFieldName As String, ByVal UserId As Long) As FormSubmittedData
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.GetFormFieldDataById(FormId, FormFieldName, UserId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        Public Function GetFormFieldList(ByVal FormId As Long) As FormFieldList
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.GetFormFieldList(FormId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        Public Function GetFormFieldQuestions(ByVal FormId As Long) As Hashtable
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.GetFormFieldQuestionsById(FormId)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        Public Function GetFormTitle(ByVal Id As Long) As String
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.GetFormTitleById(Id)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        ''' <summary>
        ''' SendNotification defaults to True, so a caller must pass False explicitly.
        ''' SubmittedDataXml is ByRef: whatever the forwarded call writes into it reaches the
        ''' caller's variable. When the argument is omitted, a temporary holding the default is used
        ''' and then discarded.
        ''' </summary>
        Public Sub SubmitFormFieldData(ByVal FormId As Long, ByVal Data As FormSubmittedData, Optional ByVal SendNotification As Boolean = True, Optional ByRef SubmittedDataXml As String = "")
            Try
                contentAPI = ContentApiInstance
                contentAPI.SubmitFormFieldData(FormId, Data, SendNotification, SubmittedDataXml)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Sub

        ''' <summary>
        ''' Needs both the form id and the submission id. SubmittedData is passed through without
        ''' checks here.
        ''' </summary>
        Public Sub UpdateFormFieldData(ByVal FormId As Long, ByVal FormDataId As Long, ByVal SubmittedData As FormSubmittedData)
            Try
                contentAPI = ContentApiInstance
                contentAPI.UpdateFormFieldData(FormId, FormDataId, SubmittedData)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Sub
    End Class
End Namespace
