Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkEnumeration
Imports Microsoft.Practices.Unity
Imports Xunit

''' <summary>
''' ApplicationAPI renders what it is handed: a form from its data and a menu from its items. The
''' API object reads its request from ObjectFactory's container (041's EkSite as the site, as in
''' the site's Web.config); no configuration file is read, so no database is reached.
''' </summary>
Public Class ApplicationApiTests

    ''' <summary>
    ''' Same mapping as the helper in the other test project, so ApplicationAPI takes its request
    ''' from EkSite.
    ''' </summary>
    Private Shared Function NewApi() As ApplicationAPI
        ObjectFactory.Container.UnityContainer.RegisterType(Of Jallavik.Cms.Settings.ISite, Jallavik.Cms.Site.EkSite)()
        Return New ApplicationAPI()
    End Function

    ''' <summary>
    ''' The input's ekv attribute carries rule 7's id, and rule 7 has bounds 1 to 120. Rule 8's
    ''' bounds are blank, one of them a single space.
    ''' </summary>
    Private Shared Function Survey() As FormData
        Return New FormData With {.Id = 42, .Title = "Survey", .LanguageId = 1033, .StoreDataTo = "mail", .Teaser = "<p>Thank you.</p>",
            .Html = "<p contenteditable=""true"">Your age <input name=""age"" ekv=""7"" title=""age"" /></p>",
            .Validation = {New FormValidationData With {.Id = 7, .Type = "2", .MinVal = "1", .MaxVal = "120", .JsCall = "isNumber(e.value)", .Message = "Out of range"},
                           New FormValidationData With {.Id = 8, .Type = "9", .MinVal = "", .MaxVal = " ", .JsCall = "isName(e.value)", .Message = "Too long"}}}
    End Function

    ''' <summary>
    ''' Arguments come in pairs, key first. Each value is added under its key as a string, so a
    ''' repeated key throws.
    ''' </summary>
    Private Shared Function Entry(ParamArray keysAndValues As Object()) As Collection
        Dim item As New Collection
        For i As Integer = 0 To keysAndValues.Length - 1 Step 2
            item.Add(keysAndValues(i + 1), CStr(keysAndValues(i)))
        Next
        Return item
    End Function

    <Fact>
    Public Sub AFormIsRenderedFromItsDataWithItsPostbackFieldsAndItsValidation()
        Dim api As ApplicationAPI = NewApi()
        Dim request As New FormRequestData With {.Id = 42, .TagRequired = True}
        ' The highlight entry names the term to mark and the search type.
        request.SearchHighlightParam = Entry("terms", "age", "SearchType", "andwords")

        Dim html As String = api.DisplayFormContentItem(request, Survey())

        ' The form's id and name are myform followed by the form id, and submitting it runs
        ' EkFmValidate.
        Assert.StartsWith("<form id=""myform42"" name=""myform42"" action=""#""  onsubmit=""return EkFmValidate(this);"" method=""post"">", html)
        Assert.Contains("<input type=""hidden"" id=""ApplicationAPI42"" name=""ApplicationAPI42"" value=""postback"" />", html)
        Assert.Contains("<input type=""hidden"" name=""TellaraFormTitle"" value=""Survey"" />", html)
        ' The editing surface's attributes go; the search term is marked in the text, not in the field's attributes.
        Assert.Contains("<p >Your <span class=""searchHighlight"">age</span> <input name=""age"" ekv=""7"" title=""age"" /></p></form>", html)
        ' A range rule with bounds checks them; one with blank bounds runs its own function.
        Assert.Contains("var ekv_min7='1';var ekv_max7='120';var ekv_js7='isRange(e.value,ekv_min7,ekv_max7)';", html)
        Assert.Contains("var ekv_err7='Out of range';", html)
        Assert.Contains("var ekv_js8='isName(e.value)';", html)
        Assert.Contains("java/validation.js", html)
    End Sub

    <Fact>
    Public Sub AValidationMessageWithAnApostropheStaysOneScriptString()
        Dim form As FormData = Survey()
        form.Validation(0).Message = "Enter an age we'd believe"

        Dim html As String = NewApi().DisplayFormContentItem(New FormRequestData With {.Id = 42, .TagRequired = True}, form)

        Assert.Contains("var ekv_err7='Enter an age we\u0027d believe';", html)
    End Sub

    <Fact>
    Public Sub AFormBlockShowsTheFormUntilItsEndDateThenNothingOrItsResponse()
        Dim api As ApplicationAPI = NewApi()
        ' The lambda makes a fresh request with empty postback data for each call.
        Dim request = Function() New FormRequestData With {.Id = 42, .PostBackData = New Specialized.NameValueCollection()}

        Dim open As String = api.ecmFormBlock(request(), Survey(), False)
        Assert.Contains("<input type=""hidden"" id=""ApplicationAPI42"" name=""ApplicationAPI42"" value=""postback"" />", open)
        ' While the form is open, the block holds the hidden postback field but no form element.
        Assert.DoesNotContain("<form", open)

        Dim ended As FormData = Survey()
        ' An end date one day in the past, in sortable format, closes the form, and EndDateAction
        ' decides what is shown: 1 gives an empty string, 2 gives the form's teaser.
        ended.EndDate = DateTime.UtcNow.AddDays(-1).ToString("s")
        ended.EndDateAction = 1
        Assert.Equal("", api.ecmFormBlock(request(), ended, False))
        ended.EndDateAction = 2
        Assert.Equal("<p>Thank you.</p>", api.ecmFormBlock(request(), ended, False))
    End Sub

    <Fact>
    Public Sub AMenuIsWrittenAsScriptFromItsItems()
        Dim api As ApplicationAPI = NewApi()
        api.SitePath = "/site/"
        ' The submenu is a menu entry of type 4 that also holds its own items, added after its
        ' fields.
        Dim submenu As Collection = Entry("ItemType", 4, "MenuID", 9, "MenuParentID", 5, "MenuName", "Products", "MenuImage", "", "ImageOverride", False)
        submenu.Add(Entry("ItemType", 5, "MenuID", 9, "ItemLink", "www.example.com", "ItemTarget", CMSOpenInTypes.TOP, "ImageOverride", False, "ItemTitle", "Partner's site", "ItemImage", ""))
        Dim menu As New Collection From {
            Entry("ItemType", 1, "MenuID", 5, "QuickLink", "about.aspx?id=3", "ItemTarget", CMSOpenInTypes.NEW_WINDOW, "ImageOverride", False, "ItemTitle", "", "ContentTitle", "About us", "ItemImage", "icons/about.gif"),
            submenu,
            Entry("ItemType", 2, "MenuID", 5, "LibItemFileName", "/uploads/Price list.PDF", "ItemTarget", CMSOpenInTypes.PARENT, "ImageOverride", False, "ItemTitle", "", "LibItemTitle", "Prices.gif", "ItemImage", ""),
            Entry("ItemType", 6, "MenuID", 5),
            Entry("MenuID", 5)}

        Dim menus As String = "", items As String = ""
        ' Both strings are filled by reference: menus gets one declaration for each submenu, and
        ' items one line for each entry.
        api.p_ecmAddMenu(menu, 5, menus, items)

        Assert.Equal("window.Menu9 = new Menu(""Products"");", menus.Trim())
        Assert.Equal({"Menu5.addMenuItem(""\u003cimg align=\u0027absmiddle\u0027 src=\u0027/site/icons/about.gif\u0027 /\u003eAbout us"",""window.open(\u0027/site/about.aspx?id=3\u0027);"");",
                      "Menu9.addMenuItem(""Partner\u0027s site"",""window.top.location=\u0027http://www.example.com\u0027;"");",
                      "Menu5.addMenuItem(Menu9);",
                      "Menu5.addMenuItem(""Prices"",""window.parent.location=\u0027/site/uploads/Price list.PDF\u0027;"");"},
                     items.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries))
    End Sub

    ''' <summary>An API whose menu titles and links are already loaded, as after ecmDHTML_GenerateMenu.</summary>
    Private Class LoadedMenuApi
        Inherits ApplicationAPI
        ''' <summary>
        ''' Fills the inherited title and link collections under the menu id, as generating the menu
        ''' would, so a drop menu can be rendered without a database.
        ''' </summary>
        Public Sub New(ByVal id As String, ByVal title As String, ByVal link As String)
            ecmCMenuTitle = New Collection
            ecmCMenuTitle.Add(title, id)
            ecmcMenuLinks = New Collection
            ecmcMenuLinks.Add(link, id)
        End Sub
    End Class

    <Fact>
    Public Sub ADropMenuWithALinkKeepsItsLinkAndOpensItsMenuOnHover()
        ' Registered here directly because this API is built through LoadedMenuApi, not NewApi.
        ObjectFactory.Container.UnityContainer.RegisterType(Of Jallavik.Cms.Settings.ISite, Jallavik.Cms.Site.EkSite)()

        Dim html As String = New LoadedMenuApi("5", "Products", "/products.aspx").ecmWSDHTML_DropMenu("5", "5", "")

        ' The link loaded for id 5 becomes the href, and hovering calls window.showMenu.
        Assert.StartsWith("<a href=""/products.aspx"" onMouseOver=""window.showMenu(", html)
        ' The loaded title becomes the anchor text after the script returns true.
        Assert.EndsWith(");return true;"">Products</a>", html)
    End Sub

End Class
