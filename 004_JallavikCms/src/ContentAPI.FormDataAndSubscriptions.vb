' Exposes form, validation-rule, integrated-folder and subscription operations on ContentAPI by
' passing calls through to EkContentRef and EkModuleRef. Many methods wrap the call in Try and
' pass any exception to EkException.ThrowException. The subscription methods also turn the row
' collections returned by EkContentRef into SubscriptionData and SubscriptionPropertiesData
' objects. Form submission follows a chain of calls: SubmitFormFieldData can hand back the
' submitted XML through a ByRef parameter, and EmailFormFieldData and AssignFormTask each take a
' SubmittedDataXml string.
Imports System.Collections.Generic
Imports System.Diagnostics.CodeAnalysis

Imports Jallavik.Cms.Commerce
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.DataIO.LicenseManager
Imports Jallavik.Cms.Framework.Translation
Imports Jallavik.Cms.Framework.UI
Imports Jallavik.Cms.Localization
Imports Jallavik.Cms.Organization
Imports Jallavik.Cms.BusinessObjects.Lib.Addon.WebDav
Imports Jallavik.Cms.Widget
Imports System.Linq

Partial Public Class ContentAPI
    Inherits CommonApi

    '*******************************  FORMS - ***************************
    Public Function GetIntegratedFolders() As IntegratedFolderData()
        ' Any failure is passed to EkException.ThrowException rather than returned to the caller
        ' directly.
        Try
            Return EkContentRef.GetIntegratedFolders()
        Catch ex As Exception
            EkException.ThrowException(ex)
            ' Runs only if ThrowException returns normally, and then the caller gets Nothing.
            Return Nothing
        End Try
    End Function

    Public Function GetIntegratedFolderByID(Id As Long) As IntegratedFolderData
        ' Starts as Nothing so that a failed lookup returns Nothing if ThrowException returns.
        Dim iFolderData As IntegratedFolderData = Nothing
        Try
            iFolderData = EkContentRef.GetIntegratedFolderByID(Id)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return iFolderData
    End Function

    Public Sub UpdateIntegratedFolderByID(integratedFolder As IntegratedFolderData)
        Try
            EkContentRef.UpdateIntegratedFolderByID(integratedFolder)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    Public Sub AddIntegratedFolder(integratedFolder As IntegratedFolderData)
        Try
            EkContentRef.AddIntegratedFolder(integratedFolder)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    Public Sub DeleteIntegratedFolder(Id As Long)
        Try
            EkContentRef.DeleteIntegratedFolder(Id)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the form field answers for the specified form.
    ''' </summary>
    Public Function GetFormFieldDataById(ByVal FormId As Long, _
        Optional ByVal StartDate As String = "", Optional ByVal EndDate As String = "") As FormSubmittedData()
        ' Passes -1 where the next overload passes its UserId. The remaining filter arguments get
        ' empty strings and Nothing.
        Return EkModuleRef.GetFormFieldDataById(FormId, StartDate, EndDate, -1, "", "", Nothing, "")
    End Function


    ''' <summary>
    ''' Returns the form field answers for the specified form.
    ''' </summary>
    Public Function GetFormFieldDataById(ByVal FormId As Long, ByVal UserId As Long, _
        Optional ByVal StartDate As String = "", Optional ByVal EndDate As String = "") As FormSubmittedData()
        ' Same call as the overload above, but filtered by the given user id.
        Return EkModuleRef.GetFormFieldDataById(FormId, StartDate, EndDate, UserId, "", "", Nothing, "")
    End Function

    Public Function GetFormFieldDataById(ByVal FormId As Long, ByVal FormFieldName As String, ByVal UserId As Long) As FormSubmittedData
        Dim data() As FormSubmittedData = Nothing
        Dim retValue As FormSubmittedData = Nothing

        ' Filters by field name and user. Only the first element of the returned array is kept,
        ' and a Nothing array gives back Nothing.
        data = EkModuleRef.GetFormFieldDataById(FormId, String.Empty, String.Empty, UserId, String.Empty, FormFieldName, Nothing, "")
        If (Not data Is Nothing) Then
            retValue = data(0)
        End If
        Return retValue
    End Function

    Public Function GetFormFieldDataByDataId(ByVal FormId As Long, ByVal FormDataId As Long) As FormSubmittedData
        Return EkModuleRef.GetFormFieldDataByDataId(FormId, FormDataId)
    End Function

    Public Sub UpdateFormFieldData(ByVal FormId As Long, ByVal FormDataId As Long, ByVal SubmittedData As FormSubmittedData)
        ' UserId is not a parameter of this method. It is resolved from this class or its base, so
        ' the update always carries that member's value.
        EkModuleRef.UpdateFormFieldData(FormId, FormDataId, SubmittedData, UserId)
    End Sub

    ''' <summary>
    ''' SubmittedDataXml is ByRef, so the caller can read back whatever string EkModuleRef sets.
    ''' That string can then be passed to EmailFormFieldData or AssignFormTask.
    ''' </summary>
    Public Sub SubmitFormFieldData(ByVal FormId As Long, ByVal Data As FormSubmittedData, Optional ByVal SendNotification As Boolean = True, Optional ByRef SubmittedDataXml As String = "")
        EkModuleRef.SubmitFormFieldData(FormId, Data, SendNotification, SubmittedDataXml, Nothing)
    End Sub

    ''' <summary>
    ''' Sends form data XSLT and assignment notifications.
    ''' </summary>
    Public Sub EmailFormFieldData(ByVal FormInfo As FormData, ByVal SubmittedDataXml As String)
        ' The third argument is always False here, so callers cannot choose that option through
        ' this wrapper.
        EkModuleRef.EmailFormFieldData(FormInfo, SubmittedDataXml, False)
    End Sub

    ''' <summary>
    ''' Assigns a submitted form to the person or group if not already assigned.
    ''' </summary>
    ''' <returns>true if folder is configured to use Tasks and assign form, false if not</returns>
    Public Function AssignFormTask(ByVal FormInfo As FormData, ByVal SubmittedDataXml As String) As Boolean
        ' The Boolean comes straight from EkModuleRef, with no exception handling in this wrapper.
        Return EkModuleRef.AssignFormTask(FormInfo, SubmittedDataXml)
    End Function

    ''' <summary>
    ''' Returns list of form fields
    ''' </summary>
    Public Function GetFormFieldList(ByVal FormId As Long) As FormFieldList
        ' Reads the field list of a stored form by its id. The overload below parses it from HTML
        ' markup instead.
        Return EkContentRef.GetFormFieldList(FormId)
    End Function
    Public Function GetFormFieldList(ByVal Html As String) As FormFieldList
        ' Builds the field list from an HTML string instead of a stored form.
        Return EkContentRef.GetFormFieldList(Html)
    End Function

    Public Function GetFormFieldQuestionsById(ByVal FormId As Long) As Hashtable
        ' Returns the module's Hashtable unchanged, and no key or value layout is applied here.
        Return EkModuleRef.GetFormFieldQuestionsById(FormId)
    End Function

    ''' <summary>
    ''' pagedata is passed through untouched, so its keys must match what EkModuleRef.UpdateRule
    ''' reads.
    ''' </summary>
    Public Sub UpdateRule(ByVal pagedata As Collection)
        Try
            EkModuleRef.UpdateRule(pagedata)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    Public Function AddRule(ByVal pagedata As Collection) As Long
        Try
            Return EkModuleRef.AddRule(pagedata)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Builds one FormValidationData from the rule rows returned for the form and rule ids.
    ''' </summary>
    Public Function GetRuleToEdit(ByVal FormId As Long, ByVal RuleId As Long) As FormValidationData
        Dim pagedata As Collection
        Dim retValue As FormValidationData = Nothing
        Try
            pagedata = EkModuleRef.GetAllRulesToEdit(FormId, RuleId)
            ' An empty collection leaves retValue as Nothing. Otherwise only the first row is
            ' read.
            If (pagedata.Count > 0) Then
                retValue = New FormValidationData
                ' Collections are 1-based, so pagedata(1) is the first row, and each field is
                ' looked up by its column name.
                retValue.Id = pagedata(1)("VALIDATION_ID")
                retValue.Type = pagedata(1)("VALIDATION_TYPE")
                retValue.MinVal = pagedata(1)("MIN_VAL")
                retValue.MaxVal = pagedata(1)("MAX_VAL")
                retValue.Message = pagedata(1)("VALIDATION_MESSAGE")
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return retValue
    End Function

    ''' <summary>
    ''' Returns the enumeration collection unchanged, or Nothing if the call fails and
    ''' ThrowException returns.
    ''' </summary>
    Public Function GetAllValidationEnum(ByVal Element As String, ByVal ElementType As String, ByVal Logic As Boolean) As Collection
        Dim pagedata As Collection = Nothing
        Try
            pagedata = EkModuleRef.GetAllValidationEnum(Element, ElementType, Logic)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return pagedata
    End Function

    ''' <summary>
    ''' Returns the form with validation
    ''' </summary>
    Public Function GetFormWithValidation(ByVal Id As Long) As FormData
        ' Uses the request's default content language, so callers without a language id go through
        ' the two-argument overload.
        Return GetFormWithValidation(Id, RequestInformationRef.DefaultContentLanguage)
    End Function

    Public Function GetFormWithValidation(ByVal Id As Long, ByVal LanguageId As Integer) As FormData
        Dim formData As FormData = Nothing
        Try
            formData = EkModuleRef.GetFormWithValidation(Id, LanguageId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return formData
    End Function
    ''' <summary>
    ''' An empty pollFieldName is passed through as is. The count stays 0 if the call fails and
    ''' ThrowException returns.
    ''' </summary>
    Public Function GetFormSubmissionCountById(ByVal cID As Long, Optional ByVal pollFieldName As String = "") As Long
        Dim count As Long = 0
        Try
            count = EkModuleRef.GetFormSubmissionCountById(cID, pollFieldName)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return count
    End Function
    '*******************************  - FORMS ***************************

    '*******************************  SUBSCRIPTIONS - ***************************

    Public Function GetAllSubscriptions() As SubscriptionData()
        ' Each of the list methods below maps the same four columns (ID, name, enable,
        ' content_language) into SubscriptionData.
        Dim sc As Collection
        Dim retval As SubscriptionData() = Nothing
        Dim i As Integer = 0
        Try
            sc = EkContentRef.GetAllSubscriptions()
            ' An empty collection leaves retval as Nothing, not an empty array, so callers must
            ' test for Nothing.
            If (sc.Count > 0) Then
                ' Sizes the array to match the 1-based collection. For example, 3 rows give ReDim
                ' retval(2), and i = 1..3 fills indices 0..2.
                ReDim retval(sc.Count - 1)
                For i = 1 To sc.Count
                    retval(i - 1) = New SubscriptionData
                    ' sc(i) is one row, and its fields are looked up by column name. Assigning
                    ' them to typed properties relies on implicit conversion.
                    retval(i - 1).Id = sc(i)("ID")
                    retval(i - 1).Name = sc(i)("name")
                    retval(i - 1).Enable = sc(i)("enable")
                    retval(i - 1).LanguageId = sc(i)("content_language")
                Next
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return retval
    End Function

    Public Function GetAllActiveSubscriptions() As SubscriptionData()
        Dim sc As Collection
        Dim retval As SubscriptionData() = Nothing
        Dim i As Integer = 0
        Try
            ' Same mapping as GetAllSubscriptions, but over the active-only result.
            sc = EkContentRef.GetAllActiveSubscriptions()
            If (sc.Count > 0) Then
                ReDim retval(sc.Count - 1)
                For i = 1 To sc.Count
                    retval(i - 1) = New SubscriptionData
                    retval(i - 1).Id = sc(i)("ID")
                    retval(i - 1).Name = sc(i)("name")
                    retval(i - 1).Enable = sc(i)("enable")
                    retval(i - 1).LanguageId = sc(i)("content_language")
                Next
            Else
                ' Redundant with the initial value, but it makes the Nothing-on-empty rule
                ' explicit.
                retval = Nothing
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return retval
    End Function

    Public Function GetSubscriptionsForContent(ContentId As Long) As SubscriptionData()
        Dim sc As Collection
        Dim retval As SubscriptionData() = Nothing
        Dim i As Integer = 0
        Try
            ' The rows here are the subscriptions linked to the given content id.
            sc = EkContentRef.GetSubscriptionsForContent(ContentId)
            If (sc.Count > 0) Then
                ReDim retval(sc.Count - 1)
                For i = 1 To sc.Count
                    retval(i - 1) = New SubscriptionData
                    retval(i - 1).Id = sc(i)("ID")
                    retval(i - 1).Name = sc(i)("name")
                    retval(i - 1).Enable = sc(i)("enable")
                    retval(i - 1).LanguageId = sc(i)("content_language")
                Next
            Else
                retval = Nothing
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return retval
    End Function

    Public Function GetSubscriptionPropertiesForContent(ContentId As Long) As SubscriptionPropertiesData
        Dim sc As Collection
        Dim retval As SubscriptionPropertiesData = Nothing
        Dim arr As Array
        Try
            ' The properties come back as a single row whose value_string holds every setting in
            ' one semicolon-separated string.
            sc = EkContentRef.GetSubscriptionPropertiesForContent(ContentId)
            If (sc.Count > 0) Then
                ' Each position in the split array maps to a fixed property. Index 13 is never
                ' read, and index 15 is optional.
                arr = sc("value_string").ToString().Split(";")
                retval = New SubscriptionPropertiesData
                ' Array elements are strings, so each assignment depends on implicit conversion to
                ' the property's type.
                retval.BreakInheritance = arr(0)
                retval.NotificationType = arr(1)
                retval.SuspendNextNotification = arr(2)
                retval.SendNextNotification = arr(3)
                retval.Subject = arr(4)
                retval.URL = arr(5)
                retval.EmailFrom = arr(6)
                retval.FileLocation = arr(7)
                retval.WebLocation = arr(8)
                retval.OptOutID = arr(9)
                retval.DefaultMessageID = arr(10)
                retval.SummaryID = arr(11)
                retval.ContentID = arr(12)
                ' A ContentID of -1 stores the literal marker "[[use current]]" instead of a
                ' title.
                If (retval.ContentID = -1) Then
                    retval.UseContentTitle = "[[use current]]"
                ElseIf (retval.ContentID > 0) Then
                    Dim cd As New ContentData
                    cd = GetContentById(retval.ContentID, ContentAPI.ContentResultType.Published)
                    If (Not cd Is Nothing) Then
                        retval.UseContentTitle = cd.Title
                    Else
                        retval.UseContentTitle = ""
                    End If
                    cd = Nothing
                Else
                    ' A ContentID of 0, or below -1, gives an empty title.
                    retval.UseContentTitle = ""
                End If
                retval.UnsubscribeID = arr(14)
                ' Older strings have 15 fields and newer ones 16. With 15, for example,
                ' UseContentLink falls back to 0.
                If (arr.Length = 16) Then
                    retval.UseContentLink = arr(15)
                Else
                    retval.UseContentLink = 0
                End If
            Else
                ' No stored properties yields Nothing, and callers must handle that.
                retval = Nothing
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' Clears the locals on every path, including after an exception.
            sc = Nothing
            arr = Nothing
        End Try
        Return retval
    End Function
    
    Public Function GetSubscriptionPropertiesForFolder(FolderId As Long) As SubscriptionPropertiesData
        Dim sc As Collection
        Dim retval As SubscriptionPropertiesData = Nothing
        Dim arr As Array
        Try
            ' Same parsing as GetSubscriptionPropertiesForContent, with one difference in how the
            ' title lookup fails.
            sc = EkContentRef.GetSubscriptionPropertiesForFolder(FolderId)
            If (sc.Count > 0) Then
                arr = sc("value_string").ToString().Split(";")
                retval = New SubscriptionPropertiesData
                retval.BreakInheritance = arr(0)
                retval.NotificationType = arr(1)
                retval.SuspendNextNotification = arr(2)
                retval.SendNextNotification = arr(3)
                retval.Subject = arr(4)
                retval.URL = arr(5)
                retval.EmailFrom = arr(6)
                retval.FileLocation = arr(7)
                retval.WebLocation = arr(8)
                retval.OptOutID = arr(9)
                retval.DefaultMessageID = arr(10)
                retval.SummaryID = arr(11)
                retval.ContentID = arr(12)
                If (retval.ContentID = -1) Then
                    retval.UseContentTitle = "[[use current]]"
                ElseIf (retval.ContentID > 0) Then
                    ' Unlike the content version, a failed title lookup is caught here. It sets an
                    ' empty title instead of failing the whole read.
                    Try
                        Dim cd As New ContentData
                        cd = GetContentById(retval.ContentID, ContentAPI.ContentResultType.Published)
                        If (Not cd Is Nothing) Then
                            retval.UseContentTitle = cd.Title
                        Else
                            retval.UseContentTitle = ""
                        End If
                        cd = Nothing
                    Catch ex As Exception
                        retval.UseContentTitle = ""
                    End Try
                Else
                    retval.UseContentTitle = ""
                End If

                retval.UnsubscribeID = arr(14)
                ' As with content, 16 fields supply UseContentLink and otherwise it defaults to 0.
                If (arr.Length = 16) Then
                    retval.UseContentLink = arr(15)
                Else
                    retval.UseContentLink = 0
                End If
            Else
                retval = Nothing
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            sc = Nothing
            arr = Nothing
        End Try
        Return retval
    End Function

    Public Function GetSubscriptionsForFolder(ByVal FolderId As Long) As SubscriptionData()
        Dim sc As Collection
        Dim retval As SubscriptionData() = Nothing
        Dim i As Integer = 0
        Try
            ' Same four-column mapping as the other list methods, applied to the folder's
            ' subscriptions.
            sc = EkContentRef.GetSubscriptionsForFolder(FolderId)
            If (sc.Count > 0) Then
                ReDim retval(sc.Count - 1)
                For i = 1 To sc.Count
                    retval(i - 1) = New SubscriptionData
                    retval(i - 1).Id = sc(i)("ID")
                    retval(i - 1).Name = sc(i)("name")
                    retval(i - 1).Enable = sc(i)("enable")
                    retval(i - 1).LanguageId = sc(i)("content_language")
                Next
            Else
                retval = Nothing
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return retval
    End Function

    Public Function GetFolderInheritedFrom(ByVal FolderId As Long) As Long
        Dim retval As Long
        Try
            ' The Long from EkContentRef is returned as is. If the call fails and ThrowException
            ' returns, the default 0 is returned.
            retval = EkContentRef.GetFolderInheritedFrom(FolderId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return retval
    End Function

    Public Function GetSubscriptionById(ByVal Id As Long) As SubscriptionData
        Dim sc As Collection
        Dim retval As SubscriptionData = Nothing
        Try
            ' This result is a single record, so fields are read from sc by key directly rather
            ' than through a row index.
            sc = EkContentRef.GetSubscriptionByID(Id)
            ' A missing subscription gives an empty collection, and the method then returns
            ' Nothing.
            If (sc.Count > 0) Then
                retval = New SubscriptionData
                retval.Id = sc("ID")
                retval.Name = sc("Name")
                retval.Enable = sc("enable")
                retval.LanguageId = sc("content_language")
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return retval
    End Function

    Public Sub AddSubscription(data As Collection)
        Try
            ' The collection goes straight to EkContentRef, so its keys must match what
            ' AddSubscription reads.
            EkContentRef.AddSubscription(data)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    Public Sub UpdateSubscription(data As Collection)
        Try
            ' Same pass-through as AddSubscription. The collection must carry whatever keys
            ' EkContentRef.UpdateSubscription expects.
            EkContentRef.UpdateSubscription(data)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    Public Sub DeleteSubscription(data As Collection)
        Try
            ' The collection is passed whole, so it must carry whatever keys
            ' EkContentRef.DeleteSubscription uses to identify the record.
            EkContentRef.DeleteSubscription(data)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub
     
    '*******************************  - SUBSCRIPTIONS ***************************

End Class
