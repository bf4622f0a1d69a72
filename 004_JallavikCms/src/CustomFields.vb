#Region "Imports statements"

Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkConstants
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections
Imports System.Web
Imports System.Web.UI.WebControls
Imports CT = Jallavik.Cms.Common

#End Region ' imports statements

Partial Public Class CustomFields

#Region "Constructor"

    ''' <summary>
    ''' Each construction resets the shared language override to 0 and re-reads the date selector
    ''' before recomputing the language. These fields are Shared, so the reset affects every caller
    ''' in the process, not just this instance.
    ''' </summary>
    Public Sub New()
        m_Lang = 0
        m_dSo = m_siteRef.EkDTSelectorRef
        SetContentLanguage()
    End Sub

#End Region ' Constructor

#Region "Member Variables"

    ''' <summary>
    ''' All state below is Shared and is created when the class is first used, so the static methods
    ''' can run without an instance. Every request in the application reads and writes the same
    ''' fields.
    ''' </summary>
    Private Shared m_siteRef As New SiteAPI()
    Private Shared m_refMsg As EkMessageHelper = Nothing
    Private Shared m_Lang As Integer = 0
    Private Shared m_dSo As EkDTSelector

#End Region ' Member Variables

#Region "Private Methods"

    ''' <summary>
    ''' When no override is set (m_Lang = 0), a numeric LangType query value wins and is saved to
    ''' the LastValidLanguageID cookie. Without one, the cookie from an earlier request is used. If
    ''' neither is present, LanguageId stays 0. A nonzero m_Lang bypasses both sources.
    ''' </summary>
    Private Shared Sub SetContentLanguage()
        Dim LanguageId As Integer
        If m_Lang = 0 Then
            ' Integer.TryParse writes the parsed value into LanguageId, so the cookie and the
            ' later assignment both see it. For example, ?LangType=2 stores "2" in the cookie and
            ' sets ContentLanguage to 2.
            If EkFunctions.IsContextValid AndAlso Integer.TryParse(HttpContext.Current.Request.QueryString("LangType"), LanguageId) Then
                m_siteRef.SetCookieValue("LastValidLanguageID", LanguageId)
            ElseIf (m_siteRef.GetCookieValue("LastValidLanguageID") <> "") Then
                LanguageId = m_siteRef.GetCookieValue("LastValidLanguageID")
            End If
        Else
            LanguageId = m_Lang
        End If
        m_siteRef.ContentLanguage = LanguageId
    End Sub

    ''' <summary>
    ''' This follows the same query-then-cookie order as SetContentLanguage but ignores m_Lang. It
    ''' returns the language instead of storing it on m_siteRef. The filtered writers below use it
    ''' to set the language on each CustomFieldsApi they create.
    ''' </summary>
    Private Shared Function GetContentLanguage() As Integer
        Dim LanguageId As Integer
        If EkFunctions.IsContextValid AndAlso Integer.TryParse(HttpContext.Current.Request.QueryString("LangType"), LanguageId) Then
            m_siteRef.SetCookieValue("LastValidLanguageID", LanguageId)
        ElseIf (m_siteRef.GetCookieValue("LastValidLanguageID") <> "") Then
            LanguageId = m_siteRef.GetCookieValue("LastValidLanguageID")
        End If
        Return LanguageId
    End Function

    'Get Message text 
    'Param:- Key To search
    Protected Shared Function GetMessage(ByRef strText As String) As String
        ' The message helper is created lazily on the first lookup and then reused by all later
        ' calls, since it is Shared.
        If (Nothing Is m_refMsg) Then
            m_refMsg = (New CommonApi()).EkMsgRef
        End If
        Return m_refMsg.GetMessage(strText)
    End Function

#End Region

