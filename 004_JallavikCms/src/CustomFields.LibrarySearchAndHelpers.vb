Imports Jallavik.Cms.Common
Imports System.Text

Partial Public Class CustomFields
#Region "Member Variables"

#End Region

#Region "Public Shared Methods - General"
    'This control exist for supporting the advanced search screen.
    Public Shared Function WriteLibrarySearchExtended(ByVal folderId As Long) As StringBuilder
        ' Assembles the advanced-search fragment in one StringBuilder and returns the builder
        ' itself rather than a string. The order is a script block of page flags, two script
        ' includes, hidden fields that carry the fixed search settings, and then a table that
        ' wraps the property form.
        Dim sb As New StringBuilder
        Dim sarCriteria As Jallavik.Cms.Common.SearchAssetDispayRequest
        ' The request is a non-public search rooted at folderId. StartingFolder is left empty, so
        ' only the numeric id names the root folder here.
        sarCriteria = New Jallavik.Cms.Common.SearchAssetDispayRequest
        sarCriteria.PublicSearch = False
        sarCriteria.StartingFolderID = folderId
        sarCriteria.StartingFolder = ""
        ' All four global flags are written as false, and they are declared before the two script
        ' includes so they already exist when those files load.
        sb.Append("<script type=""text/javascript"">" & vbCrLf)
        sb.Append("// <!-- " & vbCrLf)
        sb.Append("var g_AdvancedGroupSelected = false ; " & vbCrLf)
        sb.Append("var g_enableCmsConstraints = false ; " & vbCrLf)
        sb.Append("var g_enableAssetConstraints = false ; " & vbCrLf)
        sb.Append("var g_enableFormReInitializing = false ; " & vbCrLf)
        sb.Append("// -->")
        sb.Append("</script>")
        ' Both script URLs are built on m_siteRef.AppPath, so they follow the application's root
        ' path.
        sb.Append("<script type=""text/javascript"" src=""" & m_siteRef.AppPath & "java/searchfuncsupport.js""></script>")
        sb.Append("<script type=""text/javascript"" src=""" & m_siteRef.AppPath & "java/internCalendarDisplayFuncs.js""></script>")

        ' The ObjectType query value is read only when EkFunctions.IsContextValid passes.
        ' Otherwise the same hidden field is written with an empty value. HtmlAttributeEncode
        ' keeps a query value that contains quotes from ending the attribute early.
        If EkFunctions.IsContextValid Then
            sb.Append("<input type=""hidden"" name=""frm_object_type"" value=""" & System.Web.HttpUtility.HtmlAttributeEncode(System.Web.HttpContext.Current.Request.QueryString("ObjectType")) & """ size=""30"" maxlength=""255"" ID=""frm_object_type"">")
        Else
            sb.Append("<input type=""hidden"" name=""frm_object_type"" value="""" size=""30"" maxlength=""255"" ID=""frm_object_type"">")
        End If

        ' These two keyword fields carry no value attribute, so they start empty in the form.
        sb.Append("<input type=""hidden"" name=""ecmsearchtext"" size=""30"" maxlength=""255"" >")
        sb.Append("<input type=""hidden"" name=""ecmBasicKeywords"" size=""30"" maxlength=""255"" >")

        ' folderId is written as its decimal text, so a root id of 42 gives value="42".
        sb.Append("<input type=""hidden"" name=""ecmstartingfolder"" id=""ecmstartingfolder"" value=""" & folderId & """ size=""30"" maxlength=""255"" >")

        ' These values are fixed for every call: recursive is "1", mode is "advanced" and content
        ' types are "content,forms".
        sb.Append("<input type=""hidden"" name=""ecmrecursive"" id=""ecmrecursive"" value=""1"" size=""30"" maxlength=""255"" >")
        sb.Append("<input type=""hidden"" name=""ecmsearchmode"" id=""ecmsearchmode"" value=""advanced"" size=""30"" maxlength=""32"" >")
        sb.Append("<input type=""hidden"" name=""ecmContentTypes"" id=""ecmContentTypes"" value=""content,forms"" size=""30"" maxlength=""32"" >" & vbCrLf)

        ' The table is visible (display: block) and holds a single cell, which is filled with
        ' whatever WriteSearchProperties builds from sarCriteria.
        sb.Append("<table width=""100%"" id=""basic_group_panel"" name=""basic_group_panel"" class=""jallavikMetadataForm"" style=""display: block ;"">" & vbCrLf)
        sb.Append("<tbody>" & vbCrLf)
        sb.Append("<tr><td>" & WriteSearchProperties(sarCriteria).ToString & "</td></tr>")
        sb.Append("</table>")
        Return sb
    End Function

    ''' <summary>
    ''' Returns the HTML for one metadata input, chosen by the text of DataType. The parameters are
    ''' untyped, so DataType is matched through ToString. A data type that no case matches yields an
    ''' empty string. The seven numeric types only set OkToPrintValue, and they share the single
    ''' text box written after the Select.
    ''' </summary>
    Public Shared Function WriteSearchEditProp(ByVal DataType, ByVal Required, ByVal Name, ByVal Items, ByVal Value, ByVal DefaultValue)

        Dim sb As New System.Text.StringBuilder
        Dim OkToPrintValue As Boolean = False
        Select Case DataType.ToString
            Case "text"
                ' The textarea's keyup and keydown handlers call textCounter against a read-only
                ' companion field named Name & "_len", which starts at 2000.
                sb.Append("<textarea name=""" & Name & """ id=""" & Name & """ onkeyup=""textCounter(this, document.forms[0]." & Name & "_len, 0)"" onkeydown=""textCounter(this, document.forms[0]." & Name & "_len, 0)"" wrap=""soft"" cols=""75"" rows=""3"" style=""width:100%"">" & System.Web.HttpContext.Current.Server.HtmlEncode(Value) & "</textarea><br />")
                sb.Append("<input readonly type=""text"" name=""" & Name & "_len"" size=""3"" maxlength=""3"" value=""2000"">characters left")
                ' This inline script runs textCounter once straight away, so the counter reflects
                ' the initial Value. The closing tag is built from two joined pieces, so the
                ' literal "</script>" never appears whole in the string.
                sb.Append("<script type=""text/javascript"">" & "textCounter(document.forms[0]." & Name & ", document.forms[0]." & Name & "_len, 0)</scr" & "ipt>")
                If (Required) Then
                    sb.Append("<span style=""COLOR: red"">* " & GetMessage("metadata required msg") & "</span>")
                End If
                ' The default button appears only for a non-empty DefaultValue. Its click calls
                ' SetDefault with the field name and returns false, so the "#" href is not
                ' followed.
                If DefaultValue <> "" Then
                    sb.Append("<br />") 'to keep textcounter from running on top of default button
                    sb.Append("<a class=""button buttonLeft blueHover"" href=""#"" width=""1"" type=""button"" value=" & GetMessage("lbl default") & " OnClick=""SetDefault('" & Name & "');return false;"" title=""" & GetMessage("alt default button text") & """ name=""ek_cf_default_btn"">" & vbCrLf)
                    sb.Append("     <span>" & m_refMsg.GetMessage("lbl default") & "</span>" & vbCrLf)
                    sb.Append("</a>" & vbCrLf)
                End If
            Case "number"
                OkToPrintValue = True
            Case "byte"
                OkToPrintValue = True
            Case "double"
                OkToPrintValue = True
            Case "float"
                OkToPrintValue = True
            Case "integer"
                OkToPrintValue = True
            Case "long"
                OkToPrintValue = True
            Case "short"
                OkToPrintValue = True
            Case "date"
                ' A date is a plain text box holding the HTML-encoded Value.
                sb.Append("<input type=""text"" name=""" & Name & """ value=""" & System.Web.HttpContext.Current.Server.HtmlEncode(Value) & """>")
            Case "select", "select1"
                ' "select1" gives a one-row single-choice list, and "select" gives a five-row
                ' multiple list. Here IIf compares DataType itself, not its ToString, against the
                ' literals.
                sb.Append("<select name=""" & Name & """ " & IIf("select1" = DataType, " size=1", " size=5") & " " & IIf("select1" = DataType, "", " multiple") & ">")
                ' The empty-value "(No selection)" option always comes first. When Items is
                ' Nothing it is the only option, and otherwise each item becomes an option that
                ' uses the item as both value and label.
                sb.Append("<option value="""">(No selection)</option>")
                If (Not Items Is Nothing) Then
                    For Each item As Object In Items
                        sb.Append("<option value=""" & item & """>" & item & "</option>")
                    Next
                End If
                sb.Append("</select>")
            Case "boolean"
                ' The checkbox is written without a checked attribute and does not use Value,
                ' Required or DefaultValue.
                sb.Append("<input type=""checkbox"" name=""" & Name & """>")
        End Select
        ' Only the numeric cases set this flag, so "text", "date", the selects and "boolean" never
        ' get this extra box.
        If OkToPrintValue Then
            sb.Append("<input type=""text"" name=""" & Name & """ value=""" & System.Web.HttpContext.Current.Server.HtmlEncode(Value) & """>")
        End If
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Maps a comparison keyword to a string compare type. "equals" gives EkStringIs and
    ''' "notequals" gives EkStringIsNot. Any other text, including an empty string, falls back to
    ''' EkStringIsLike.
    ''' </summary>
    Private Shared Function pReturnCompareType(ByVal tempval As String) As Jallavik.Cms.Common.EkEnumeration.SearchTypesCompare
        Dim mycomparetype As Jallavik.Cms.Common.EkEnumeration.SearchTypesCompare
        Select Case tempval
            Case "equals"
                mycomparetype = EkEnumeration.SearchTypesCompare.EkStringIs
            Case "notequals"
                mycomparetype = EkEnumeration.SearchTypesCompare.EkStringIsNot
            Case Else
                mycomparetype = EkEnumeration.SearchTypesCompare.EkStringIsLike
        End Select
        Return mycomparetype
    End Function

    ''' <summary>
    ''' "greaterthan" gives More, "lessthan" gives Less, and "lessthanorgreaterthanequals" gives
    ''' Between. Every other value, including an empty one, gives EkNumberEquals.
    ''' </summary>
    Private Shared Function pReturnMinMaxCompareType(ByVal tempval As String) As Jallavik.Cms.Common.EkEnumeration.SearchTypesMinMax
        Dim mycomparetype As Jallavik.Cms.Common.EkEnumeration.SearchTypesMinMax
        Select Case tempval
            Case "greaterthan"
                mycomparetype = EkEnumeration.SearchTypesMinMax.EkNumberIsMore
            Case "lessthan"
                mycomparetype = EkEnumeration.SearchTypesMinMax.EkNumberIsLess
            Case "lessthanorgreaterthanequals"
                mycomparetype = EkEnumeration.SearchTypesMinMax.EkNumberIsBetween
            Case Else 'equals
                mycomparetype = EkEnumeration.SearchTypesMinMax.EkNumberEquals
        End Select
        Return mycomparetype
    End Function

    ''' <summary>
    ''' Returns True when the user agent contains "Windows". Without a valid context the agent stays
    ''' "", InStr returns 0, and the result is False.
    ''' </summary>
    Private Shared Function IsPc()
        Dim sUserAgent As String = ""
        If EkFunctions.IsContextValid Then
            sUserAgent = System.Web.HttpContext.Current.Request.ServerVariables("HTTP_USER_AGENT")

        End If
        Return IIf(InStr(sUserAgent, "Windows") > 0, True, False)
    End Function

    ''' <summary>
    ''' IsMac is the plain negation of IsPc, so any agent without "Windows", and any call made
    ''' without a valid context, counts as Mac.
    ''' </summary>
    Private Shared Function IsMac()
        Return Not IsPc()
    End Function

    ''' <summary>
    ''' Uses the same pattern as IsPc, but tests for "MSIE".
    ''' </summary>
    Private Shared Function IsIE()
        Dim sUserAgent As String = ""
        If EkFunctions.IsContextValid Then
            sUserAgent = System.Web.HttpContext.Current.Request.ServerVariables("HTTP_USER_AGENT")

        End If
        Return IIf(InStr(sUserAgent, "MSIE") > 0, True, False)
    End Function

    ''' <summary>
    ''' Types 2 through 11 inclusive count as enhanced, so 1 and 12 return False. This range matches
    ''' the cases handled in GetEnhancedMetadataObjectTitle.
    ''' </summary>
    Protected Shared Function IsEnhancedMetadataType(ByVal nMetaTagType As Integer) As Boolean
        Return IIf((nMetaTagType >= 2 AndAlso nMetaTagType <= 11), True, False)
    End Function

    ''' <summary>
    ''' Returns -1 for empty or non-numeric text, and "15" gives 15. The result is assigned in the
    ''' Finally block. A conversion error is rethrown with the method name prefixed to its message.
    ''' </summary>
    Protected Shared Function GetMetaIdFromString(ByVal strMetaValue As String) As Long
        Dim nFolderId As Long = -1
        Try
            If (strMetaValue.Length <> 0 AndAlso EkFunctions.IsNumeric(strMetaValue)) Then
                nFolderId = CLng(strMetaValue)
            End If
        Catch ex As Exception
            Throw New Exception("[CustomFields->GetMetaIdFromString] : " & ex.Message)
        Finally
            GetMetaIdFromString = nFolderId
        End Try
    End Function
    ''' <summary>
    ''' Turns a stored metadata value into a readable title according to its type. Type 2 gives a
    ''' collection title, 3 a folder path, 4, 10 and 11 a content title, 5 to 7 library titles found
    ''' from file paths, 8 a menu title and 9 a user's name. An empty value or an unhandled type
    ''' returns "".
    ''' </summary>
    Protected Shared Function GetEnhancedMetadataObjectTitle(ByVal nMetaTypeID As Long, ByVal strMetaValue As String) As String
        Dim strTitle As String = ""
        Dim commonAPIRef As CommonApi
        Dim contentRef As Jallavik.Cms.Content.EkContent
        Dim nId As Long
        Dim jLib As Collection
        Dim strError As String = ""
        Dim libRef As Jallavik.Cms.Library.EkLibrary
        Dim nPathIndex As Integer
        Dim strPath As String = ""
        Try
            If (strMetaValue.Length <> 0) Then
                ' The value is HTML-decoded before any parsing, so stored entity text such as
                ' "&amp;" is compared as "&".
                strMetaValue = System.Web.HttpContext.Current.Server.HtmlDecode(strMetaValue)
                commonAPIRef = New CommonApi()
                contentRef = commonAPIRef.EkContentRef
                Select Case nMetaTypeID
                    Case 2
                        If EkFunctions.IsNumeric(strMetaValue) Then
                            nId = CType(strMetaValue, Long)
                            jLib = contentRef.GetEcmCollectionByID(nId, False, False, strError, False, False, False, "", "")
                            ' A title is taken only when strError is still empty and the
                            ' collection came back with entries.
                            If strError = "" AndAlso jLib.Count > 0 Then
                                strTitle = jLib("CollectionTitle")
                            End If
                        End If
                    Case 3
                        If EkFunctions.IsNumeric(strMetaValue) Then
                            nId = CType(strMetaValue, Long)
                            strTitle = contentRef.GetFolderPath(nId)
                        End If
                    Case 4, 10, 11
                        If Not EkFunctions.IsNumeric(strMetaValue) Then
                            ' For example, "form.aspx?ekfrm=15&mfa=edit" is split on "?ekfrm="
                            ' into "15&mfa=edit" and then cut at "&" to give "15". Replacing
                            ' "&ekfrm=" with "?ekfrm=" first lets both forms split the same way.
                            If (strMetaValue.Contains("?ekfrm=")) Or (strMetaValue.Contains("&ekfrm=")) Then 'This has come with ?ekfrm=15&mfa=edit and needs to be parsed
                                Dim sToBeParsed As String = strMetaValue
                                Dim aTempArray() As String = New String() {"?ekfrm="}
                                sToBeParsed = sToBeParsed.Replace("&ekfrm=", "?ekfrm=")
                                sToBeParsed = sToBeParsed.Split(aTempArray, Nothing)(1) 'ekfrm=15&mfa=edit
                                If sToBeParsed.Contains("&") Then
                                    sToBeParsed = sToBeParsed.Split("&")(0)
                                End If
                                strMetaValue = sToBeParsed
                            End If
                        End If
                        If EkFunctions.IsNumeric(strMetaValue) Then
                            nId = CType(strMetaValue, Long)
                            ' The content title is looked up only under a valid context, and it is
                            ' HTML-decoded before it is returned.
                            If EkFunctions.IsContextValid Then
                                strTitle = System.Web.HttpContext.Current.Server.HtmlDecode(contentRef.GetContentTitle(nId))
                            End If
                        End If
                    Case 5
                        libRef = commonAPIRef.EkLibraryRef
                        ' strTitle is still "" at this point because nothing assigns it before the
                        ' Select, so this branch always runs.
                        If strTitle.Length = 0 Then
                            strPath = "/assets/"
                            ' The query string is stripped first, so "x/assets/ab.pdf?v=2" becomes
                            ' "x/assets/ab.pdf". "/assets/" is tried before "/privateassets/". The
                            ' second marker does not contain the first, because "assets" there
                            ' follows "e", not "/".
                            strMetaValue = System.Text.RegularExpressions.Regex.Replace(strMetaValue, "\?.*", "")
                            nPathIndex = strMetaValue.IndexOf(strPath)
                            If (nPathIndex = -1) Then
                                strPath = "/privateassets/"
                                nPathIndex = strMetaValue.IndexOf(strPath)
                            End If
                            If (0 <= nPathIndex) Then
                                ' The text after the marker is kept: "x/assets/12/ab.pdf" gives
                                ' "12/ab.pdf". A file name that parses as a Guid is looked up by
                                ' path. Any other name is converted to an Int64 content id, so
                                ' "1234.pdf" looks up content 1234 and a non-numeric name throws
                                ' into the outer Catch.
                                strPath = strMetaValue.Substring(nPathIndex + (strPath.Length()))
                                Dim gResult As Guid
                                If Guid.TryParse(IO.Path.GetFileNameWithoutExtension(strPath), gResult) Then
                                    strTitle = libRef.GetLibraryTitleByPathFileName(strPath, 0)
                                Else
                                    strTitle = libRef.GetLibraryTitleByContentID(Convert.ToInt64(IO.Path.GetFileNameWithoutExtension(strPath)), 0)
                                End If
                            End If
                            ' When neither marker is found, the whole query-stripped value is
                            ' passed to the path lookup.
                            If (nPathIndex = -1) Then
                                strTitle = libRef.GetLibraryTitleByPathFileName(strMetaValue, 0)
                            End If
                        End If
                    Case 6
                        libRef = commonAPIRef.EkLibraryRef
                        strTitle = libRef.GetLibraryTitleByPathFileName(strMetaValue, 0)
                    Case 7
                        libRef = commonAPIRef.EkLibraryRef
                        strPath = "/uploadedFiles/"
                        ' Type 7 keeps the marker in the path it looks up, so
                        ' "x/uploadedFiles/a.doc" becomes "/uploadedFiles/a.doc". A value without
                        ' the marker leaves the title "".
                        nPathIndex = strMetaValue.IndexOf(strPath)
                        If (0 <= nPathIndex) Then
                            strPath = strMetaValue.Substring(nPathIndex)
                            strTitle = libRef.GetLibraryTitleByPathFileName(strPath, 0)
                        End If
                    Case 8
                        If EkFunctions.IsNumeric(strMetaValue) Then
                            ' Any failure in the menu lookup is caught here and leaves the title
                            ' "", so it never reaches the outer Catch.
                            Try
                                nId = CType(strMetaValue, Long)
                                jLib = contentRef.GetMenuByID(nId, False, False)
                                If jLib.Count > 0 Then
                                    strTitle = jLib("MenuTitle")
                                End If
                            Catch ex As Exception
                                strTitle = ""
                            End Try
                        End If
                    Case 9
                        If EkFunctions.IsNumeric(strMetaValue) Then
                            Dim userApi As Jallavik.Cms.User.EkUser
                            Try
                                Try
                                    ' Prefers DisplayName and falls back to FirstName when
                                    ' DisplayName is empty. Lookup errors yield "".
                                    userApi = New Jallavik.Cms.User.EkUser(contentRef.RequestInformation)
                                    jLib = userApi.GetActiveUserbyID(System.Convert.ToInt64(strMetaValue))

                                    If jLib.Count > 0 Then

                                        strTitle = jLib("DisplayName")
                                        If strTitle.Length = 0 Then
                                            strTitle = jLib("FirstName")
                                        End If
                                    End If

                                Catch ex As Exception
                                    strTitle = ""
                                End Try

                            Finally

                            End Try
                        End If
                End Select

            End If
            Return strTitle
        Catch ex As Exception
            Throw New Exception("[CustomFields->GetEnhancedMetadataObjectTitle] : " & ex.Message)
        Finally
            ' These references are cleared on both the return path and the rethrow path.
            commonAPIRef = Nothing
            jLib = Nothing
            contentRef = Nothing
            libRef = Nothing
        End Try
    End Function
#End Region

End Class
