#Region "Imports"

Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkFunctions
#End Region

Partial Public Class ApplicationAPI
    Inherits ApiSupport


#Region "Public Methods - ecm Functions "

#End Region

#Region "Public Methods - burrows ecm Functions"


#Region "ecm function signatures"

#Region "content"

    ''' <summary>
    ''' ItemList has the form "[id;excl,excl][id]". For "[10;a,b][11]", splitting on "[" gives "",
    ''' "10;a,b]" and "11]". Any text before the first bracket is dropped, so this gives two items:
    ''' 10 with exclusions a and b, and 11 with none.
    ''' </summary>
    Public Function ecmMetadata(ByVal ItemList As String, ByVal Spare1 As Object) As String

        Dim sPropValue As New System.Text.StringBuilder()
        Dim ItemsArray() As String
        Dim ArgArray() As String
        Dim index As Integer
        Dim result As PageMetadataItemsResult
        Dim itm As PageMetadataItem
        Try
            MyBase.InitEcm()

            Dim dmdRequest As New PageMDRequest
            dmdRequest.PreviewMode = MyBase.CmsPreview

            ' When ItemList is Nothing, nothing is requested and the result is "".
            If ItemList IsNot Nothing Then
                ItemsArray = ItemList.Trim.Split("[")
                If ItemsArray.Length > 1 Then
                    ' The Items array gets one slot fewer than the pieces, because the piece
                    ' before the first "[" is skipped.
                    ReDim dmdRequest.Items(ItemsArray.Length - 2)
                    For index = 1 To ItemsArray.Length - 1
                        dmdRequest.Items(index - 1) = New PageMDRequestItem
                        ArgArray = ItemsArray(index).Trim.Replace("]", "").Split(";")
                        dmdRequest.Items(index - 1).ID = ArgArray(0)
                        If ArgArray.Length > 1 Then
                            dmdRequest.Items(index - 1).ExclusionList = ArgArray(1).Split(",")
                        End If
                    Next
                End If

                result = GetPageMetadata(dmdRequest)
                If result.ErrorMessage <> "" Then
                    Throw New Exception(result.ErrorMessage)
                Else
                    ' The formatted values are joined with no separator.
                    For Each itm In result.Item.Items
                        sPropValue.Append(itm.FormattedValue)
                    Next
                End If
            End If
        Catch ex As Exception
            ' On failure, any partial output is dropped and only the message is returned.
            sPropValue.Length = 0
            sPropValue.Append(ex.Message)
        Finally
            itm = Nothing
            result = Nothing
        End Try
        Return sPropValue.ToString()
    End Function

    ''' <summary>
    ''' Reads the collection's items in the current content language and renders them with the
    ''' display named by DisplayFunction. An unknown name gives "". An empty collection gives "No
    ''' Items", but only for a signed-in user outside site preview.
    ''' </summary>
    Public Function ecmCollection(ByVal Id As Long, ByVal DisplayFunction As String) As String

        Dim BurrowsResult As CollectionItemsResult
        Dim returnString As String = ""
        Try
            MyBase.InitEcm()
            MyBase.FilterByLanguage = MyBase.ContentLanguage()
            BurrowsResult = GetEcmCollectionItems(Id, False, MyBase.CmsPreview)

            ' A reported error is thrown so that the catch returns its message.
            If (BurrowsResult.ErrorMessage.Length > 0) Then
                Throw (New Exception(BurrowsResult.ErrorMessage))
            End If

            If Not (IsNothing(BurrowsResult.Item)) Then
                If (BurrowsResult.Item.Length > 0) Then
                    Select Case DisplayFunction
                        Case "ecmNavigation"
                            returnString = ecmNavigation(BurrowsResult.Item)
                        Case "ecmTeaser"
                            returnString = ecmTeaser(BurrowsResult.Item)
                        Case "ecmTeaserPop"
                            returnString = ecmTeaserPop(BurrowsResult.Item)
                        Case "ecmNavigationPop"
                            returnString = ecmNavigationPop(BurrowsResult.Item)
                        Case "yourCollectionDisplayFunction"
                            returnString = yourCollectionDisplayFunction(BurrowsResult.Item)
                        Case Else
                            returnString = ""
                    End Select
                Else
                    If ((MyBase.UserId > 0) And (MyBase.SitePreview = 0)) Then

                        returnString = "No Items"
                    End If
                End If
            End If

            'Check if User is logged in.
            If ((MyBase.UserId > 0) And (MyBase.SitePreview = 0)) Then
                ' The toolbar wraps even an empty result, so editors still get the collection's
                ' toolbar when no items were shown.
                Dim ToolBarMenu As Object = CreateToolbarObj()
                ToolBarMenu.MenuContent.Append("<!--Jallavik CMS Collection -->")
                ToolBarMenu.MenuContent.Append(returnString & "<!--/Jallavik CMS Collection -->")
                ToolBarMenu.DisplayType.DisplayType = ToolBarMenu.DisplayType.Collection
                ToolBarMenu.ObjectInformation.ObjectId = Id
                ' Object type "2" is the same collection type that ShowRandomSummary sets.
                ToolBarMenu.ObjectInformation.ObjectType = "2"
                ToolBarMenu.ObjectInformation.ObjectLanguage = MyBase.ContentLanguage()
                returnString = ToolBarMenu.Render()
            End If

        Catch ex As Exception
            returnString = ex.Message
        Finally
            BurrowsResult = Nothing

        End Try
        Return (returnString)
    End Function