#Region "Public Methods"

    '  '--------------------------------------------------------------
    ' '' <summary>
    ' '' Fills the specified table with data associated with this content's metadata
    ' '' </summary>
    ' '' <param name="cMetadataTypes">Array of Metadata definitions to be displayed</param>
    '  '--------------------------------------------------------------
    Public Shared Function WriteMetadataForView(ByVal cMetadataTypes As ContentMetaData(), Optional ByVal bSearchableOnly As Boolean = True) As String
        ' The first loop emits non-search fields (TagType below 100) only when bSearchableOnly is
        ' False. The second loop always emits search fields (TagType 100 and above). With the
        ' default bSearchableOnly = True and tags 5 and 120, only the row for tag 120 is produced.
        ' Non-search rows therefore always come before search rows.
        Dim tmpHTML As String = ""
        For Each cMetaData As ContentMetaData In cMetadataTypes
            If cMetaData.TagType < 100 AndAlso Not (bSearchableOnly) Then
                ' Enhanced types are rendered through the edit writer in display mode (first
                ' argument False), with a zero counter and an empty list name. Plain types get a
                ' simple label/value row.
                If IsEnhancedMetadataType(cMetaData.TagType) Then
                    tmpHTML = tmpHTML & WriteAssociatedMetadataTypeForEditEx(False, cMetaData, cMetaData.Title, 0, "", Nothing).ToString
                Else
                    tmpHTML &= WriteMetadataTypeForView(cMetaData.Title, cMetaData.TypeName, cMetaData.Text)
                End If
            End If
        Next
        For Each cMetaData As ContentMetaData In cMetadataTypes
            If cMetaData.TagType >= 100 Then
                tmpHTML &= WriteMetadataTypeForView(cMetaData.Title, cMetaData.TypeName, cMetaData.Text)
            End If
        Next
        ' The rows are wrapped in one table even when nothing matched, so an empty input yields an
        ' empty table element.
        tmpHTML = "<table class=""jallavikMetadataForm"">" & tmpHTML & "</table>"
        Return tmpHTML
    End Function

    Public Shared Function WriteFilteredMetadataForView(ByVal cMetadataTypes As ContentMetaData(), ByVal FolderId As Long, ByVal bSearchableOnly As Boolean) As String
        Dim retStr As String
        Try
            retStr = ""
            ' The API object takes the request's language before filtering, so the folder filter
            ' runs in that language.
            Dim CustomFieldManager As CustomFieldsApi = New CustomFieldsApi() With {.ContentLanguage = GetContentLanguage()}
            Dim filteredMetadataTypes As ContentMetaData() = CustomFieldManager.FilterFieldsByFolder(cMetadataTypes, FolderId)
            Dim metatdataCount As Integer
            ' When the folder filter returns Nothing or an empty array, the result stays an empty
            ' string rather than an empty table.
            If (Not filteredMetadataTypes Is Nothing) AndAlso filteredMetadataTypes.Length > 0 Then
                ' The view path calls WriteMetadata with editFlag False and no "attributes"
                ' prefix. The counter it fills is a local and is discarded.
                retStr = WriteMetadata(filteredMetadataTypes, bSearchableOnly, "", metatdataCount, False).ToString
            End If
        Catch ex As Exception
            ' Any failure is re-thrown as a new Exception whose message is prefixed with this
            ' method's name.
            Throw (New Exception("[CustomFields->WriteFilteredMetadataForView]" & ex.Message))
        Finally
        End Try
        Return retStr
    End Function

    '  '--------------------------------------------------------------
    ' '' <summary>
    ' '' returns a string with the metadata value formatted as an html table
    ' '' </summary>
    ' '' <param name="DataType"></param>
    ' '' <param name="Caption"></param>
    ' '' <param name="Value"></param>
    ' '' <returns></returns>
    ' '' <remarks></remarks>
    '  '--------------------------------------------------------------
    Public Shared Function WriteMetadataTypeForView(ByVal DataType As String, ByVal Caption As String, ByVal Value As String) As String
        Dim retStr As String

        Dim style As String = ""
        ' The stored value is HTML-decoded before it is handed to WriteMetadataValue.
        Value = System.Web.HttpContext.Current.Server.HtmlDecode(Value)
        retStr = "<tr>"
        ' The second argument is used as the row label and the first selects the formatting in
        ' WriteMetadataValue. WriteMetadataForView passes Title first and TypeName second.
        If Caption.Length > 0 Then
            retStr &= "<td class=""label"" class=""Left"">" & Caption & ":</td>"
            style = ""
        Else
            ' With no label cell, the value cell spans both columns, so the row still fills the
            ' two-column table.
            style = " colspan=""2"" "
        End If
        retStr &= "<td class=""Left"" " & style & " >" & WriteMetadataValue(DataType, Value) & "</td>"
        retStr &= "</tr>"

        Return (retStr)
    End Function

    Public Shared Function WriteFilteredMetadataForEdit(ByVal cMetadataTypes As ContentMetaData(), ByVal bSearchableOnly As Boolean, ByVal ty As String, ByVal FolderId As Long, Optional ByRef Count As Integer = 0, Optional ByVal metaPermsObj As Hashtable = Nothing) As System.Text.StringBuilder
        Dim retHTML As System.Text.StringBuilder
        Dim CustomFieldManager As CustomFieldsApi
        Try
            retHTML = New System.Text.StringBuilder
            CustomFieldManager = New CustomFieldsApi
            CustomFieldManager.ContentLanguage = GetContentLanguage()
            ' A Nothing input skips filtering, and the caller gets an empty StringBuilder.
            If (Not cMetadataTypes Is Nothing) Then
                Dim filteredMetadataTypes As ContentMetaData() = CustomFieldManager.FilterFieldsByFolder(cMetadataTypes, FolderId)
                If (Not filteredMetadataTypes Is Nothing) AndAlso filteredMetadataTypes.Length > 0 Then
                    ' Count is passed ByRef, so the caller receives the validation counter set by
                    ' WriteMetadata. When no fields survive the folder filter, Count keeps the
                    ' value the caller passed in.
                    retHTML = WriteMetadataForEdit(filteredMetadataTypes, bSearchableOnly, ty, Count, metaPermsObj)
                End If
            End If
        Catch ex As Exception
            Throw (New Exception("[CustomFields->WriteFilteredMetadataForEdit]" & ex.Message))
        Finally
            ' The local reference is cleared in Finally. It has no effect on the returned builder.
            CustomFieldManager = Nothing
        End Try
        Return retHTML
    End Function

    ''' <summary>
    ''' This overload filters entry attributes against an explicit product-type attribute list. The
    ''' overload below filters by product type id alone.
    ''' </summary>
    Public Shared Function WriteFilteredAttributesForEdit(ByVal attributes As List(Of Commerce.EntryAttributeData), ByVal ty As String, ByVal productTypeId As Long, ByVal producttypeAttributeList As List(Of Commerce.ProductTypeAttributeData), Optional ByRef Count As Integer = 0, Optional ByVal metaPermsObj As Hashtable = Nothing) As System.Text.StringBuilder
        Dim retHTML As System.Text.StringBuilder
        Try
            retHTML = New System.Text.StringBuilder
            Dim CustomFieldManager As CustomFieldsApi = New CustomFieldsApi() With {.ContentLanguage = GetContentLanguage()}
            Dim filteredAttributes As ContentMetaData() = CustomFieldManager.FilterProductAttributesByType(attributes, productTypeId, producttypeAttributeList)
            If (Not filteredAttributes Is Nothing) AndAlso filteredAttributes.Length > 0 Then
                ' The "attributes" prefix on ty switches WriteMetadata into attribute mode: the
                ' counter starts at 100 and the hidden fields get an "_attr" suffix.
                ' bSearchableOnly is forced to False, so the standard and enhanced groups are
                ' always rendered.
                retHTML = WriteMetadataForEdit(filteredAttributes, False, "attributes" & ty, Count, metaPermsObj)
            End If
        Catch ex As Exception
            ' Unlike the metadata writers, this method logs the exception and then rethrows it
            ' unchanged with a bare Throw, which keeps the original exception and stack.
            Call EkException.LogException(ex)
            Throw
        Finally
        End Try
        Return retHTML
    End Function
    Public Shared Function WriteFilteredAttributesForEdit(ByVal attributes As List(Of Commerce.EntryAttributeData), ByVal ty As String, ByVal productTypeId As Long, Optional ByRef Count As Integer = 0, Optional ByVal metaPermsObj As Hashtable = Nothing) As System.Text.StringBuilder
        Dim retHTML As System.Text.StringBuilder
        Try
            retHTML = New System.Text.StringBuilder
            Dim CustomFieldManager As CustomFieldsApi = New CustomFieldsApi() With {.ContentLanguage = GetContentLanguage()}
            ' Only the product type id drives the filter here. Everything after filtering matches
            ' the list-based overload.
            Dim filteredAttributes As ContentMetaData() = CustomFieldManager.FilterAttributesByType(attributes, productTypeId)
            If (Not filteredAttributes Is Nothing) AndAlso filteredAttributes.Length > 0 Then
                retHTML = WriteMetadataForEdit(filteredAttributes, False, "attributes" & ty, Count, metaPermsObj)
            End If
        Catch ex As Exception
            Call EkException.LogException(ex)
            Throw
        Finally
        End Try
        Return retHTML

    End Function
    
    ''' <summary>
    ''' This is the read-only counterpart of the attribute edit writers. It filters with the
    ''' explicit product-type attribute list and renders with editFlag False.
    ''' </summary>
    Public Shared Function WriteFilteredAttributesForView(ByVal attributes As List(Of Commerce.EntryAttributeData), ByVal productTypeId As Long, ByVal bSearchableOnly As Boolean, ByVal producttypeAttributeList As List(Of Commerce.ProductTypeAttributeData)) As String
        Dim retStr As String
        Try
            retStr = ""
            Dim CustomFieldManager As CustomFieldsApi = New CustomFieldsApi() With {.ContentLanguage = GetContentLanguage()}
            Dim filteredAttributes As ContentMetaData() = CustomFieldManager.FilterProductAttributesByType(attributes, productTypeId, producttypeAttributeList)
            Dim metatdataCount As Integer
            If (Not filteredAttributes Is Nothing) AndAlso filteredAttributes.Length > 0 Then
                ' Here bSearchableOnly is passed through rather than forced to False. When it is
                ' True, only attributes with TagType 100 or more appear.
                retStr = WriteMetadata(filteredAttributes, bSearchableOnly, "attributes", metatdataCount, False).ToString
            End If
        Catch ex As Exception
            Throw (New Exception("[CustomFields->WriteFilteredAttributesForView]" & ex.Message))
        Finally
        End Try
        Return retStr

    End Function
    Public Shared Function WriteFilteredAttributesForView(ByVal attributes As List(Of Commerce.EntryAttributeData), ByVal productTypeId As Long, ByVal bSearchableOnly As Boolean) As String
        Dim retStr As String
        Try
            retStr = ""
            Dim CustomFieldManager As CustomFieldsApi = New CustomFieldsApi() With {.ContentLanguage = GetContentLanguage()}
            ' This filters by product type id alone, in the same way as the second edit overload.
            Dim filteredAttributes As ContentMetaData() = CustomFieldManager.FilterAttributesByType(attributes, productTypeId)
            Dim metatdataCount As Integer
            If (Not filteredAttributes Is Nothing) AndAlso filteredAttributes.Length > 0 Then
                retStr = WriteMetadata(filteredAttributes, bSearchableOnly, "attributes", metatdataCount, False).ToString
            End If
        Catch ex As Exception
            Throw (New Exception("[CustomFields->WriteFilteredAttributesForView]" & ex.Message))
        Finally
        End Try
        Return retStr

    End Function
    '  '--------------------------------------------------------------
    ' '' <summary>
    ' '' returns a concatentation of string containing the html displaying a Metadata(more than one) type / value in a form 
    ' '' </summary>
    ' '' <param name="cMetadataTypes">array of ContentMetaData</param>
    ' '' <param name="bSearchableOnly">only display metadata with search flag set to true</param>
    ' '' <returns></returns>
    ' '' <remarks></remarks>
    '  '--------------------------------------------------------------
    Public Shared Function WriteMetadataForEdit(ByVal cMetadataTypes As ContentMetaData(), ByVal bSearchableOnly As Boolean, ByVal ty As String, Optional ByRef Count As Integer = 0, Optional ByVal metaPermsObj As System.Collections.Hashtable = Nothing) As System.Text.StringBuilder
        ' This is the edit entry point: WriteMetadata with editFlag True. Count is forwarded ByRef
        ' so the caller sees the final validation counter.
        Return WriteMetadata(cMetadataTypes, bSearchableOnly, ty, Count, True, metaPermsObj)
    End Function

    '--------------------------------------------------------------
    ' '' <summary>
    ' '' returns a concatentation of string containing the html displaying a Metadata(more than one) type / value in a form 
    ' '' </summary>
    ' '' <param name="cMetadataTypes">array of ContentMetaData</param>
    ' '' <param name="bSearchableOnly">only display metadata with search flag set to true</param>
    ' '' <returns></returns>
    ' '' <remarks></remarks>
    '--------------------------------------------------------------
    Private Shared Function WriteMetadata(ByVal cMetadataTypes As ContentMetaData(), ByVal bSearchableOnly As Boolean, ByVal ty As String, ByRef Count As Integer, ByVal editFlag As Boolean, Optional ByVal metaPermsObj As System.Collections.Hashtable = Nothing) As System.Text.StringBuilder
        ' This builds the script include, up to three field groups, the required-field note, three
        ' hidden form fields and a script that sets nLimit. Form names and the starting counter
        ' depend on whether ty begins with "attributes".
        Dim retHTML As New System.Text.StringBuilder
        Dim tmpHTML As New System.Text.StringBuilder
        Dim lValidCounter As Integer = 0
        Dim requiredFields As String
        Dim validationString As String

        Dim i As Integer
        Dim NormalFields As New ArrayList
        Dim EnhancedFields As New ArrayList
        Dim SearchFields As New ArrayList
        Dim bIsAttribute As Boolean = False
        Try
            ' The check is for a prefix only (index 0). Replace then removes every occurrence, so
            ' "attributesedit" becomes "edit" and the groups receive the bare list name.
            If (ty.IndexOf("attributes") = 0) Then
                ' Attribute forms start counting at 100, while metadata forms start at 0.
                lValidCounter = 100   ' setting for if we can reuse some of the old code
                bIsAttribute = True
                ty = ty.Replace("attributes", "")
            End If
            ' Count is zeroed here so that, if rendering throws, the caller does not keep a stale
            ' value.
            Count = 0
            validationString = ""
            requiredFields = ""

            ' loop through custom metadata defs for this content
            If (cMetadataTypes.Length > 0) Then

                For i = 0 To cMetadataTypes.Length - 1
                    ' Fields with TagType 100 or above go to the search group whether or not they
                    ' are editable. Lower tags are kept only when Editable, and are split into
                    ' enhanced or standard. For example, tags 3 (editable), 4 (not editable) and
                    ' 150 produce one standard or enhanced field and one search field.
                    If cMetadataTypes(i).TagType >= 100 Then
                        SearchFields.Add(cMetadataTypes(i))
                    Else
                        If cMetadataTypes(i).Editable Then
                            If (IsEnhancedMetadataType(cMetadataTypes(i).TagType)) Then
                                'Enhanced Metadata Fields
                                EnhancedFields.Add(cMetadataTypes(i))
                            Else
                                'Standard Metadata Fields
                                NormalFields.Add(cMetadataTypes(i))
                            End If
                        End If
                    End If
                Next
            End If
            retHTML.Append("<script ")

            ' The option-transfer script is loaded from the site's application path ahead of the
            ' field markup, for whatever the rendered groups need from it.
            retHTML.Append("type=""text/javascript"" src=""" & m_siteRef.AppPath & "java/optiontransfer.js""></script>")

            ' Searchable-only mode drops the standard and enhanced groups and leaves only the
            ' search group. Groups render in a fixed order: standard, enhanced, then search.
            If Not bSearchableOnly Then
                ' Each group receives the same counter, validation string and required-field list.
                ' Only the caption and the enhanced flag (True for the second group) differ
                ' between calls.
                retHTML.Append(RenderMetadataGroup(NormalFields, GetMessage("lbl custom field standard data"), bIsAttribute, lValidCounter, ty, editFlag, metaPermsObj, False, validationString, requiredFields))
                retHTML.Append(RenderMetadataGroup(EnhancedFields, GetMessage("lbl custom field enhanced data"), bIsAttribute, lValidCounter, ty, editFlag, metaPermsObj, True, validationString, requiredFields))
            End If
            retHTML.Append(RenderMetadataGroup(SearchFields, GetMessage("lbl custom field search data"), bIsAttribute, lValidCounter, ty, editFlag, metaPermsObj, False, validationString, requiredFields))

            ' The red asterisk explanation appears only if the group renderers left requiredFields
            ' non-empty.
            If Len(requiredFields) > 0 Then
                retHTML.Append("<br/>")
                retHTML.Append("<font color=""red""><b>" & GetMessage("explanation of asterisk") & "</b></font>")
                retHTML.Append("<br/>")
            End If
            ' The "_attr" suffix gives attribute forms hidden-field names distinct from the
            ' metadata form's, so both can sit on one page. These three fields carry the counter,
            ' required list and validation list as they stand after all groups are rendered.
            retHTML.Append("<input type=""hidden"" name=""frm_validcounter").Append(IIf(bIsAttribute, "_attr", "")).Append(""" value=""" & lValidCounter & """ />")
            retHTML.Append("<input type=""hidden"" name=""req_fields").Append(IIf(bIsAttribute, "_attr", "")).Append(""" value=""" & requiredFields & """ />")
            retHTML.Append("<input type=""hidden"" name=""needed_validation").Append(IIf(bIsAttribute, "_attr", "")).Append(""" value=""" & validationString & """ />")

            ' The counter is also emitted as a script value: nLimit becomes 0 when the string is
            ' empty or does not parse as a base-10 integer, and the parsed number otherwise.
            retHTML.Append("<script type=""text/javascript"">")
            retHTML.Append(" var nLimit, temp;")
            retHTML.Append(" var temp = """ & lValidCounter & """;")
            retHTML.Append(" if (temp == """") {")
                retHTML.Append("     nLimit = 0;")
                retHTML.Append(" }")
                retHTML.Append(" else {")
                retHTML.Append("     nLimit = parseInt(temp, 10);")
                retHTML.Append("     if (isNaN(nLimit)) {")
                    retHTML.Append("         nLimit = 0;")
                retHTML.Append("     }")
            retHTML.Append(" }")
            retHTML.Append("</script>")

            ' The caller's Count receives whatever lValidCounter holds after the groups are
            ' rendered.
            Count = lValidCounter

            Return retHTML
        Catch ex As Exception
            Throw (New Exception("[code/CustomFields->WriteMetadata]" & ex.Message))
        Finally
            ' Return has already evaluated retHTML before Finally runs, so setting it to Nothing
            ' here does not affect the builder the caller receives.
            NormalFields = Nothing
            EnhancedFields = Nothing
            SearchFields = Nothing
            retHTML = Nothing
        End Try
    End Function

    '  '--------------------------------------------------------------
    ' '' <summary>
    ' '' returns a string with html describing the cMetadataType passed in
    ' '' </summary>
    ' '' <param name="cMetadataType">ContentMetaData</param>
    ' '' <param name="lValidCounter"></param>
    ' '' <param name="ty">string to describe which option list ex: "editflag" or "searchflag"</param>
    ' '' <returns></returns>
    ' '' <remarks></remarks>
    '  '--------------------------------------------------------------
    Public Shared Function WriteMetadataTypeForEdit(ByVal cMetadataType As ContentMetaData, ByVal lValidCounter As Integer, ByVal ty As String, Optional ByVal metaPermsObj As System.Collections.Hashtable = Nothing, Optional ByVal showName As Boolean = True) As System.Text.StringBuilder
        Try
            ' This renders one field in edit mode: the first argument is False and the field's own
            ' Title is the caption. The counter, list name and showName are passed through
            ' unchanged.
            Return WriteMetadataTypeForEditEx(False, cMetadataType, cMetadataType.Title, lValidCounter, ty, metaPermsObj, showName)
        Catch ex As Exception
            Throw (New Exception("[WriteMetadataTypeForEdit]" & ex.Message))
        End Try
    End Function

    '  '--------------------------------------------------------------
    ' '' <summary>
    ' '' returns html for viewing default data
    ' '' </summary>
    ' '' <param name="cMetadataType">contains metadatatype data</param>
    ' '' <param name="DataType">contains default column number</param>
    ' '' <returns></returns>
    ' '' <remarks></remarks>
    '  '--------------------------------------------------------------
    Public Shared Function WriteMetadataDefaultForEdit(ByVal cMetadataType As ContentMetaData, ByVal DataType As Integer, Optional ByVal metaPermsObj As System.Collections.Hashtable = Nothing) As System.Text.StringBuilder
        Try
            ' This renders default-value markup: the first argument is True, and DataType is
            ' passed in both the caption and counter positions, with an empty list name and
            ' showName set to True.
            Return WriteMetadataTypeForEditEx(True, cMetadataType, DataType, DataType, "", metaPermsObj, True)
        Catch ex As Exception
            Throw (New Exception("[WriteMetadataDefaultForEdit]" & ex.Message))
        End Try
    End Function

#End Region

End Class
