Imports System.Text
Imports System.Web

''' <summary>
''' UserAPI members its files call and do not declare: the user of a user name, and the scripts that
''' check the custom-property form (EditUserCustomProperties) before it is posted.
''' </summary>
Partial Public Class UserAPI

    ''' <summary>The user of that user name; Nothing when there is none.</summary>
    Public Function GetUserByUsername(ByVal username As String) As UserData
        Dim user As Collection = EkUserRef.GetUserByUsername(username, "", False)
        If user Is Nothing OrElse user.Count = 0 Then Return Nothing
        Return EkUserRef.ConvertUserData(user)
    End Function

    ''' <summary>
    ''' The script that checks the property's field on submit: ekv_js{id} is the check (isRange,
    ''' isDateRange or isValidNumCharacters of the value and the property's minimum and maximum for
    ''' the validation types 2, 4 and 9 with a bound, else the property's own script call) and
    ''' ekv_err{id} its message. A property with no validation type gives no script.
    ''' </summary>
    Private Function GetRules(ByVal prop As UserCustomPropertyData) As String
        If prop.PropertyValidationType <= 0 Then Return String.Empty
        Dim id As String = prop.ID.ToString()
        Dim minValue As String = Convert.ToString(prop.PropertyValidationMinVal).Trim()
        Dim maxValue As String = Convert.ToString(prop.PropertyValidationMaxVal).Trim()
        Dim check As String = prop.PropertyValidationJSCall
        Dim script As New StringBuilder("<script type=""text/javascript"">")
        Dim rangeCheck As String = Nothing
        Select Case prop.PropertyValidationType
            Case 2
                rangeCheck = "isRange"
            Case 4
                rangeCheck = "isDateRange"
            Case 9
                rangeCheck = "isValidNumCharacters"
        End Select
        If rangeCheck IsNot Nothing AndAlso (minValue <> "" OrElse maxValue <> "") Then
            script.Append("var ekv_min").Append(id).Append("='").Append(HttpUtility.JavaScriptStringEncode(minValue)).Append("';")
            script.Append("var ekv_max").Append(id).Append("='").Append(HttpUtility.JavaScriptStringEncode(maxValue)).Append("';")
            check = rangeCheck & "(e.value,ekv_min" & id & ",ekv_max" & id & ")"
        End If
        script.Append("var ekv_js").Append(id).Append("='").Append(HttpUtility.JavaScriptStringEncode(check)).Append("';")
        script.Append("var ekv_err").Append(id).Append("='").Append(HttpUtility.JavaScriptStringEncode(prop.PropertyValidationMessage)).Append("';")
        Return script.Append("</script>").ToString()
    End Function

    ''' <summary>
    ''' The validation helpers and ekValidateCustomProperties(), which the form's submit calls: every
    ''' field of __ekListOfReqCustomProperties must have a value (a checked box for check boxes and
    ''' radio buttons), and every field with a rule (GetRules) must pass it; else its message is
    ''' shown, the field gets the focus and the function answers false.
    ''' </summary>
    Private Function GetOnSubmitJS() As String
        Dim script As New StringBuilder()
        script.Append("<script type=""text/javascript"" src=""").Append(AppPath).Append("java/validation.js""></script>").Append(vbCrLf)
        script.Append("<script type=""text/javascript"">").Append(vbCrLf)
        script.Append("function ekValidateCustomProperties() {").Append(vbCrLf)
        script.Append("  var names = function (id) { var f = document.getElementById(id); return (f && f.value) ? f.value.split(',') : []; };").Append(vbCrLf)
        script.Append("  var fail = function (e, msg) { alert(msg); if (e.focus) { e.focus(); } return false; };").Append(vbCrLf)
        script.Append("  var required = names('__ekListOfReqCustomProperties'), all = names('__ekListOfCustomProperties'), i, j, e, group, filled;").Append(vbCrLf)
        script.Append("  for (i = 0; i < required.length; i++) {").Append(vbCrLf)
        script.Append("    group = document.getElementsByName(required[i]); filled = false;").Append(vbCrLf)
        script.Append("    for (j = 0; j < group.length; j++) { e = group[j]; if ((e.type == 'checkbox' || e.type == 'radio') ? e.checked : (e.value != '')) { filled = true; } }").Append(vbCrLf)
        script.Append("    if (group.length > 0 && !filled) { return fail(group[0], window['ekv_err' + required[i].substring(2)] || '").Append(HttpUtility.JavaScriptStringEncode(EkMsgRef.GetMessage("js: enter a value for the required field"))).Append("'); }").Append(vbCrLf)
        script.Append("  }").Append(vbCrLf)
        script.Append("  for (i = 0; i < all.length; i++) {").Append(vbCrLf)
        script.Append("    var id = all[i].substring(2); e = document.getElementById(all[i]);").Append(vbCrLf)
        script.Append("    if (e && e.value != '' && window['ekv_js' + id] && !eval(window['ekv_js' + id])) { return fail(e, window['ekv_err' + id]); }").Append(vbCrLf)
        script.Append("  }").Append(vbCrLf)
        script.Append("  return true;").Append(vbCrLf)
        script.Append("}").Append(vbCrLf)
        Return script.Append("</script>").ToString()
    End Function

End Class