#End Region

#Region "calendar "

    ''' <summary>
    ''' The month and year come from the ekM and ekY query values when both are present, else from
    ''' the current UTC date. A given UrlString replaces the request's path and query.
    ''' "/cal.aspx?x=1" gives the path "/cal.aspx" and the query "x=1"; with no "?", the query is
    ''' "".
    ''' </summary>
    Public Function ecmEvtCalendar(ByVal ID As Long, Optional ByVal UrlString As String = "") As String
        Dim BasicRequest As CalendarRequest
        Dim BurrowsResult As CalenderDisplayResult
        Dim myReturn As String
        Dim sCurrentPath As String = ""
        Dim sCurrentQuery As String = ""
        Dim sPopupScript As String = ""
        Dim sUrlParts() As String = Nothing
        Try
            MyBase.InitEcm()
            If UrlString <> "" Then
                sUrlParts = UrlString.Split("?")
            End If
            sPopupScript = MyBase.ecmGetPopupScript()
            BasicRequest = New CalendarRequest()
            If (IsContextValid() AndAlso System.Web.HttpContext.Current.Request.QueryString("ekM") <> "" AndAlso System.Web.HttpContext.Current.Request.QueryString("ekY") <> "") Then
                ' A non-numeric ekM or ekY throws, and the catch returns the encoded message.
                BasicRequest.CalendarMonth = CInt(System.Web.HttpContext.Current.Request.QueryString("ekM"))
                BasicRequest.CalendarYear = CInt(System.Web.HttpContext.Current.Request.QueryString("ekY"))
            Else
                BasicRequest.CalendarMonth = DatePart(DateInterval.Month, System.DateTime.UtcNow())
                BasicRequest.CalendarYear = DatePart(DateInterval.Year, System.DateTime.UtcNow())
            End If
            BasicRequest.ImagesPath = MyBase.AppImgPath()
            BasicRequest.AbbrevDayNames = True
            BasicRequest.CalendarID = ID
            BasicRequest.IsWorkspace = False
            If UrlString <> "" Then
                If sUrlParts.Length > 1 Then sCurrentQuery = sUrlParts(1)
            ElseIf IsContextValid() Then
                sCurrentQuery = System.Web.HttpContext.Current.Request.ServerVariables("query_string")
            End If
            BasicRequest.QueryString = sCurrentQuery
            If UrlString <> "" Then
                sCurrentPath = sUrlParts(0)
            ElseIf IsContextValid() Then
                sCurrentPath = System.Web.HttpContext.Current.Request.ServerVariables("URL")
            End If
            BasicRequest.UrlFile = sCurrentPath
            BasicRequest.PreviewMode = MyBase.CmsPreview()
            BasicRequest.ShowEventType = True
            If (IsContextValid() AndAlso System.Web.HttpContext.Current.Request.Form("frm_EventTypeID") <> "") Then
                ' The event type filter comes from the posted frm_EventTypeID field.
                BasicRequest.EventTypeID = CInt(System.Web.HttpContext.Current.Request.Form("frm_EventTypeID"))
            End If

            BurrowsResult = EcmCalendar(BasicRequest)
            If (BurrowsResult.ErrorMessage.Length > 0) Then
                Throw (New Exception(BurrowsResult.ErrorMessage))
            End If
            ' The pop-up script goes first so the calendar's links can call it. It is also
            ' prefixed on failure, unless the failure happened before it was built.
            myReturn = sPopupScript & BurrowsResult.Item.CalendarHtml
        Catch ex As Exception
            myReturn = sPopupScript & System.Web.HttpUtility.HtmlEncode(ex.Message)
        Finally
            BasicRequest = Nothing

        End Try
        Return (myReturn)
    End Function

    ''' <summary>
    ''' Works like ecmEvtCalendar, but takes everything from its parameters instead of the request.
    ''' The month and year are used only when both are above 0, and the event type only when it is
    ''' above 0.
    ''' </summary>
    Public Function ecmWSCalendarEvent(ByVal ID As Long, Optional ByVal EventTypeId As Long = 0, Optional ByVal Month As Integer = 0, Optional ByVal Year As Integer = 0, Optional ByVal URL As String = "", Optional ByVal QueryString As String = "") As String
        Dim BasicRequest As CalendarRequest
        Dim BurrowsResult As CalenderDisplayResult
        Dim myReturn As String
        Dim sCurrentPath As String = ""
        Dim sCurrentQuery As String = ""
        Dim sPopupScript As String = ""

        Try
            MyBase.InitEcm()
            sPopupScript = MyBase.ecmGetPopupScript()
            BasicRequest = New CalendarRequest()
            If (Month > 0 And Year > 0) Then
                BasicRequest.CalendarMonth = Month
                BasicRequest.CalendarYear = Year
            Else
                BasicRequest.CalendarMonth = DatePart(DateInterval.Month, System.DateTime.UtcNow())
                BasicRequest.CalendarYear = DatePart(DateInterval.Year, System.DateTime.UtcNow())
            End If
            BasicRequest.ImagesPath = MyBase.AppImgPath()
            BasicRequest.AbbrevDayNames = True
            BasicRequest.CalendarID = ID
            BasicRequest.IsWorkspace = False
            sCurrentQuery = QueryString
            BasicRequest.QueryString = sCurrentQuery
            sCurrentPath = URL
            BasicRequest.UrlFile = sCurrentPath
            BasicRequest.PreviewMode = MyBase.CmsPreview()
            If EventTypeId > 0 Then
                BasicRequest.EventTypeID = EventTypeId
            End If

            BurrowsResult = EcmCalendar(BasicRequest)
            If (BurrowsResult.ErrorMessage.Length > 0) Then
                Throw (New Exception(BurrowsResult.ErrorMessage))
            End If
            myReturn = sPopupScript & BurrowsResult.Item.CalendarHtml
        Catch ex As Exception
            myReturn = sPopupScript & ex.Message
        Finally
            BasicRequest = Nothing

        End Try
        Return (myReturn)
    End Function
#End Region

#Region "CMS forms"

    ''' <summary>
    ''' Loads the form when none is passed, and hands it back through the ByRef data. It then stores
    ''' a submission, shows the response or report, or shows the form itself. The request's content
    ''' language is switched to the form's language meanwhile and put back in Finally.
    ''' </summary>
    Public Function ecmFormBlock(ByVal request As FormRequestData, Optional ByRef data As FormData = Nothing, Optional ByVal WrapToolbar As Boolean = True) As String

        Dim returnString As String = ""
        Dim ekCM As Jallavik.Cms.Modules.EkModule = Nothing
        Dim SubmittedData As FormSubmittedData = Nothing
        Dim processName As String = ""
        Dim submissionCount As Long = 0
        Dim myCookie As System.Web.HttpCookie
        Dim isDBForm As Boolean = False
        Dim populateFromDb As Boolean = False
        Dim teaser As String = ""
        Dim PostBackData As System.Collections.Specialized.NameValueCollection = Nothing
        Dim maxSubmissions As Integer = 0
        Dim AutoFillData As Boolean = False
        Dim CookieName As String = ""
        Dim UnvalidatedData As String = ""
        ' Kept so that Finally can undo the language switch made when the form is loaded.
        Dim originalLanguage As Integer = MyBase.RequestInformationRef.ContentLanguage

        Try
            MyBase.InitEcm()
            ekCM = MyBase.EkModuleRef


            If data Is Nothing Then
                data = ekCM.GetFormWithValidation(request.Id, request.Language)
            End If

            If Not data Is Nothing Then
                MyBase.RequestInformationRef.ContentLanguage = data.LanguageId
            End If

            PostBackData = request.PostBackData
            Dim FieldList As FormFieldList = request.FieldList
            Dim PreFillFielddata As FormFieldDataItem() = request.PreFillFielddata
            Dim FieldPost As String = request.FieldPost

            ' Without explicit postback data, the current request's posted form is used.
            If ((request.PostBackData Is Nothing) AndAlso (IsContextValid())) Then
                PostBackData = System.Web.HttpContext.Current.Request.Form
            End If

            ' The form is handled unless its end date has passed and EndDateAction is 1. In that
            ' case the result stays "". An empty EndDate is never parsed, because AndAlso stops
            ' first.
            If Not data Is Nothing AndAlso
            Not ((data.EndDate <> "" AndAlso DateTime.Compare(CDate(data.EndDate), DateTime.UtcNow()) < 0) And
            (1 = data.EndDateAction)) Then


                ' check maxsubmissions value
                If data.StoreDataTo.IndexOf(",$") > -1 Then
                    ' A ",$N" suffix on StoreDataTo is the submission limit, so "db,$3" allows 3.
                    ' Without it the limit stays 0, which means unlimited.
                    maxSubmissions = CInt(data.StoreDataTo.Substring(data.StoreDataTo.IndexOf(",$") + 2))
                End If

                ' check autofill value
                AutoFillData = data.Autofill

                ' Check for cookie
                CookieName = request.Id.ToString

                ' The poll revision is added to the cookie name, so form 42 at revision 3 counts
                ' under "42_3", apart from earlier revisions.
                If (Len(data.PollRevision) > 0) Then
                    CookieName &= "_" & data.PollRevision.ToString
                End If

                ' For forms stored to the database with a signed-in user, the count comes from the
                ' server, narrowed by the id of the first ektdesignns_choices element. Otherwise
                ' the count comes from a cookie and autofill is off.
                If ((ekCM.IsEmailOrDb(data.StoreDataTo) = "db" Or ekCM.IsEmailOrDb(data.StoreDataTo) = "both") And MyBase.UserId > 0) Then
                    isDBForm = True

                    Dim ChoiceId As String = ""
                    Dim _Match As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(data.Html, "<ektdesignns_choices[^>]* id=""([^""]+)""")
                    If (_Match.Success) Then
                        ChoiceId = _Match.Groups(1).Value
                    End If

                    submissionCount = ekCM.GetFormSubmissionCountById(request.Id, ChoiceId)

                    ' Autofill stays on only if the user has submitted this form before.
                    AutoFillData = (AutoFillData And (submissionCount > 0))
                Else
                    AutoFillData = False
                    If (IsContextValid()) Then
                        If (Not System.Web.HttpContext.Current.Request.Cookies.Get(CookieName) Is Nothing) Then
                            myCookie = System.Web.HttpContext.Current.Request.Cookies.Item(CookieName)
                            ' The cookie's first value is read as the count. A non-numeric value
                            ' throws, and the catch returns the message.
                            submissionCount = Convert.ToInt32(myCookie.Values.Item(0))
                        End If
                    End If
                End If

                ' Check for user submitting or viewing report
                If (IsContextValid() AndAlso System.Web.HttpContext.Current.Request.QueryString("showreport") IsNot Nothing) _
                        Or PostBackData("showreport") = "true" _
                        Or (data.EndDate <> "" AndAlso DateTime.Compare(CDate(data.EndDate), DateTime.UtcNow()) < 0) And (2 = data.EndDateAction) Then
                    ' Report mode comes from a showreport query key, a posted showreport=true, or
                    ' a past end date with EndDateAction 2.
                    populateFromDb = True
                End If

                ' Report mode alone takes this branch. Otherwise the branch needs the
                ' ApplicationAPI<id> postback field or FieldPost to be non-empty, and PostBackType
                ' not to be 0.
                If (populateFromDb Or ((PostBackData("ApplicationAPI" & request.Id.ToString) <> "") Or (FieldPost <> "")) And request.PostBackType <> 0) Then
                    If (populateFromDb = False) Then
                        ' Data is saved only while below the limit. At the limit the response is
                        ' still shown, but nothing is stored.
                        If ((submissionCount < maxSubmissions) Or (maxSubmissions = 0)) Then
                            ' save data
                            SubmittedData = New FormSubmittedData
                            ' FieldPost takes priority over the posted form fields.
                            If (FieldPost <> "") Then
                                CopyFieldPostToSubmittedData(FieldPost, SubmittedData.DataItems)
                            Else
                                CopyRequestFormToSubmittedData(PostBackData, SubmittedData.DataItems)
                            End If

                            ekCM.SubmitFormFieldData(request.Id, SubmittedData, True, processName, data)

                            ' Update cookie if backwards compatible cookie being used
                            If (isDBForm = False) Then
                                ' Only non-database forms keep this cookie count. An existing
                                ' cookie goes up by one, and a new one starts at 1. The cookie
                                ' expires at the form's end date, or one year from now.
                                If (IsContextValid() AndAlso Not System.Web.HttpContext.Current.Request.Cookies.Get(CookieName) Is Nothing) Then
                                    myCookie = System.Web.HttpContext.Current.Request.Cookies.Item(CookieName)
                                    myCookie.Values("NumberSubmissions") = Convert.ToString(submissionCount + 1)
                                    If data.EndDate.ToString <> "" Then
                                        myCookie.Expires = CDate(data.EndDate.ToString)
                                    Else
                                        myCookie.Expires = DateTime.UtcNow.AddYears(1)
                                    End If
                                    System.Web.HttpContext.Current.Response.Cookies.Add(myCookie)
                                Else
                                    myCookie = New System.Web.HttpCookie(CookieName)
                                    myCookie.Values("NumberSubmissions") = Convert.ToString(1)
                                    If data.EndDate.ToString <> "" Then
                                        myCookie.Expires = CDate(data.EndDate.ToString)
                                    Else
                                        myCookie.Expires = DateTime.UtcNow.AddYears(1)
                                    End If
                                    If (IsContextValid()) Then
                                        System.Web.HttpContext.Current.Response.Cookies.Add(myCookie)
                                    End If
                                End If
                            End If

                        End If
                    End If

                    ' display same form with submitted data
                    teaser = data.Teaser

                    ' With a reporttarget query key, a teaser with the report link opens it in the
                    ' same window instead of a new one.
                    If (IsContextValid() AndAlso System.Web.HttpContext.Current.Request.QueryString("reporttarget") IsNot Nothing) Then
                        If teaser.IndexOf("TellaraReportFormData") > -1 AndAlso teaser.IndexOf("_blank") > -1 Then
                            teaser = teaser.Replace("_blank", "_self")
                        End If
                    End If
                    returnString = DisplayFormResponse(teaser, processName, request.Id, data)
                Else
                    ' Without a submission, the form is shown while below the limit; after that,
                    ' the response teaser is shown instead.
                    If ((submissionCount < maxSubmissions) Or (maxSubmissions = 0)) Then
                        ' display form
                        request.AutoFill = AutoFillData
                        returnString = DisplayFormContentItem(request, data)
                    Else
                        ' display same form with submitted data
                        teaser = data.Teaser

                        If (IsContextValid() AndAlso System.Web.HttpContext.Current.Request.QueryString("reporttarget") IsNot Nothing) Then
                            If teaser.IndexOf("TellaraReportFormData") > -1 AndAlso teaser.IndexOf("_blank") > -1 Then
                                teaser = teaser.Replace("_blank", "_self")
                            End If
                        End If
                        returnString = DisplayFormResponse(teaser, processName, request.Id, data)
                    End If
                End If

                ' Check if User is logged in.

                If (request.IsPoll) Then
                    ' Only polls are wrapped here, and only when WrapToolbar is true. A form is
                    ' given its toolbar in DisplayFormContentItem.
                    If (WrapToolbar = True) Then
                        If (MyBase.UserId > 0 And MyBase.SitePreview = 0) Then
                            Dim _title As String = ""
                            Dim _folderId As Long = 0
                            Dim _type As Integer = 2
                            Dim _languageId As Integer = MyBase.RequestInformationRef.DefaultContentLanguage
                            _title = data.Title
                            _folderId = data.FolderId
                            _languageId = data.LanguageId
                            _type = data.Type()

                            Dim ToolBarMenu As Object = CreateToolbarObj()

                            ToolBarMenu.MenuContent.Append("<!--Jallavik CMS Content Block-->")
                            ToolBarMenu.MenuContent.Append(returnString)
                            ToolBarMenu.MenuContent.Append("<!--/Jallavik CMS Content Block-->")

                            ToolBarMenu.ObjectInformation.ObjectTitle = _title
                            ToolBarMenu.ObjectInformation.FolderId = _folderId
                            ToolBarMenu.ObjectInformation.ObjectType = _type
                            ToolBarMenu.ObjectInformation.ObjectId = request.Id

                            If (request.IsPoll) Then
                                ToolBarMenu.SetMenuGuid = "CustomGuid" & Convert.ToString(request.Id)
                            End If
                            ' The assignment after this chain sets _languageId in every case, so
                            ' that is the language the toolbar keeps.
                            If (_languageId = Convert.ToInt32(MyBase.GetCookieValue("SiteLanguage"))) Then
                                ToolBarMenu.ObjectInformation.ObjectLanguage = _languageId
                            ElseIf (Convert.ToString(_languageId) <> "") Then
                                ToolBarMenu.ObjectInformation.ObjectLanguage = _languageId
                            ElseIf (MyBase.EnableMultilingual = 0) Then
                                ToolBarMenu.ObjectInformation.ObjectLanguage = MyBase.DefaultContentLanguage
                            End If

                            ToolBarMenu.ObjectInformation.ObjectLanguage = _languageId

                            If (request.IsPoll) Then
                                ToolBarMenu.DisplayType.DisplayType = ToolBarMenu.DisplayType.Poll
                            Else
                                ToolBarMenu.DisplayType.DisplayType = ToolBarMenu.DisplayType.Form
                            End If
                            returnString = ToolBarMenu.Render()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            returnString = ex.Message
        Finally
            ' Restores the content language that the form's language replaced, on success and on
            ' failure alike.
            If (originalLanguage <> MyBase.RequestInformationRef.ContentLanguage) Then
                MyBase.RequestInformationRef.ContentLanguage = originalLanguage
            End If
        End Try
        Return (returnString)
    End Function

    ''' <summary>
    ''' Prefills the form HTML if asked, highlights search terms, wraps it in the form scripts, and
    ''' appends the validation script. Editors get the form or poll toolbar around it. If data is
    ''' Nothing, reading its Validation throws and the catch returns the message.
    ''' </summary>
    Public Function DisplayFormContentItem(ByVal request As FormRequestData, ByRef data As FormData) As String
        Dim returnString As String
        Dim ekCM As Jallavik.Cms.Modules.EkModule

        Dim FieldList As FormFieldList = Nothing
        Dim PreFillFielddata As FormFieldDataItem() = Nothing
        Dim FieldPost As String
        Dim AutoFillData As Boolean = False
        Dim html As String
        Dim htmlString As System.Text.StringBuilder
        Dim ToolBarMenu As Object
        Try

            ekCM = MyBase.EkModuleRef
            htmlString = New System.Text.StringBuilder

            FieldList = request.FieldList
            PreFillFielddata = request.PreFillFielddata
            FieldPost = request.FieldPost
            AutoFillData = request.AutoFill

            If data Is Nothing Then
            Else
                ' check autofill value
                If AutoFillData Or Not IsNothing(PreFillFielddata) Or Not IsNothing(FieldList) Then
                    Dim formsValue As String
                    ' Autofill without explicit prefill data takes the user's last submission from
                    ' the server. Otherwise a single submission is built, dated now, with user 0
                    ' and id -1, holding the given items.
                    If (AutoFillData And IsNothing(PreFillFielddata)) Then
                        formsValue = ekCM.GetLastSubmittedFormDataXml(request.Id, FieldList)
                    Else
                        Dim lastDataSet(0) As FormSubmittedData
                        lastDataSet(0) = New FormSubmittedData
                        With lastDataSet(0)
                            .DateSubmitted = DateTime.UtcNow
                            If Not IsNothing(PreFillFielddata) Then
                                .DataItems = PreFillFielddata
                            Else
                                ' ReDim to -1 leaves an empty item array, so only the field list
                                ' shapes the serialized data.
                                ReDim .DataItems(-1)
                            End If
                            .UserId = 0
                            .FormDataID = -1
                        End With
                        formsValue = ekCM.SerializeFormData(data, lastDataSet, FieldList)
                    End If

                    ' The third argument is True exactly when a field list was given.
                    html = PrefillFormWithFieldData(data.Html, formsValue, Not IsNothing(FieldList))
                    html = ProcessFormHtmlForOutput(html)
                Else
                    html = ProcessFormHtmlForOutput(data.Html)
                End If

                htmlString.Length = 0
                htmlString.Append(BuildPreScriptForForm(request, data))
                ' Search terms are highlighted after prefilling, so highlights stay out of the
                ' field values being inserted.
                htmlString.Append(FindHighlight(html, request.SearchHighlightParam))
                htmlString.Append(BuildPostScriptForForm(request))
            End If

            htmlString.Append(BuildValidationScriptForForm(data.Validation))

            If ((MyBase.UserId > 0) And (MyBase.SitePreview = 0)) Then
                ToolBarMenu = CreateToolbarObj()
                ToolBarMenu.MenuContent.Append("<!--Jallavik CMS Content Block-->")
                ToolBarMenu.MenuContent.Append(htmlString.ToString)
                ToolBarMenu.MenuContent.Append("<!--/Jallavik CMS Content Block-->")

                ToolBarMenu.ObjectInformation.ObjectTitle = data.Title
                ToolBarMenu.ObjectInformation.FolderId = data.FolderId
                ToolBarMenu.ObjectInformation.ObjectType = data.Type()
                ToolBarMenu.ObjectInformation.ObjectId = request.Id
                ToolBarMenu.ObjectInformation.ObjectStatus = data.Status

                If (request.IsPoll) Then
                    ToolBarMenu.SetMenuGuid = "CustomGuid" & Convert.ToString(request.Id)
                End If
                ' If none of these cases holds, the form data counts as unreadable and the catch
                ' returns the error text. The assignment after the chain sets data.LanguageId in
                ' every other case.
                If (data.LanguageId = Convert.ToInt32(MyBase.GetCookieValue("SiteLanguage"))) Then
                    ToolBarMenu.ObjectInformation.ObjectLanguage = data.LanguageId

                ElseIf (Convert.ToString(data.LanguageId) <> "") Then
                    ToolBarMenu.ObjectInformation.ObjectLanguage = data.LanguageId
                ElseIf (MyBase.EnableMultilingual = 0) Then
                    ToolBarMenu.ObjectInformation.ObjectLanguage = MyBase.DefaultContentLanguage
                Else
                    Throw New Exception("Error: while reading the form data")
                End If

                ToolBarMenu.ObjectInformation.ObjectLanguage = data.LanguageId

                If (request.IsPoll) Then
                    ToolBarMenu.DisplayType.DisplayType = ToolBarMenu.DisplayType.Poll
                Else
                    ToolBarMenu.DisplayType.DisplayType = ToolBarMenu.DisplayType.Form
                End If
                returnString = ToolBarMenu.Render()
            Else
                returnString = htmlString.ToString
            End If

        Catch ex As Exception
            returnString = ex.Message
        Finally
            ' The content language is reset to the original id on every exit.
            MyBase.ContentLanguage = MyBase.OriginalLanguageId()
        End Try
        Return (returnString)
    End Function
#End Region

#End Region

#End Region

End Class
