' Builds the HTML table rows of a user's profile form: first a calendar feature row, then one row
' per custom property definition, and finally a hidden row with bookkeeping fields and submit-time
' script. EditUserCustomProperties calls ProcessUserFeatures first. It then loads every property
' definition and, for a nonzero user, that user's stored values keyed by property ID. For each
' property it picks a control by value type (subscription, profile access, boolean, date, select
' list or text) and by display type. Each control sits in a div followed by hidden "_id" and
' "_type" inputs, and its field name is added to comma-separated lists that are written once after
' all rows. The read-only flag disables controls throughout, and for select lists it replaces the
' control with plain text.
Imports Jallavik.Cms.Common.EkFunctions
Imports Jallavik.Cms.Commerce
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.User
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Content.EkContentRef
Imports Jallavik.Cms.BusinessObjects.Content
Imports Jallavik.Cms.Framework.Context
Imports Jallavik.Cms.WebCalendar
Imports Jallavik.Cms.Common.Calendar
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web
Imports Jallavik.Cms.Content.Calendar
Imports Jallavik.Cms.Framework.UI
Imports Jallavik.Cms.Interfaces.UI
Imports Jallavik.Cms.Framework.Settings
Imports Jallavik.Cms.CMSConfigSettings


Partial Public Class UserAPI
    Inherits CommonApi

    ''' <summary>
    ''' Returns only tr elements, so the caller must place the result inside a table. With UserId 0
    ''' no stored values are loaded, so each control renders with its default or empty state.
    ''' </summary>
    Public Function EditUserCustomProperties(Optional ByVal UserId As Int64 = 0, Optional ByVal bReadOnly As Boolean = False) As String
        Dim _StringBuilder As New System.Text.StringBuilder
        Dim _StringBuilderOnSubmitJS As New System.Text.StringBuilder
        Dim propertyHTML As String = ""
        ' Comma-separated "__<id>" names of every rendered property, for example "__3,__7" for
        ' properties 3 and 7; strListOfRequiredFields below holds the required subset in the same
        ' form.
        Dim strListOfFields As String = ""
        Dim strListOfRequiredFields As String = ""
        Dim row As Microsoft.VisualBasic.Collection
        Dim rowdata As Microsoft.VisualBasic.Collection = Nothing
        Dim oListofSubscriptions As SubscriptionData()
        Dim serRef As New ContentAPI
        Dim prop As UserCustomPropertyData
        ' sValPropertyType and sValPropertyId grow in the same step at the end of each property,
        ' so the Nth type belongs to the Nth field name.
        Dim sValPropertyType As String = ""
        Dim sValPropertyId As String = ""
        Dim oUserApi As Jallavik.Cms.User.EkUser
        Dim obj As Microsoft.VisualBasic.Collection
        Dim sClass As String = ""
        ' Add in the user feature checkboxes

        propertyHTML = ProcessUserFeatures(UserId, bReadOnly)
        ' The feature rows come first in the output, so the hidden ek_userID input precedes every
        ' property row.
        _StringBuilder.Append(propertyHTML)
        ' propertyHTML is reused: it first carries the feature rows, then each property's control
        ' markup.
        propertyHTML = String.Empty
        oUserApi = Me.EkUserRef
        ' Only definitions are loaded here; each one is looked up again by ID inside the loop.
        Dim allProperties As UserCustomPropertyData() = oUserApi.GetAllCustomProperty("")
        If (UserId <> 0) Then
            ' rowdata is keyed by the property ID as a string, and each item is a collection of
            ' stored entries that carry "Value" and "DefinitionID". When UserId is 0, rowdata
            ' stays Nothing.
            rowdata = oUserApi.GetCustomPropertyData(UserId)
        End If

        ' When no properties are defined, the feature rows built above are still returned,
        ' followed by empty hidden lists.
        If allProperties Is Nothing Then
            ' An empty array lets the For Each below run zero times instead of failing on Nothing.
            allProperties = New UserCustomPropertyData() {}
        End If
        For Each prop In allProperties
            ' The fresh lookup acts only as a filter that skips properties whose lookup returns
            ' nothing or has no name; the row itself is built from prop.
            Dim propData As UserCustomPropertyData = oUserApi.GetCustomProperty(prop.ID)
            If (propData Is Nothing OrElse String.IsNullOrEmpty(propData.Name)) Then
                Continue For
            End If

            Dim propValue As String = String.Empty

            With prop
                ' row holds all stored entries for this property, or Nothing. Single-value types
                ' below read only the first entry, row(1).
                If (EkFunctions.DoesKeyExist(rowdata, (.ID).ToString)) Then
                    row = rowdata((.ID).ToString)
                Else
                    row = Nothing
                End If

                ' Any nonzero validation type makes the property required and adds the
                ' redvalidation class. sClass is only written into input and textarea tags, not
                ' into select tags.
                If prop.PropertyValidationType > 0 Then
                    sClass = "class=""redvalidation"""
                    prop.Required = True
                Else
                    sClass = ""
                End If
                ' Rule scripts are collected apart from the rows and emitted after the hidden
                ' lists and GetOnSubmitJS at the end.
                _StringBuilderOnSubmitJS.Append(GetRules(prop))
                propertyHTML = String.Empty
                _StringBuilder.Append("<tr>" & vbCrLf)
                _StringBuilder.Append("<td>")
                ' For read-only display types, non-admins get an empty label, which matches the
                ' hidden input they receive in the text branch.
                If prop.PropertyDisplayValueType = Jallavik.Cms.Common.EkEnumeration.ObjectPropertyDisplayTypes.[ReadOnly] AndAlso Not (IsAdmin()) Then
                    _StringBuilder.Append("<div id=""ek_dv" & .ID & "_label""> </div>")
                Else
                    ' The red asterisk span is added only for required properties and gets its own
                    ' id, ek_sp<id>_mark.
                    _StringBuilder.Append("<div id=""ek_dv" & .ID & "_label"">" & IIf(prop.Required = True, "<span id=""ek_sp" & prop.Id & "_mark"" style=""color:red"">*</span>", "").ToString & "<label class=""label"">" & prop.Name & ":" & "</label></div>")
                End If
                _StringBuilder.Append("</td>" & vbCrLf)
                _StringBuilder.Append("<td>" & vbCrLf)
                ' Value type 5 is rendered from the list of active subscriptions rather than from
                ' a stored text value.
                If prop.PropertyValueType = 5 Then
                    ' subscriptions are really a selection list, not text property
                    oListofSubscriptions = serRef.GetAllActiveSubscriptions()
                    ' With no active subscriptions, only a caption is rendered, with no control
                    ' and no __ekv field.
                    If Not oListofSubscriptions Is Nothing AndAlso oListofSubscriptions.Length > 0 Then
                        ' Display types 5 and 6 both produce a select element, and only the
                        ' Listbox type adds multiple.
                        If ((prop.PropertyDisplayValueType = 5) Or (prop.PropertyDisplayValueType = 6)) Then
                            'listbox
                            propertyHTML = "<select id=""__" & .ID & """ name=""__" & .ID & """"
                            If Jallavik.Cms.Common.EkEnumeration.ObjectPropertyDisplayTypes.Listbox = prop.PropertyDisplayValueType Then propertyHTML = propertyHTML & " multiple=""multiple"" "
                            If bReadOnly Then propertyHTML = propertyHTML & " disabled=""disabled"""
                            propertyHTML = propertyHTML & ">"
                            ' For each subscription, the stored entries are scanned for one whose
                            ' Value equals the subscription ID and whose DefinitionID equals this
                            ' property; a match sets propValue, which then decides selected.
                            For Each objSub As SubscriptionData In oListofSubscriptions
                                If ((row Is Nothing) = False) Then
                                    For Each obj In row
                                        If (CType(obj, Microsoft.VisualBasic.Collection)("Value").ToString = (objSub.ID).ToString And CType(obj, Microsoft.VisualBasic.Collection)("DefinitionID").ToString = (.ID).ToString) Then
                                            propValue = CType(obj, Microsoft.VisualBasic.Collection)("Value")
                                        End If
                                    Next
                                End If
                                If (propValue.ToString = (objSub.ID).ToString) Then
                                    propertyHTML &= "<option value=""" & (objSub.ID).ToString & """ selected=""selected"">" & objSub.Name & "</option>"
                                Else
                                    propertyHTML &= "<option value=""" & (objSub.ID).ToString & """ >" & objSub.Name & "</option>"
                                End If
                            Next
                            propertyHTML &= "</select>"
                        Else
                            'checkboxes and radio buttons
                            Dim sCtlType As String
                            ' Radio buttons share the name __<id>, so only one is posted;
                            ' checkboxes can post several values under that same name.
                            If prop.PropertyDisplayValueType = Jallavik.Cms.Common.EkEnumeration.ObjectPropertyDisplayTypes.Radiobutton Then
                                sCtlType = "radio"
                            Else
                                sCtlType = "checkbox"
                            End If
                            For Each objSub As SubscriptionData In oListofSubscriptions
                                If ((row Is Nothing) = False) Then
                                    For Each obj In row
                                        If (CType(obj, Microsoft.VisualBasic.Collection)("Value").ToString = (objSub.ID).ToString And CType(obj, Microsoft.VisualBasic.Collection)("DefinitionID").ToString = (.ID).ToString) Then
                                            propValue = CType(obj, Microsoft.VisualBasic.Collection)("Value")
                                        End If
                                    Next
                                End If
                                propertyHTML = propertyHTML & "<input " & sClass & " type=""" & sCtlType & """ id=""__" & .ID & """ name=""__" & .ID & """ value=""" & (objSub.ID).ToString & """ "
                                If (propValue.ToString = (objSub.ID).ToString) Then propertyHTML &= " checked=""checked"" "
                                If bReadOnly Then propertyHTML &= " disabled=""disabled"" "
                                propertyHTML &= "/>" & objSub.Name & "<br/>"
                            Next
                            ' This validation-type field is written once, after all
                            ' subscriptions.
                            propertyHTML &= "<input type=""hidden"" id=""__" & .ID & "__ekv"" name=""__" & .ID & "__ekv"" value=""" & prop.PropertyValidationType & """ />"
                        End If

                        ' The notification caption follows either the select or the checkbox and
                        ' radio style.
                        propertyHTML = propertyHTML & "<span id=""__notification"" class=""jallavikCaption"">(" & EkMsgRef.GetMessage("lbl notification user lang") & ")</span> "
                    Else
                        propertyHTML = propertyHTML & "<span class=""jallavikCaption"">" & EkMsgRef.GetMessage("lbl no active subscr defined") & "</span>"
                    End If
                ElseIf prop.PropertyValueType = 9 Then
                    ' special case:ProfileAccess
                    Dim iScope As Jallavik.Cms.Common.EkEnumeration.ProfileAccess = Jallavik.Cms.Common.EkEnumeration.ProfileAccess.Public
                    Dim list As New System.Text.StringBuilder
                    ' Only the first stored entry is read for profile access.
                    If Not row Is Nothing AndAlso Not row(1) Is Nothing Then
                        propValue = row(1)("Value").ToString()
                    End If
                    list.Append("<select id=""__").Append(.ID.ToString()).Append(""" name=""__").Append(.ID.ToString()).Append("""")
                    If bReadOnly Then
                        list.Append(" disabled=""disabled"" ")
                    End If
                    list.Append(">")

                    ' Only numeric values from 0 to 2 are parsed into the enum. For example, "5"
                    ' or an empty value leaves the default Public, so that option is selected.
                    If (propValue <> "") AndAlso (EkFunctions.IsNumeric(propValue)) AndAlso ((CDbl(propValue) >= 0) And (CDbl(propValue) <= 2)) Then
                        iScope = CType(System.Enum.Parse(GetType(Jallavik.Cms.Common.EkEnumeration.ProfileAccess), propValue), Jallavik.Cms.Common.EkEnumeration.ProfileAccess)
                    End If
                    ' Option values are fixed at 0, 1 and 2, and these are the numbers posted
                    ' back. Exactly one option gets a selected attribute, the one matching iScope.
                    list.Append("<option value=""0""").Append(IIf(iScope = Jallavik.Cms.Common.EkEnumeration.ProfileAccess.Public, " selected=""selected""", "")).Append(">").Append(EkMsgRef.GetMessage("lbl public")).Append("</option>")
                    list.Append("<option value=""1""").Append(IIf(iScope = Jallavik.Cms.Common.EkEnumeration.ProfileAccess.[Private], " selected ", "")).Append(">").Append(EkMsgRef.GetMessage("lbl private")).Append("</option>")
                    list.Append("<option value=""2""").Append(IIf(iScope = Jallavik.Cms.Common.EkEnumeration.ProfileAccess.Friends, " selected ", "")).Append(">").Append(EkMsgRef.GetMessage("lbl friends")).Append("</option>")
                    list.Append("</select>")

                    propertyHTML = list.ToString()
                ElseIf prop.PropertyValueType = Jallavik.Cms.Common.EkEnumeration.ObjectPropertyValueTypes.Boolean Then
                    If Not row Is Nothing AndAlso Not row(1) Is Nothing Then
                        propValue = row(1)("Value").ToString()
                    End If
                    ' The checkbox posts "1" only when checked. When unchecked nothing is posted
                    ' under __<id>, but the __ekv field and the _id input still show the property
                    ' was on the form.
                    propertyHTML = "<input " & sClass & " type=""checkbox"" id=""__" & .ID & """ name=""__" & .ID & """ value=""1"""
                    ' The stored text goes through CBool, so "True" or a nonzero number checks the
                    ' box.
                    If (propValue <> "") AndAlso (CBool(propValue)) Then
                        propertyHTML = propertyHTML & " checked=""checked"" "
                    End If
                    If bReadOnly Then
                        propertyHTML = propertyHTML & " disabled=""disabled"" "
                    End If
                    propertyHTML = propertyHTML & "/>"
                    propertyHTML &= "<input type=""hidden"" id=""__" & .ID & "__ekv"" name=""__" & .ID & "__ekv"" value=""" & prop.PropertyValidationType & """ />"
                ElseIf prop.PropertyValueType = Jallavik.Cms.Common.EkEnumeration.ObjectPropertyValueTypes.DateTime Then
                    If Not row Is Nothing AndAlso Not row(1) Is Nothing Then
                        propValue = row(1)("Value").ToString()
                    End If

                    Dim datePropValue As DateTime = Nothing
                    Dim minValue As DateTime = Nothing
                    Dim maxValue As DateTime = Nothing
                    ' The time part is shown only when the form is editable.
                    Dim showTime As Boolean = IIf(bReadOnly, False, True)
                    ' The date picker type is loaded by name at run time with throwOnError set to
                    ' True, so a type that cannot be resolved raises here. The later calls on the
                    ' Object are late-bound.
                    Dim pickerService As Object = Activator.CreateInstance(Type.GetType("Jallavik.Cms.Framework.UI.Controls.ZenteTo.Datepicker, Jallavik.Cms.Framework.UI.Controls.ZenteTo", True))

                    pickerService.SetCulture(m_RequestInformation.DefaultContentLanguage)

                    If Not row Is Nothing AndAlso Not row(1) Is Nothing Then
                        propValue = row(1)("Value").ToString()
                    End If

                    If propValue <> "" Then
                        ' If parsing fails, datePropValue keeps the default DateTime value, while
                        ' SetValue still receives the raw stored string.
                        DateTime.TryParse(propValue, datePropValue)
                    End If
                    pickerService.SetValue(propValue)

                    ' Minimum and maximum bounds are read only for validation type 4; otherwise
                    ' both stay at the default DateTime value.
                    If (prop.PropertyValidationType = 4) Then
                        If Not String.IsNullOrEmpty(prop.PropertyValidationMinVal) Then
                            DateTime.TryParse(prop.PropertyValidationMinVal, minValue)
                        End If
                        If Not String.IsNullOrEmpty(prop.PropertyValidationMaxVal) Then
                            DateTime.TryParse(prop.PropertyValidationMaxVal, maxValue)
                        End If
                    End If

                    Dim isRequired As Boolean = prop.Required
                    ' The picker's six-argument ToString is invoked by name with the field name
                    ' "__<id>", and the markup it returns becomes this property's control. This
                    ' branch adds no __ekv field.
                    propertyHTML = CallByName(pickerService, "ToString", CallType.Method, String.Concat("__", .ID), datePropValue, isRequired, showTime, minValue, maxValue)
                ElseIf prop.PropertyValueType = Jallavik.Cms.Common.EkEnumeration.ObjectPropertyValueTypes.SelectList Or
                        prop.PropertyValueType = Jallavik.Cms.Common.EkEnumeration.ObjectPropertyValueTypes.MultiSelectList Then
                    'listbox
                    propertyHTML = "<select id=""__" & .ID & """ name=""__" & .ID & """"
                    ' Only MultiSelectList adds multiple. The select gets no disabled attribute,
                    ' because in read-only mode it is replaced by text further down.
                    If prop.PropertyValueType = Jallavik.Cms.Common.EkEnumeration.ObjectPropertyValueTypes.MultiSelectList Then propertyHTML = propertyHTML & " multiple=""multiple"" "

                    Dim strSelectedItems As String = ""

                    propertyHTML = propertyHTML & ">"
                    Dim arrSelectListValues(), arrSelectListOptionValues() As String
                    arrSelectListValues = Nothing
                    arrSelectListOptionValues = Nothing


                    If Not IsNothing(row) AndAlso row(1)("Value").ToString <> "" Then
                        ' The stored value is a comma-separated list, trimmed, with empty entries
                        ' dropped. For example, "a, b,,c" becomes {"a","b","c"}.
                        arrSelectListOptionValues = row(1)("Value").ToString().Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries).Select(Function(x) x.Trim()).ToArray()
                    End If

                    Dim sc As Integer = 0
                    Dim scPair As Integer = 0
                    Dim strSelected As String = ""

                    ' Definition items are separated by ";". A plain item serves as both label and
                    ' value; an item like "Red#[#r#]#" gives label "Red" and value "r".
                    arrSelectListValues = prop.PropertyValidationSelectList.Split(Char.Parse(";"))

                    If Not IsNothing(arrSelectListValues) Then
                        For sc = 0 To arrSelectListValues.Length - 1
                            Dim strExtractLabel As String = arrSelectListValues(sc)
                            Dim strExtractValue As String = arrSelectListValues(sc)
                            If arrSelectListValues(sc).Contains("#[#") Then
                                ' Group 1 is the text before "#[#", group 2 the value between the
                                ' markers, and group 3 the text after "#]#". For "#[#r#]#Red",
                                ' group 1 is empty and group 3 gives the label "Red"; when both
                                ' are non-empty, group 3 wins.
                                Dim objMatch As Match = Regex.Match(arrSelectListValues(sc), "^(.*?)#\[#(.*)#\]#(.*?)$")
                                If objMatch.Groups.Count = 4 Then
                                    If Not objMatch.Groups(1) Is Nothing AndAlso Not String.IsNullOrEmpty(objMatch.Groups(1).Value) Then
                                        strExtractLabel = objMatch.Groups(1).Value
                                    End If
                                    If Not objMatch.Groups(2) Is Nothing AndAlso Not String.IsNullOrEmpty(objMatch.Groups(2).Value) Then
                                        strExtractValue = objMatch.Groups(2).Value
                                    End If
                                    If Not objMatch.Groups(3) Is Nothing AndAlso Not String.IsNullOrEmpty(objMatch.Groups(3).Value) Then
                                        strExtractLabel = objMatch.Groups(3).Value
                                    End If
                                End If
                            End If

                            If Not IsNothing(arrSelectListOptionValues) Then

                                For scPair = 0 To arrSelectListOptionValues.Length - 1
                                    ' NormalizeData is applied only to the definition value, and
                                    ' stored entries are compared as they came from the
                                    ' split-and-trim above.
                                    If NormalizeData(strExtractValue) = arrSelectListOptionValues(scPair) Then
                                        'Changes to Accomadate Non-Edit profile properities on Website user profiles
                                        If (bReadOnly = False) Then
                                            ' In editable mode a match marks the option selected.
                                            ' In read-only mode the label is collected instead,
                                            ' for example "Red, Blue" when two stored values
                                            ' match.
                                            strSelected = " selected=""selected"" "
                                            Exit For
                                        Else
                                            If strSelectedItems.Trim.Length = 0 Then
                                                strSelectedItems = strExtractLabel
                                                Exit For
                                            Else
                                                strSelectedItems &= ", " & strExtractLabel
                                                Exit For
                                            End If
                                        End If
                                    End If
                                Next
                            End If

                            ' When the property has validation, the first item becomes an option
                            ' with an empty value that shows the raw, unparsed item text. Choosing
                            ' it posts an empty value.
                            If sc = 0 AndAlso prop.PropertyValidationType > 0 Then
                                propertyHTML &= "<option value=""""" & strSelected & ">" & arrSelectListValues(sc).Replace("&", "&amp;") & "</option>"
                            Else
                                ' Only "&" is escaped in the label; the value is written into the
                                ' attribute unchanged.
                                propertyHTML &= "<option value=""" & strExtractValue & """" & strSelected & ">" & strExtractLabel.Replace("&", "&amp;") & "</option>"
                            End If
                            ' Cleared after each option, so a selection marks only the option that
                            ' matched.
                            strSelected = ""
                            propertyHTML &= vbCrLf
                        Next
                    End If

                    propertyHTML = propertyHTML & "</select>"
                    propertyHTML = propertyHTML & vbCrLf

                    'Changes to Accomadate Non-Edit profile properities on Website user profiles
                    If bReadOnly Then
                        ' In read-only mode the whole select is discarded and only the collected
                        ' labels, or this fallback text, are shown.
                        If (strSelectedItems.Trim.Length = 0) Then strSelectedItems = "no value selected."
                        propertyHTML = strSelectedItems
                    End If
                Else
                    'user property types:
                    If Not row Is Nothing AndAlso Not row(1) Is Nothing Then
                        ' Text-type properties read only the first stored entry.
                        propValue = row(1)("Value").ToString()
                    End If
                    ' Decoding before attribute-encoding keeps an already-encoded stored value
                    ' from being encoded twice. For example, "&amp;" becomes "&", then "&amp;"
                    ' again.
                    Dim attrValue As String = HttpUtility.HtmlAttributeEncode(HttpUtility.HtmlDecode(propValue))
                    ' The display type picks between a read-only text box, a multiline textarea
                    ' and a plain text box.
                    Select Case prop.PropertyDisplayValueType
                        Case Jallavik.Cms.Common.EkEnumeration.ObjectPropertyDisplayTypes.[ReadOnly]

                            Dim EnableProfileEdit As Boolean = False
                            If EkFunctions.IsContextValid Then
                                ' Profile editing is enabled only when the request context is
                                ' valid, the application path is non-empty and differs from the
                                ' site path, the current URL contains the application path, and
                                ' the URL contains none of poll.aspx, linkit.aspx,
                                ' workareatest.aspx or showcontent.aspx. All checks compare
                                ' lowercased text.
                                EnableProfileEdit = m_RequestInformation.ApplicationPath.Length > 0 AndAlso m_RequestInformation.ApplicationPath <> m_RequestInformation.SitePath AndAlso Not (System.Web.HttpContext.Current.Request.Url.ToString().ToLower().IndexOf(m_RequestInformation.ApplicationPath.ToLower()) = -1) And System.Web.HttpContext.Current.Request.Url.ToString().ToLower().IndexOf("poll.aspx") = -1 And System.Web.HttpContext.Current.Request.Url.ToString().ToLowerInvariant().IndexOf("linkit.aspx") = -1 And System.Web.HttpContext.Current.Request.Url.ToString().ToLower().IndexOf("workareatest.aspx") = -1 And System.Web.HttpContext.Current.Request.Url.ToString().ToLower().IndexOf("showcontent.aspx") = -1
                            End If

                            ' Admins see a text box that is editable only when profile editing is
                            ' enabled and the form is not read-only. Non-admins get a hidden
                            ' input, so the stored value is posted back unchanged.
                            If IsAdmin() Then
                                If EnableProfileEdit And Not bReadOnly Then
                                    propertyHTML = "<input " & sClass & " type=""text"" id=""__" & .ID & """ name=""__" & .ID & """ value=""" & attrValue & """ enabled=""true""/>"
                                Else
                                    propertyHTML = "<input " & sClass & " type=""text"" id=""__" & .ID & """ name=""__" & .ID & """ value=""" & attrValue & """ disabled=""true""/>"
                                End If
                            Else
                                propertyHTML = "<input " & sClass & " type=""hidden"" id=""__" & .ID & """ name=""__" & .ID & """ value=""" & attrValue & """/>"
                            End If
                            propertyHTML &= "<input type=""hidden"" id=""__" & .ID & "__ekv"" name=""__" & .ID & "__ekv"" value=""" & prop.PropertyValidationType & """ />"

                        Case Jallavik.Cms.Common.EkEnumeration.ObjectPropertyDisplayTypes.Multiline
                            propertyHTML = "<textarea " & sClass & " id=""__" & .ID & """ name=""__" & .ID & """"
                            If bReadOnly Then
                                propertyHTML = propertyHTML & " disabled=""disabled"" "
                            End If
                            propertyHTML &= " cols=""10"" "
                            propertyHTML &= " rows=""10"" "
                            ' The stored value is decoded, "<br />" is turned into newlines, and
                            ' the result is HTML-encoded. For example, "one<br />two" shows as two
                            ' lines inside the textarea.
                            propertyHTML = propertyHTML & ">" & HttpUtility.HtmlEncode(HttpUtility.HtmlDecode(propValue).Replace("<br />", Environment.NewLine)) & "</textarea>"
                            propertyHTML &= "<input type=""hidden"" id=""__" & .ID & "__ekv"" name=""__" & .ID & "__ekv"" value=""" & prop.PropertyValidationType & """ />"

                        Case Else
                            propertyHTML = "<input " & sClass & " type=""text"" id=""__" & .ID & """ name=""__" & .ID & """ value=""" & attrValue & """"
                            If bReadOnly Then
                                propertyHTML = propertyHTML & " disabled=""disabled"" "
                            End If
                            propertyHTML = propertyHTML & "/>"
                            propertyHTML &= "<input type=""hidden"" id=""__" & .ID & "__ekv"" name=""__" & .ID & "__ekv"" value=""" & prop.PropertyValidationType & """ />"
                    End Select
                End If
                ' Each control is wrapped in the ek_dv<id>_hiddenData div, followed by hidden _id
                ' and _type inputs that carry the property ID and value type with the posted
                ' field.
                _StringBuilder.Append("<div id=""ek_dv" & .ID & "_hiddenData"">" & propertyHTML & "</div>" & vbCrLf)
                _StringBuilder.Append("<input type=""hidden"" id=""__" & .ID & "_id"" name=""__" & .ID & "_id"" value=""" & .ID & """ />")
                _StringBuilder.Append("<input type=""hidden"" id=""__" & .ID & "_type"" name=""__" & .ID & "_type"" value=""" & .PropertyValueType & """ />")
                _StringBuilder.Append("</td>" & vbCrLf)
                _StringBuilder.Append("</tr>" & vbCrLf)
                ' Every branch above leaves some markup, so every rendered property is added to
                ' the four lists together, keeping field names, IDs and lowercased value types
                ' aligned by position.
                If (propertyHTML <> String.Empty) Then
                    If prop.PropertyValidationType > 0 Then
                        prop.Required = True
                    End If
                    ' A property is listed as required either because its definition says so or
                    ' because the validation check above set it.
                    If prop.Required Then
                        If strListOfRequiredFields = String.Empty Then
                            strListOfRequiredFields = "__" & .ID
                        Else
                            strListOfRequiredFields = strListOfRequiredFields & ",__" & .ID
                        End If
                    End If

                    If strListOfFields = String.Empty Then
                        strListOfFields = "__" & .ID
                    Else
                        strListOfFields = strListOfFields & ",__" & .ID
                    End If

                    If sValPropertyType <> "" Then
                        sValPropertyType = sValPropertyType & "," & prop.PropertyValueType.ToString.ToLower
                    Else
                        sValPropertyType = prop.PropertyValueType.ToString.ToLower()
                    End If

                    If sValPropertyId <> "" Then
                        sValPropertyId = sValPropertyId & ",__" & .ID
                    Else
                        sValPropertyId = "__" & .ID
                    End If
                End If
            End With ' prop
        Next
        ' The hidden row comes after all property rows, so the lists describe every field that
        ' precedes it. GetOnSubmitJS is written before the per-property rule scripts.
        _StringBuilder.Append("<tr><td style=""display:none"">")
        _StringBuilder.Append("<input type=""hidden"" id=""__ekListOfReqCustomProperties"" name=""__ekListOfReqCustomProperties"" value=""" & strListOfRequiredFields & """/>" & vbCrLf)
        _StringBuilder.Append("<input type=""hidden"" id=""__ekListOfCustomProperties"" name=""__ekListOfCustomProperties"" value=""" & strListOfFields & """/>" & vbCrLf)
        _StringBuilder.Append("<input type=""hidden"" id=""__ekTypeBeforeSubmit"" name=""__ekTypeBeforeSubmit"" value=""" & sValPropertyType & """/>" & vbCrLf)
        _StringBuilder.Append("<input type=""hidden"" id=""__ekIdBeforeSubmit"" name=""__ekIdBeforeSubmit"" value=""" & sValPropertyId & """/>" & vbCrLf)
        _StringBuilder.Append(GetOnSubmitJS())
        _StringBuilder.Append(_StringBuilderOnSubmitJS)
        _StringBuilder.Append("</td></tr>")
        Return _StringBuilder.ToString()
    End Function
    ''' <summary>
    ''' Looks up the user's public calendar and stores it in the shared calendardata field, which is
    ''' overwritten on each call. It emits the hidden ek_userID row and the calendar feature
    ''' checkbox row.
    ''' </summary>
    Public Function ProcessUserFeatures(ByVal UserId As Int64, ByVal bReadOnly As Boolean) As String
        Dim _StringBuilder As New System.Text.StringBuilder()
        ' A non-Nothing result means the user already has a public calendar, and that drives the
        ' checked state below.
        calendardata = _CalendarApi.GetPublicCalendar(0, UserId)
        _StringBuilder.Append("<tr class=""skipStripe"" style=""display:none""><td><input id=""ek_userID"" name=""ek_userID"" type=""hidden"" value=""" & UserId.ToString & """ /></td></tr>" & vbLf)
        _StringBuilder.Append("<tr><td><div id=""ek_MsgBoardFeaturesLabel""><label class=""label"">" & EkMsgRef.GetMessage("lbl features") & "</label></div></td>" & vbLf)
        ' The four branches cover every combination. In read-only mode the box is disabled and
        ' checked only when a calendar exists. In editable mode with no calendar it is enabled and
        ' unchecked. In editable mode with a calendar it is checked and disabled.
        If (bReadOnly = True) AndAlso Not calendardata Is Nothing Then
            _StringBuilder.Append("<td><div id=""ek_MsgBoardFeatures""><input type=""checkbox"" id=""ek_MsgBoardFeatures_Calendar"" name = ""ek_MsgBoardFeatures_Calendar"" checked=""checked"" disabled=""disabled"" />" & EkMsgRef.GetMessage("user calendar lbl") & "<br/></div></td></tr> " & vbLf)
        ElseIf (bReadOnly = True) AndAlso calendardata Is Nothing Then

            _StringBuilder.Append("<td><div id=""ek_MsgBoardFeatures""><input type=""checkbox"" id=""ek_MsgBoardFeatures_Calendar"" name = ""ek_MsgBoardFeatures_Calendar"" disabled=""disabled"" />" & EkMsgRef.GetMessage("user calendar lbl") & "<br/></div></td></tr> " & vbLf)
        ElseIf (bReadOnly = False) AndAlso calendardata Is Nothing Then

            _StringBuilder.Append("<td><div id=""ek_MsgBoardFeatures""><input type=""checkbox"" id=""ek_MsgBoardFeatures_Calendar"" name = ""ek_MsgBoardFeatures_Calendar""  />" & EkMsgRef.GetMessage("user calendar lbl") & "<br/></div></td></tr> " & vbLf)
        ElseIf (bReadOnly = False) AndAlso Not calendardata Is Nothing Then

            _StringBuilder.Append("<td><div id=""ek_MsgBoardFeatures""><input type=""checkbox"" id=""ek_MsgBoardFeatures_Calendar"" name = ""ek_MsgBoardFeatures_Calendar"" checked=""checked"" disabled=""disabled"" />" & EkMsgRef.GetMessage("user calendar lbl") & "<br/></div></td></tr> " & vbLf)
        End If

        Return _StringBuilder.ToString()
    End Function
End Class
