' Turns CMS content into HTML and client script for page templates: an RSS summary built from the
' current HTTP request and caller options, XSLT-transformed content and collection items, and a
' dropdown menu system. The two menu methods work as a pair. ecmDHTML_GenerateNextGenMenu emits
' script that defines window.Menu<id> objects and a ShowMenuEX helper, and
' ecmDHTML_DropNextGenMenu emits links whose mouseover calls ShowMenuEX, so the generator's output
' must be on the same page. Content comes through EkContentRef, and preview behaviour follows the
' base class CmsPreview flag.
#If Not bClassicCompile Then
Option Explicit On

Imports System.Collections.ObjectModel
Imports System.Web
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Content.EkContent
#End If

Partial Public Class ApplicationAPI
    Inherits ApiSupport

#If Not bClassicCompile Then

#Region "8.5 Add Support functions"

#End Region

#Region " ecm Methods "

    ''' <summary>
    ''' Fills an RssRequest and returns whatever GetRssSummary produces for it. OrderBy is
    ''' "field[,direction]": "DateModified,asc" gives LastEditDate ascending, while "author,desc"
    ''' keeps Title and Descending, because an unmatched token leaves the earlier value in place.
    ''' </summary>
    Public Function ecmRssSummary(ByVal Folder As Object, ByVal Recursive As Boolean, ByVal OrderBy As String, ByVal MaxNumber As Integer, Optional ByVal SummaryType As String = "alltypes") As String
        Dim sUrl, sServerName
        sUrl = Nothing
        sServerName = Nothing

        ' Server variables are read only when a request context exists; outside a request, Url and
        ' ServerName stay Nothing.
        If EkFunctions.IsContextValid Then
            sUrl = HttpContext.Current.Request.ServerVariables("URL")
            sServerName = HttpContext.Current.Request.ServerVariables("SERVER_NAME")
        End If

        Dim objContentApi As Jallavik.Cms.Content.EkContent = Me.EkContentRef
        Dim rssRequest As Jallavik.Cms.Common.RssRequest = New Jallavik.Cms.Common.RssRequest()

        rssRequest.Folder = CStr(Folder)
        rssRequest.Recursive = Recursive
        rssRequest.MaxNumber = MaxNumber
        rssRequest.ObjectType = Jallavik.Cms.Common.EkEnumeration.TeasersObjects.Content
        rssRequest.PreviewMode = False
        rssRequest.Url = sUrl
        rssRequest.ServerName = sServerName
        ' The query string is copied only when there is a request and it is non-empty; otherwise
        ' UrlParameters is set to an empty string rather than left unset.
        If (EkFunctions.IsContextValid AndAlso Not System.Web.HttpContext.Current.Request.ServerVariables("QUERY_STRING") = "") Then
            rssRequest.UrlParameters = System.Web.HttpContext.Current.Request.ServerVariables("QUERY_STRING")
        Else
            rssRequest.UrlParameters = ""
        End If
        ' These defaults are set before parsing, so a missing or unrecognised OrderBy token falls
        ' back to Title, Descending.
        rssRequest.OrderBy = Jallavik.Cms.Common.EkEnumeration.TeasersOrderBy.Title
        rssRequest.OrderByDirection = Jallavik.Cms.Common.EkEnumeration.OrderByDirection.Descending

        ' Split returns at least one element for any non-null string, even "", so the field token
        ' is always examined. Tokens are lower-cased but not trimmed: in "title, asc" the second
        ' token is " asc", so the direction stays Descending.
        Dim aTestStr() As String = OrderBy.Split(",")
        If aTestStr.Length > 0 Then
            Select Case aTestStr(0).ToLower()
                Case "title"
                    rssRequest.OrderBy = Jallavik.Cms.Common.EkEnumeration.TeasersOrderBy.Title
                Case "datecreated"
                    rssRequest.OrderBy = Jallavik.Cms.Common.EkEnumeration.TeasersOrderBy.DateCreated
                Case "datemodified"
                    rssRequest.OrderBy = Jallavik.Cms.Common.EkEnumeration.TeasersOrderBy.LastEditDate
                Case "authorfname"
                    rssRequest.OrderBy = Jallavik.Cms.Common.EkEnumeration.TeasersOrderBy.Author
                Case "authorlname"
                    rssRequest.OrderBy = Jallavik.Cms.Common.EkEnumeration.TeasersOrderBy.AuthorLastName
            End Select
            If aTestStr.Length > 1 Then
                ' Only "asc", "1" or "ascending" switch to Ascending; any other direction keeps
                ' Descending.
                Select Case aTestStr(1).ToLower()
                    Case "asc"
                        rssRequest.OrderByDirection = Jallavik.Cms.Common.EkEnumeration.OrderByDirection.Ascending
                    Case "1"
                        rssRequest.OrderByDirection = Jallavik.Cms.Common.EkEnumeration.OrderByDirection.Ascending
                    Case "ascending"
                        rssRequest.OrderByDirection = Jallavik.Cms.Common.EkEnumeration.OrderByDirection.Ascending
                End Select
            End If
        End If

        ' SummaryType is compared case-insensitively. The default "alltypes" maps to All, and any
        ' unlisted value, including "content", falls through to Content.
        If (SummaryType.ToLower = "alltypes") Then
            rssRequest.ContentType = Jallavik.Cms.Common.EkEnumeration.CMSContentType.All
        ElseIf (SummaryType.ToLower = "archived_content") Then
            rssRequest.ContentType = Jallavik.Cms.Common.EkEnumeration.CMSContentType.ArchivedContent
        ElseIf (SummaryType.ToLower = "archived_forms") Then
            rssRequest.ContentType = Jallavik.Cms.Common.EkEnumeration.CMSContentType.ArchivedForms
        ElseIf (SummaryType.ToLower = "forms") Then
            rssRequest.ContentType = Jallavik.Cms.Common.EkEnumeration.CMSContentType.Forms
        ElseIf (SummaryType.ToLower = "assets") Then
            rssRequest.ContentType = Jallavik.Cms.Common.EkEnumeration.CMSContentType.Assets
        ElseIf (SummaryType.ToLower = "libraryitem") Then
            rssRequest.ContentType = Jallavik.Cms.Common.EkEnumeration.CMSContentType.LibraryItem
        ElseIf (SummaryType.ToLower = "multimedia") Then
            rssRequest.ContentType = Jallavik.Cms.Common.EkEnumeration.CMSContentType.Multimedia
        ElseIf (SummaryType.ToLower = "nonlibrarycontent") Then
            rssRequest.ContentType = Jallavik.Cms.Common.EkEnumeration.CMSContentType.NonLibraryContent
        ElseIf (SummaryType.ToLowerInvariant() = "imagecontent") Then
            rssRequest.ContentType = Jallavik.Cms.Common.EkEnumeration.CMSContentType.ImageContent
        Else
            rssRequest.ContentType = Jallavik.Cms.Common.EkEnumeration.CMSContentType.Content
        End If
        Return objContentApi.GetRssSummary(rssRequest)
    End Function

	''' <summary>
	''' Loads the content block with ShowContentv2_0, honouring preview mode, and runs its Html
	''' through TransformXSLT with the given Xslt. Any exception, including a transform failure, is
	''' returned as its message text instead of being thrown, so callers get either markup or an
	''' error string in the same return value.
	''' </summary>
	Public Function ecmMetaEx(ByVal id, ByVal Xslt) As String
		Dim foundit As String
		Dim returnvalue As String = ""
		Dim hash As ShowContentBlock
		Try
			Dim contentApi As Jallavik.Cms.Content.EkContent = Me.EkContentRef
			' A blank id is replaced with 0 before the lookup.
			If id = "" Then
				id = 0
			End If
			hash = contentApi.ShowContentv2_0(id, MyBase.CmsPreview, False)
			If Len(returnvalue) Then
				Throw New Exception(returnvalue)
			End If

			foundit = TransformXSLT(hash.Html, Xslt)

		Catch ex As Exception
			foundit = ex.Message
			hash = Nothing
		End Try
		Return foundit
	End Function

    ''' <summary>
    ''' Fetches the collection's items, transforms each item's Html with xslt, and follows it with a
    ''' paragraph holding a bold link to the item's Links, using myString as the link text. For two
    ''' items the result is transform1&lt;p&gt;&lt;a
    ''' href="link1"&gt;&lt;strong&gt;myString&lt;/strong&gt;&lt;/a&gt;&lt;/p&gt;&lt;br&gt;transform2…,
    ''' which is then passed with id to showCollectionsContent. Exceptions come back as message
    ''' text.
    ''' </summary>
    Public Function ecmCollectionXSLT(ByVal id, ByVal xslt, ByVal myString) As String
        Dim ordered_list_html As String = ""
        Dim errMsg As String = ""
        Dim index As Integer
        Dim contentAPI As Jallavik.Cms.Content.EkContent
        Dim itemList() As CollectionItem

        Try
            contentAPI = Me.EkContentRef

            ' Preview requests read staged items; all other requests read published ones.
            If MyBase.CmsPreview Then
                itemList = contentAPI.GetEcmCollectionItems(id, True, MyBase.CmsPreview, Jallavik.Cms.Content.EkContent.ContentResultType.Staged)
            Else
                itemList = contentAPI.GetEcmCollectionItems(id, True, MyBase.CmsPreview, Jallavik.Cms.Content.EkContent.ContentResultType.Published)
            End If

            If errMsg <> "" Then
                Throw New Exception(errMsg)
            End If

            ' An empty collection returns "" without calling showCollectionsContent.
            If itemList.Length > 0 Then
                ordered_list_html = ""
                For index = 0 To itemList.Length - 1
                    ordered_list_html = ordered_list_html + MyBase.TransformXSLT(itemList(index).Html, xslt)
                    ordered_list_html = ordered_list_html & "<p>"

                    ordered_list_html = ordered_list_html & "<a href=" & Chr(34)
                    ordered_list_html = ordered_list_html & itemList(index).Links

                    ordered_list_html = ordered_list_html & Chr(34) & "><strong>" & myString & "</strong></a></p><br>"
                Next
                ordered_list_html = showCollectionsContent(ordered_list_html, id)
            End If
        Catch ex As Exception
            ordered_list_html = ex.Message
        Finally
            itemList = Nothing
            contentAPI = Nothing
        End Try
        Return ordered_list_html
    End Function

    ''' <summary>
    ''' Takes a comma-separated list of menu ids and returns script that defines a menu object for
    ''' each id. Menu definitions collect in tempstr and addMenuItem calls in tempstr2, so every
    ''' menu object is created before any item is added to one. LoadMenus and LoadCall are handed to
    ''' p_ecmAddMenu, and whatever they hold afterwards is appended.
    ''' </summary>
    Public Function ecmDHTML_GenerateNextGenMenu(ByVal IDs) As String
        Dim LoadMenus As String, LoadCall As String
        Dim tempstr As String = ""
        Dim tempstr2 As String = ""
        Dim AddBackMenu As String = ""
        Dim ReturnLoadCalls As String = ""
        Dim oError As String = ""
        Dim myint, myid

        Dim menulist As Collection, MenuLists As Collection
        Dim filterPathActual As String

        ' IDs becomes an array. The loop stops at the first empty entry, so "5,,7" processes only
        ' 5, and a trailing comma ends the loop. Entries are trimmed only after the emptiness
        ' check, so " " is not treated as empty.
        IDs = Split(IDs, ",")

        For myint = LBound(IDs) To UBound(IDs)

            If IDs(myint) = "" Then
                Exit For
            End If

            ' Both strings are reset for each id so that an id without a menu does not re-append
            ' the previous id's script.
            LoadCall = ""
            LoadMenus = ""
            myid = Trim(IDs(myint))
            Dim cContentAPI As Jallavik.Cms.Content.EkContent = Me.EkContentRef

            menulist = cContentAPI.GetNextGenMenuColByID(myid, MyBase.CmsPreview)

            'process error
            If oError <> "" Then
                LoadMenus = "window.Menu" & myid & " = new Menu(""Error"");"
                LoadCall = "Menu" & myid & ".addMenuItem(""" & oError & """,""location=''"");" & Chr(13) & Chr(10)
            ElseIf menulist.Count > 0 Then
                p_ecmAddMenu(menulist, myid, LoadMenus, LoadCall)
            ElseIf ((MyBase.UserId > 0) And (MyBase.RequestInformationRef.PreviewMode = False)) Then

                '* Handle Add New Menu
                MenuLists = cContentAPI.GetMenusForAncestor(myid, -1)
                ' Reached when the menu has no items and a logged-in user is not in preview mode.
                ' The first menu returned for the ancestor supplies the folder, ancestor and
                ' language for an "Add Menu" item, which opens the workarea page in a popup of
                ' WindowWidth by WindowHeight.
                If (MenuLists.Count > 0) Then
                    Dim oMenu As Collection = MenuLists.Item(1)
                    Dim menuFolderID As Object = oMenu("MenuFolderID")
                    Dim menuAncestorID As Object = oMenu("MenuAncestorID")
                    Dim menuLang As Object = oMenu("MenuLang")

                    LoadMenus = "window.Menu" & myid & " = new Menu(""M" & myid & """);"

                    filterPathActual = MyBase.AppPath & "workarea.aspx?TreeVisible=module&page=collections.aspx&action=AddTransMenu&nid=" & myid & "&folderid=" & menuFolderID & "&LangType=" & MyBase.ContentLanguage & "&ancestorid=" & menuAncestorID & "&parentid=" & myid & "&backlang=" & menuLang
                    Dim command As String
                    command = "EkTbWebMenuPopUpWindow('" & filterPathActual & "', 'Admin400'," & MyBase.WindowWidth & ", " & MyBase.WindowHeight & ", 1, 1);"
                    LoadCall = LoadCall & "Menu" & myid & ".addMenuItem(""<img align='absmiddle' src='" & MyBase.AppImgPath & "menu_icon_add.gif'> Add Menu"",""" & command & """);" & Chr(13) & Chr(10)
                End If
            End If

            ' AddBackMenu holds the last id that produced a definition. For "3,4" where only 3 has
            ' a menu, it ends as "3".
            If LoadMenus <> "" Then
                AddBackMenu = myid
            End If
            tempstr = tempstr & LoadMenus
            tempstr2 = tempstr2 & LoadCall
        Next

        ' Supporting scripts and menu definitions are emitted only when at least one menu was
        ' defined; otherwise the output holds just the ShowMenuEX helper.
        If Trim(AddBackMenu) <> "" Then
            ' need to add the supporting javascript files
            ReturnLoadCalls = ReturnLoadCalls & "<script language=""JavaScript"" type=""text/javascript"" src=""" & MyBase.AppPath & "java/webtoolbar.js""></script>" & Chr(13) & Chr(10)

            ReturnLoadCalls = ReturnLoadCalls & MyBase.ecmGetPopupScript()

            ReturnLoadCalls = ReturnLoadCalls & "<script type=""text/javascript"" language=""JavaScript"" src=""" & MyBase.AppPath & "java/ek_menu.js""></script>" & Chr(13) & Chr(10)
            ReturnLoadCalls = ReturnLoadCalls & "<script type=""text/javascript"" language=""javascript"">" & Chr(13) & Chr(10)
            ReturnLoadCalls = ReturnLoadCalls & tempstr & Chr(13) & Chr(10) & tempstr2

            ' writeMenus is called once, on the last defined menu, and is guarded by a typeof
            ' check so that a missing object does not raise a script error.
            ReturnLoadCalls = ReturnLoadCalls & "if (typeof Menu" & AddBackMenu & " != ""undefined"") {" & Chr(13) & Chr(10)

            ReturnLoadCalls = ReturnLoadCalls & "Menu" & AddBackMenu & ".writeMenus(); }" & Chr(13) & Chr(10)
            ReturnLoadCalls = ReturnLoadCalls & "</script>"

        End If

        ' ShowMenuEX is always emitted. It shows window.Menu<id> only when that name evaluates to
        ' an object, so a hover over an id with no menu does nothing.
        ReturnLoadCalls = ReturnLoadCalls & "<script type=""text/javascript"" language=""javascript"">" & Chr(13) & Chr(10)


        ReturnLoadCalls = ReturnLoadCalls & "function ShowMenuEX(id) { " & Chr(13) & Chr(10)
        ReturnLoadCalls = ReturnLoadCalls & vbTab + vbTab + "if((typeof eval('window.Menu'+id)).toLowerCase() == ""object"") {" & Chr(13) & Chr(10)
        ReturnLoadCalls = ReturnLoadCalls & vbTab + vbTab + vbTab + "window.showMenu(eval('window.Menu'+id));" & Chr(13) & Chr(10)
        ReturnLoadCalls = ReturnLoadCalls & vbTab + vbTab + "}" + Chr(13) & Chr(10)
        ReturnLoadCalls = ReturnLoadCalls & "}" & Chr(13) & Chr(10)

        ReturnLoadCalls = ReturnLoadCalls & "</script>"

        Return (ReturnLoadCalls)

    End Function

    ''' <summary>
    ''' Returns a link whose href does nothing and whose mouseover calls ShowMenuEX(id). id and
    ''' Title are inserted as given, and a menu appears only if id matches one passed to
    ''' ecmDHTML_GenerateNextGenMenu on the same page.
    ''' </summary>
    Public Function ecmDHTML_DropNextGenMenu(ByVal id, ByVal Title) As String
        Return ("<a href=""Javascript://"" onMouseOver=""ShowMenuEX(" & id & ");"">" & Title & "</a>")
    End Function

#End Region

#End If

End Class
