' Generates the JavaScript that builds nested client-side menus from a collection of menu entries.
' p_ecmAddMenu walks each entry and branches on its ItemType. Link entries (content, external and
' library items) append an addMenuItem call to itemCreation. Submenu entries prepend a "new
' Menu(...)" constructor to menuCreation, recurse into their own children, attach themselves to
' their parent menu, and may add editing links. Both ByRef strings are accumulators shared across
' the recursion, keeping every window.MenuN constructor apart from the addMenuItem calls that
' reference those variables.
#Region "Imports"

Imports System.Data.SqlClient
Imports System.Web
Imports Jallavik.Cms.BusinessObjects
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.DataIO.LicenseManager
Imports Jallavik.Cms.Framework.UI.Controls.ZenteTo.MenuItem
Imports Jallavik.Cms.Framework.UI.ItemMenuIcons
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Common.EkEnumeration
Imports System.Web.UI.WebControls
#If Jallavik96 = True Then
Imports Jallavik.Cms
#End If

#End Region

#Region "Imports"

#End Region
Partial Public Class ApplicationAPI
    Inherits ApiSupport

#Region "Menu Functions"

#Region "Private Functions"
#End Region

    ''' <summary>
    ''' Entries are read by string key, and a submenu entry is itself passed back in as inCol, so it
    ''' must enumerate its child entries. Output is appended to the caller's strings and never reset
    ''' here, so repeated calls keep adding to whatever the caller passed in.
    ''' </summary>
    Public Sub p_ecmAddMenu(ByVal inCol As Object, ByVal BaseID As Object, ByRef menuCreation As String, ByRef itemCreation As String)
        Dim ItemLink As Object
        Dim linkScript As String
        Dim strMenuText As String
        Dim menuItem As Object
        Dim wfMenuItem As Object
        Dim menuAddItem As Object
        Dim ManagedFolder As Object
        Dim contManager As EkContent
        ' Used only by the submenu branch to check the current user's folder permission.
        contManager = Me.EkContentRef
        For Each menuReference As Object In inCol
            ' Entries without an ItemType key produce no script at all.
            If (EkFunctions.DoesKeyExist(menuReference, "ItemType")) Then
                Select Case CInt(menuReference("ItemType"))
                    ' VB Case blocks do not fall through, so types 6 to 9 emit nothing; only type
                    ' 1 reaches the content-link code below.
                    Case 6
                    Case 7
                    Case 8
                    Case 9
                    ' Content item: a link to a CMS content page or asset, titled by its own title
                    ' or the content title.
                    Case 1
                        ' Asset types and content type 8 are used as given, while other QuickLinks
                        ' are treated as site-relative. For example, SitePath "/site/" with
                        ' QuickLink "page.aspx?id=5" gives "/site/page.aspx?id=5".
                        If ((EkFunctions.DoesKeyExist(menuReference, "ContentType")) AndAlso (EkConstants.IsAssetContentType(menuReference("ContentType"), True) = True Or menuReference("ContentType") = 8)) Then
                            ItemLink = menuReference("QuickLink")
                        Else
                            ItemLink = Me.SitePath & menuReference("QuickLink")
                        End If
                        ' linkScript is the URL escaped for use inside a single-quoted JavaScript
                        ' literal. Each target script below is then encoded again with quotes
                        ' added, so ItemLink becomes a complete double-quoted string literal
                        ' holding the navigation script.
                        linkScript = HttpUtility.JavaScriptStringEncode(System.Convert.ToString(ItemLink))
                        ' ItemTarget chooses how the browser navigates when the item is clicked.
                        Select Case CInt(menuReference("ItemTarget"))
                            Case EkEnumeration.CMSOpenInTypes.NEW_WINDOW
                                ItemLink = HttpUtility.JavaScriptStringEncode("window.open('" & linkScript & "');", True)
                            Case EkEnumeration.CMSOpenInTypes.NEW_BROWSER
                                If ((EkFunctions.DoesKeyExist(menuReference, "ContentType")) AndAlso EkConstants.IsAssetContentType(menuReference("ContentType"), True)) Then
                                    ' If the link already contains window.open, it is emitted
                                    ' unchanged apart from quoting. Otherwise it opens in a
                                    ' 700x600 popup named showcontent.
                                    If System.Convert.ToString(ItemLink).IndexOf("window.open") <> -1 Then
                                        ItemLink = HttpUtility.JavaScriptStringEncode(System.Convert.ToString(ItemLink), True)
                                    Else
                                        ItemLink = HttpUtility.JavaScriptStringEncode("javascript:void window.open('" & linkScript & "','showcontent','toolbar=0,location=0,directories=0,status=0,menubar=0,scrollbars=1,resizable=1,width=700,height=600');", True)
                                    End If
                                Else
                                    ItemLink = HttpUtility.JavaScriptStringEncode("window.self.location='" & linkScript & "';", True)
                                End If
                            Case EkEnumeration.CMSOpenInTypes.PARENT
                                ItemLink = HttpUtility.JavaScriptStringEncode("window.parent.location='" & linkScript & "';", True)
                            Case EkEnumeration.CMSOpenInTypes.TOP
                                ItemLink = HttpUtility.JavaScriptStringEncode("window.top.location='" & linkScript & "';", True)
                            ' Any target value not listed above, including self, navigates the
                            ' current window.
                            Case Else
                                ItemLink = HttpUtility.JavaScriptStringEncode("location.href='" & linkScript & "'", True)
                        End Select
                        ' With ImageOverride set, only the image is shown and the title is
                        ' dropped. The image path is attribute-encoded because it sits inside the
                        ' src attribute.
                        If menuReference("ImageOverride") Then
                            strMenuText = "<img align='absmiddle' src='" & HttpUtility.HtmlAttributeEncode(Me.SitePath & menuReference("ItemImage")) & "' />"
                        Else
                            ' An empty item title falls back to the content's own title.
                            If CStr(menuReference("ItemTitle")) <> "" Then
                                strMenuText = menuReference("ItemTitle")
                            Else
                                strMenuText = menuReference("ContentTitle")
                            End If
                            If menuReference("ItemImage") <> "" Then
                                strMenuText = "<img align='absmiddle' src='" & HttpUtility.HtmlAttributeEncode(Me.SitePath & menuReference("ItemImage")) & "' />" & strMenuText
                            End If
                        End If
                        ' For MenuID 12 and title "Home", this appends one CRLF-terminated line of
                        ' the form Menu12.addMenuItem("Home", <quoted script>); the title is a
                        ' JavaScript string literal, so embedded HTML and quotes survive.
                        itemCreation = itemCreation & "Menu" & menuReference("MenuID") & ".addMenuItem(" & HttpUtility.JavaScriptStringEncode(strMenuText, True) & "," & ItemLink & ");" & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10)
                    ' Submenu: declares a new Menu object, fills it from its children, then hooks
                    ' it into its parent.
                    Case 4
                        If menuReference("ImageOverride") Then
                            strMenuText = "<img align='absmiddle' src='" & HttpUtility.HtmlAttributeEncode(Me.SitePath & menuReference("MenuImage")) & "' />"
                        Else
                            strMenuText = menuReference("MenuName")
                            If menuReference("MenuImage") <> "" Then
                                strMenuText = "<img align='absmiddle' src='" & HttpUtility.HtmlAttributeEncode(Me.SitePath & menuReference("MenuImage")) & "' />" & strMenuText
                            End If
                        End If
                        ' The constructor is prepended to menuCreation. Because the recursive call
                        ' below runs afterwards, this menu's descendants end up ahead of it in the
                        ' string, and sibling menus appear in reverse order.
                        menuCreation = Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10) & "window.Menu" & menuReference("MenuID") & " = new Menu(" & HttpUtility.JavaScriptStringEncode(strMenuText, True) & "); " & menuCreation & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10)
                        ' The children's addMenuItem lines are appended to itemCreation before
                        ' this menu is attached to its parent and before its editing links are
                        ' added.
                        p_ecmAddMenu(menuReference, 1, menuCreation, itemCreation)
                        ' A MenuParentID of 0 marks a top-level menu, which is not added to any
                        ' other menu.
                        If (menuReference("MenuParentID") <> 0) Then
                            itemCreation = itemCreation & "Menu" & menuReference("MenuParentID") & ".addMenuItem(Menu" & menuReference("MenuID") & ");" & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10)
                        End If
                        ManagedFolder = False
                        ' Editing links are offered only to a logged-in member of user type with a
                        ' nonzero id, outside preview mode, and only if IsAllowed grants
                        ' collections permission on the menu's folder.
                        If (CStr(UserId) <> "" _
                                    AndAlso (MemberType = EkEnumeration.ContentMemberType.User _
                                    And UserId <> 0) _
                                    AndAlso RequestInformationRef.PreviewMode = False) Then
                            ManagedFolder = contManager.IsAllowed(menuReference("MenuFolderID"), 0, "folder", "collections", 0)
                        End If
                        If ManagedFolder Then
                            ' Two popup scripts share the window name Admin400 and the configured
                            ' window size. One opens collections.aspx to add an item to this menu,
                            ' with its ancestor and parent ids; the other opens the menu view
                            ' inside workarea.aspx.
                            menuAddItem = AppPath & "collections.aspx?action=AddMenuItem" & "&noworkarea=1" & "&nid=" & menuReference("MenuID") & "&folderid=" & menuReference("MenuFolderID") & "&LangType=" & ContentLanguage & "&ancestorid=" & menuReference("MenuAncestorID") & "&parentid=" & menuReference("MenuParentID")
                            wfMenuItem = "EkTbWebMenuPopUpWindow('" & menuAddItem & "', 'Admin400'," & WindowWidth & ", " & WindowHeight & ", 1, 1);"
                            menuAddItem = AppPath & "workarea.aspx?page=collections.aspx&action=ViewMenu" & "&nid=" & menuReference("MenuID") & "&folderid=" & menuReference("MenuFolderID") & "&LangType=" & ContentLanguage
                            menuItem = "EkTbWebMenuPopUpWindow('" & menuAddItem & "', 'Admin400'," & WindowWidth & ", " & WindowHeight & ", 1, 1);"
                            ' These two entries are appended after this menu's child items, so Add
                            ' Content and Edit Menu appear at the end of the submenu.
                            itemCreation = itemCreation & "Menu" & menuReference("MenuID") & ".addMenuItem(""<img align='absmiddle' src='" & AppImgPath & "btn_add_item.gif'> Add Content"",""" & wfMenuItem & """);" & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10)
                            itemCreation = itemCreation & "Menu" & menuReference("MenuID") & ".addMenuItem(""<img align='absmiddle' src='" & AppImgPath & "icon_edit.gif'> Edit Menu"",""" & menuItem & """);" & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10)
                        End If
                    ' External link: the stored URL goes through FixExternalHyperlink, and no
                    ' SitePath is prepended.
                    Case 5
                        ItemLink = EkFunctions.FixExternalHyperlink(menuReference("ItemLink"))
                        linkScript = HttpUtility.JavaScriptStringEncode(System.Convert.ToString(ItemLink))
                        Select Case CInt(menuReference("ItemTarget"))
                            Case EkEnumeration.CMSOpenInTypes.NEW_WINDOW
                                ItemLink = HttpUtility.JavaScriptStringEncode("window.open('" & linkScript & "');", True)
                            Case EkEnumeration.CMSOpenInTypes.NEW_BROWSER
                                If ((EkFunctions.DoesKeyExist(menuReference, "ContentType")) AndAlso EkConstants.IsAssetContentType(menuReference("ContentType"), True)) Then
                                    If System.Convert.ToString(ItemLink).IndexOf("window.open") <> -1 Then
                                        ItemLink = HttpUtility.JavaScriptStringEncode(System.Convert.ToString(ItemLink), True)
                                    Else
                                        ItemLink = HttpUtility.JavaScriptStringEncode("javascript:void window.open('" & linkScript & "','showcontent','toolbar=0,location=0,directories=0,status=0,menubar=0,scrollbars=1,resizable=1,width=700,height=600');", True)
                                    End If
                                Else
                                    ItemLink = HttpUtility.JavaScriptStringEncode("window.self.location='" & linkScript & "';", True)
                                End If
                            Case EkEnumeration.CMSOpenInTypes.PARENT
                                ItemLink = HttpUtility.JavaScriptStringEncode("window.parent.location='" & linkScript & "';", True)
                            Case EkEnumeration.CMSOpenInTypes.TOP
                                ItemLink = HttpUtility.JavaScriptStringEncode("window.top.location='" & linkScript & "';", True)
                            Case Else
                                ItemLink = HttpUtility.JavaScriptStringEncode("location.href='" & linkScript & "'", True)
                        End Select
                        If menuReference("ImageOverride") Then
                            strMenuText = "<img align='absmiddle' src='" & HttpUtility.HtmlAttributeEncode(Me.SitePath & menuReference("ItemImage")) & "' />"
                        Else
                            ' Unlike content and library items, there is no fallback title here,
                            ' so an empty ItemTitle gives an entry without text unless an image is
                            ' set.
                            strMenuText = menuReference("ItemTitle")
                            If menuReference("ItemImage") <> "" Then
                                strMenuText = "<img align='absmiddle' src='" & HttpUtility.HtmlAttributeEncode(Me.SitePath & menuReference("ItemImage")) & "' />" & strMenuText
                            End If
                        End If
                        itemCreation = itemCreation & "Menu" & menuReference("MenuID") & ".addMenuItem(" & HttpUtility.JavaScriptStringEncode(strMenuText, True) & "," & ItemLink & ");" & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10)
                    ' Library item: a link to a file from the library, titled by its own title or
                    ' the library item title.
                    Case 2
                        ' Asset types and content type 8 use the file name as stored, while other
                        ' types are prefixed with SitePath.
                        If ((EkFunctions.DoesKeyExist(menuReference, "ContentType")) AndAlso (EkConstants.IsAssetContentType(menuReference("ContentType"), True) = True Or menuReference("ContentType") = 8)) Then
                            ItemLink = menuReference("LibItemFileName")
                        Else
                            ItemLink = Me.SitePath & menuReference("LibItemFileName")
                        End If
                        ' Collapses the double slash that joining paths can produce. For example,
                        ' "/site/" and "/uploads/a.pdf" become "/site//uploads/a.pdf", which
                        ' becomes "/site/uploads/a.pdf".
                        ItemLink = Replace(ItemLink, "//", "/")
                        ' From here the target handling matches the content and external-link
                        ' branches.
                        linkScript = HttpUtility.JavaScriptStringEncode(System.Convert.ToString(ItemLink))
                        Select Case CInt(menuReference("ItemTarget"))
                            Case EkEnumeration.CMSOpenInTypes.NEW_WINDOW
                                ItemLink = HttpUtility.JavaScriptStringEncode("window.open('" & linkScript & "');", True)
                            Case EkEnumeration.CMSOpenInTypes.NEW_BROWSER
                                If ((EkFunctions.DoesKeyExist(menuReference, "ContentType")) AndAlso EkConstants.IsAssetContentType(menuReference("ContentType"), True)) Then
                                    If System.Convert.ToString(ItemLink).IndexOf("window.open") <> -1 Then
                                        ItemLink = HttpUtility.JavaScriptStringEncode(System.Convert.ToString(ItemLink), True)
                                    Else
                                        ItemLink = HttpUtility.JavaScriptStringEncode("javascript:void window.open('" & linkScript & "','showcontent','toolbar=0,location=0,directories=0,status=0,menubar=0,scrollbars=1,resizable=1,width=700,height=600');", True)
                                    End If
                                Else
                                    ItemLink = HttpUtility.JavaScriptStringEncode("window.self.location='" & linkScript & "';", True)
                                End If
                            Case EkEnumeration.CMSOpenInTypes.PARENT
                                ItemLink = HttpUtility.JavaScriptStringEncode("window.parent.location='" & linkScript & "';", True)
                            Case EkEnumeration.CMSOpenInTypes.TOP
                                ItemLink = HttpUtility.JavaScriptStringEncode("window.top.location='" & linkScript & "';", True)
                            Case Else
                                ItemLink = HttpUtility.JavaScriptStringEncode("location.href='" & linkScript & "'", True)
                        End Select
                        If menuReference("ImageOverride") Then
                            strMenuText = "<img align='absmiddle' src='" & HttpUtility.HtmlAttributeEncode(Me.SitePath & menuReference("ItemImage")) & "' />"
                        Else
                            If CStr(menuReference("ItemTitle")) <> "" Then
                                strMenuText = menuReference("ItemTitle")
                            Else
                                strMenuText = menuReference("LibItemTitle")
                            End If
                            ' Each line removes the first match of one image extension, ignoring
                            ' case, so a library title such as "Logo.GIF" is displayed as "Logo".
                            strMenuText = Replace(strMenuText, ".gif", "", 1, 1, CompareMethod.Text)
                            strMenuText = Replace(strMenuText, ".svg", "", 1, 1, CompareMethod.Text)
                            strMenuText = Replace(strMenuText, ".jpg", "", 1, 1, CompareMethod.Text)
                            If menuReference("ItemImage") <> "" Then
                                strMenuText = "<img align='absmiddle' src='" & HttpUtility.HtmlAttributeEncode(Me.SitePath & menuReference("ItemImage")) & "' />" & strMenuText
                            End If
                        End If
                        ' This is the same addMenuItem line format as for content items, added to
                        ' the menu named by this entry's MenuID.
                        itemCreation = itemCreation & "Menu" & menuReference("MenuID") & ".addMenuItem(" & HttpUtility.JavaScriptStringEncode(strMenuText, True) & "," & ItemLink & ");" & Microsoft.VisualBasic.ChrW(13) & Microsoft.VisualBasic.ChrW(10)
                End Select
            End If
        Next

    End Sub

#End Region

End Class
