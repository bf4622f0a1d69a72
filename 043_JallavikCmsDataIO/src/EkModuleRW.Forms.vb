Imports Jallavik.Cms.Common

''' <summary>
''' The forms module's reads and writes that the other EkModuleRW files leave out: submissions of
''' form_data_tbl (one row a field of a submission) read one Collection a submission or purged,
''' form titles of form_tbl, unique content titles in a folder, the validation types of cms_enums
''' and new rules of form_validation_edit. Every value goes into the SQL as a parameter.
''' </summary>
Partial Public Class EkModuleRW

    ''' <summary>
    ''' The submissions of objForm("FORM_ID"), one Collection each keyed form_data_id, user_id,
    ''' date_created and the name of every field it holds, oldest first. USER_ID -1 takes every
    ''' user's; START_DATE and END_DATE (whole days, "" for no limit), Query_Language (-1 for the
    ''' default language) and Field_Name ("" for all fields) narrow them. The page
    ''' PagingData.CurrentPage of PagingData.PageSize submissions is given (all of them for a
    ''' page size of 0), and PagingData.RecordsAffected is set to the count of all.
    ''' </summary>
    Public Function TransferFormVariable(ByVal objForm As Collection, ByRef PagingData As PageRequestData) As Collection
        Dim language As Integer = m_RequestInfo.ContentLanguage
        If FormArgument(objForm, "Query_Language") = "-1" OrElse language = -1 Then
            language = m_RequestInfo.DefaultContentLanguage
        End If
        Dim userId As Long = -1
        If EkFunctions.IsNumeric(FormArgument(objForm, "USER_ID")) Then userId = CLng(objForm("USER_ID"))
        Dim startDate As DateTime, endDate As DateTime
        Dim fromDate As Object = DBNull.Value, toDate As Object = DBNull.Value
        If DateTime.TryParse(FormArgument(objForm, "START_DATE"), startDate) Then fromDate = startDate.Date
        If DateTime.TryParse(FormArgument(objForm, "END_DATE"), endDate) Then toDate = endDate.Date.AddDays(1)

        Dim submissions As New Collection
        For Each field As Collection In ReadLibraryRows(Function(dr)
                                                            Dim row As New Collection
                                                            row.Add(CLng(dr("form_data_id")), "form_data_id")
                                                            row.Add(CLng(dr("user_id")), "user_id")
                                                            row.Add(dr("date_created"), "date_created")
                                                            row.Add(EkFunctions.ReadDbString(dr("form_field_name")), "form_field_name")
                                                            row.Add(EkFunctions.ReadDbString(dr("form_field_value")), "form_field_value")
                                                            Return row
                                                        End Function,
                                                        "SELECT form_data_id, user_id, date_created, form_field_name, form_field_value FROM form_data_tbl WHERE form_id = @form_id AND content_language = @content_language" &
                                                        " AND (@user_id < 0 OR user_id = @user_id) AND (@date_from IS NULL OR date_created >= @date_from) AND (@date_to IS NULL OR date_created < @date_to)" &
                                                        " AND (@form_field_name = '' OR form_field_name = @form_field_name) ORDER BY form_data_id, form_field_name",
                                                        "@form_id", CLng(objForm("FORM_ID")), "@content_language", language, "@user_id", userId,
                                                        "@date_from", fromDate, "@date_to", toDate, "@form_field_name", FormArgument(objForm, "Field_Name"))
            Dim key As String = CStr(field("form_data_id"))
            If Not EkFunctions.DoesKeyExist(submissions, key) Then
                Dim submission As New Collection
                submission.Add(field("form_data_id"), "form_data_id")
                submission.Add(field("user_id"), "user_id")
                submission.Add(field("date_created"), "date_created")
                submissions.Add(submission, key)
            End If
            Dim current As Collection = CType(submissions(key), Collection)
            If Not EkFunctions.DoesKeyExist(current, CStr(field("form_field_name"))) Then
                current.Add(field("form_field_value"), CStr(field("form_field_name")))
            End If
        Next

        If PagingData Is Nothing Then PagingData = New PageRequestData
        PagingData.RecordsAffected = submissions.Count
        If PagingData.PageSize <= 0 Then Return submissions
        Dim page As New Collection
        Dim first As Integer = (Math.Max(PagingData.CurrentPage, 1) - 1) * PagingData.PageSize + 1
        For index As Integer = first To Math.Min(first + PagingData.PageSize - 1, submissions.Count)
            page.Add(submissions(index))
        Next
        Return page
    End Function

    ''' <summary>
    ''' Deletes the submissions of the form in the content language: those of the comma-separated
    ''' id list FormDataId, or every one when it names no id.
    ''' </summary>
    Public Sub PurgeFormData(ByVal FormID As Long, ByVal FormDataId As Object)
        Dim ids As String = GetValididatedLongIntList(Convert.ToString(FormDataId))
        ExecLibrarySql("DELETE FROM form_data_tbl WHERE form_id = @form_id AND content_language = @content_language AND (@form_data_ids = '' OR @form_data_ids = '0' OR form_data_id IN (SELECT id FROM SplitId(@form_data_ids, ',')))",
                       "@form_id", FormID, "@content_language", GetValidLanguage(m_RequestInfo.ContentLanguage), "@form_data_ids", ids)
    End Sub

    ''' <summary>The title of the form in the content language, "" when there is none.</summary>
    Public Function GetFormTitleById(ByVal FormID As Long) As String
        Return EkFunctions.ReadDbString(ExecLibraryScalar("SELECT form_title FROM form_tbl WHERE form_id = @form_id AND content_language = @content_language",
                                                          "@form_id", FormID, "@content_language", GetValidLanguage(m_RequestInfo.ContentLanguage)))
    End Function

    ''' <summary>
    ''' A title no other content of the folder has in the content language: Title itself, or Title
    ''' with the first free counter, as "Title(2)", "Title(3)". Content ContentID is left out, so an
    ''' item keeps its own title. ContentType names the kind of content the title is for; titles
    ''' are unique across all kinds.
    ''' </summary>
    Public Function ValidateContentTitle(ByVal FolderID As Long, ByVal ContentID As Long, ByVal Title As String, ByVal ContentType As EkEnumeration.CMSContentType) As String
        Dim taken As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each row As Collection In ReadLibraryRows(Function(dr)
                                                          Dim item As New Collection
                                                          item.Add(EkFunctions.ReadDbString(dr("content_title")), "title")
                                                          Return item
                                                      End Function,
                                                      "SELECT content_title FROM content WHERE folder_id = @folder_id AND content_id <> @content_id AND content_language = @content_language AND content_title LIKE @prefix",
                                                      "@folder_id", FolderID, "@content_id", ContentID, "@content_language", GetValidLanguage(m_RequestInfo.ContentLanguage),
                                                      "@prefix", Title.Replace("[", "[[]").Replace("%", "[%]").Replace("_", "[_]") & "%")
            taken.Add(CStr(row("title")))
        Next
        Dim candidate As String = Title
        Dim counter As Integer = 1
        While taken.Contains(candidate)
            counter += 1
            candidate = Title & "(" & counter & ")"
        End While
        Return candidate
    End Function

    ''' <summary>
    ''' The validation types of cms_enums for the element (e.g. input) and its type (e.g. text):
    ''' those that fit both, or either one when bOrLogic. One Collection a type, keyed enum_id,
    ''' enum_name, element and element_type.
    ''' </summary>
    Public Function GetAllValidationEnum(ByVal Element As Object, ByVal ElementType As Object, ByVal bOrLogic As Object) As Collection
        Dim joiner As String = If(CBool(bOrLogic), " OR ", " AND ")
        Return ReadLibraryRows(Function(dr)
                                   Dim row As New Collection
                                   row.Add(CLng(dr("enum_id")), "enum_id")
                                   row.Add(EkFunctions.ReadDbString(dr("enum_name")), "enum_name")
                                   row.Add(EkFunctions.ReadDbString(dr("element")), "element")
                                   row.Add(EkFunctions.ReadDbString(dr("element_type")), "element_type")
                                   Return row
                               End Function, "SELECT enum_id, enum_name, element, element_type FROM cms_enums WHERE (element = @element" & joiner & "element_type = @element_type) ORDER BY enum_id",
                               "@element", Convert.ToString(Element), "@element_type", Convert.ToString(ElementType))
    End Function

    ''' <summary>
    ''' Adds a validation rule to the rules being edited of the form RuleData("content_id"), with
    ''' the keys InsertIntoFrmValidationEditTbl reads (validation_type, min_val, max_val,
    ''' validation_message), by the caller, and gives the new rule's id.
    ''' </summary>
    Public Function AddRule(ByVal RuleData As Collection) As Long
        Dim rule As New Collection
        Dim ruleId As Long = GetTableMaxID("form_validation_edit", 1)
        rule.Add(ruleId, "validation_id")
        For Each key As String In New String() {"content_id", "validation_type", "min_val", "max_val", "validation_message"}
            rule.Add(RuleData(key), key)
        Next
        rule.Add(DateTime.UtcNow, "date_modified")
        rule.Add(DateTime.UtcNow, "date_created")
        InsertIntoFrmValidationEditTbl(m_RequestInfo.CallerId, rule)
        Return ruleId
    End Function

    Private Shared Function FormArgument(ByVal objForm As Collection, ByVal Key As String) As String
        If EkFunctions.DoesKeyExist(objForm, Key) Then Return Convert.ToString(objForm(Key))
        Return ""
    End Function

End Class
