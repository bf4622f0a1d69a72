' Builds the toolbar menu buttons for blog category and blog calendar objects. Each routine asks
' m_obSiteRef for the folder's permissions and stops if the shared m_strError is set. Otherwise it
' adds permission-dependent buttons to m_menuInformation and then appends the generic buttons.
' With UX enabled, a button gets a direct Href opened through OpenNewWindow. Without it, the
' button gets a JavaScript popup command sized by g_Width and g_Height. Every link carries the
' folder id and object language.
Option Strict Off
Option Explicit On

Imports System.Web.HttpContext
Imports System.Configuration.ConfigurationManager
Imports System.Web.UI
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Newtonsoft.Json
Imports Jallavik.Cms.Interfaces.ImageEditor

Partial Public Class EkWebMenu

#Region "Members"

#End Region

#Region "Methods"

    ''' <summary>
    ''' Users with EditFolders get an add button and a folder properties button, both opening the
    ''' blogcat pane. Other users get only a properties button that views content by category.
    ''' </summary>
    Private Sub EkTbBlogCatConfig()
        Dim sPerms As Hashtable = New Hashtable
        sPerms = m_obSiteRef.GetPermissions(m_menuInformation.FolderId, 0, "folder")
        ' When m_strError is non-empty after the lookup, the method returns before adding any
        ' button, including the generic ones.
        If Len(m_strError) > 0 Then
            Exit Sub
        End If
        ' A missing key yields Nothing, which CType turns into False, so an absent permission
        ' takes the Else branch.
        If (CType(sPerms("EditFolders"), Boolean)) Then

            Dim addButton As EkWebMenuButton = New EkWebMenuButton
            addButton.Icon = m_buttonIcons.BlogPost

            If IsUXEnabled Then
                addButton.Href = g_appPath & "workarea.aspx?page=content.aspx&amp;TreeVisible=Content&amp;action=EditFolder&amp;id=" & m_menuInformation.FolderId.ToString() & "&amp;LangType=" & m_menuInformation.ObjectLanguage & "&showpane=blogcat"

                ' The UX path relies on Href plus OpenNewWindow instead of a script command; both
                ' branches build the same target URL.
                addButton.OnClick = Me.OpenNewWindow
            Else
                addButton.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "workarea.aspx?page=content.aspx&amp;TreeVisible=Content&amp;action=EditFolder&amp;id=" & m_menuInformation.FolderId.ToString() & "&amp;LangType=" & m_menuInformation.ObjectLanguage & "&showpane=blogcat', 'Admin400', " & g_Width & "," & g_Height & ", 1, 1);return false;"
            End If

            ' The generic add title is passed through GetAddButtonText rather than used directly.
            addButton.AltText = GetAddButtonText(m_refMsg.GetMessage("generic add title"))
            m_menuInformation.AddButton(addButton)


            Dim propertiesbutton As EkWebMenuButton = New EkWebMenuButton
            propertiesbutton.Icon = m_buttonIcons.Properties


            If IsUXEnabled Then
                propertiesbutton.Href = g_appPath & "workarea.aspx?tab=properties&amp;page=content.aspx" + GetAutoNavString("") & "&amp;action=ViewFolder&amp;id=" & m_menuInformation.FolderId.ToString() & "&amp;LangType=" & m_menuInformation.ObjectLanguage & "&showpane=blogcat"

                propertiesbutton.OnClick = Me.OpenNewWindow
            Else
                propertiesbutton.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "workarea.aspx?tab=properties&amp;page=content.aspx" + GetAutoNavString("") & "&amp;action=ViewFolder&amp;id=" & m_menuInformation.FolderId.ToString() & "&amp;LangType=" & m_menuInformation.ObjectLanguage & "&showpane=blogcat', 'Admin400', " & g_Width & "," & g_Height & ", 1, 1);return false;"
            End If
            propertiesbutton.AltText = m_refMsg.GetMessage("properties text")
            m_menuInformation.AddButton(propertiesbutton)

        Else
            ' Properties Dialog
            Dim propertiesButton As EkWebMenuButton = New EkWebMenuButton
            propertiesButton.AltText = m_refMsg.GetMessage("properties text")
            propertiesButton.Icon = m_buttonIcons.Properties

            If IsUXEnabled Then
                ' This branch points at ViewContentByCategory instead of ViewFolder. FolderId is
                ' concatenated without ToString, which works through implicit conversion under
                ' Option Strict Off.
                propertiesButton.Href = g_appPath & "workarea.aspx?tab=properties&amp;LangType=" & m_menuInformation.ObjectLanguage & "&page=content.aspx" + GetAutoNavString("") & "&amp;action=ViewContentByCategory&amp;id=" & m_menuInformation.FolderId

                propertiesButton.OnClick = Me.OpenNewWindow
            Else
                propertiesButton.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "workarea.aspx?tab=properties&amp;LangType=" & m_menuInformation.ObjectLanguage & "&page=content.aspx" + GetAutoNavString("") & "&amp;action=ViewContentByCategory&amp;id=" & m_menuInformation.FolderId & "', 'Admin400', " & g_Width & "," & g_Height & ", 1, 1);return false;"
            End If
            m_menuInformation.AddButton(propertiesButton)
        End If

        ' Generic buttons are added after the permission-dependent ones, so they follow them in
        ' m_menuInformation.
        EkTbGetGenericButtons()

        sPerms = Nothing
    End Sub


    ''' <summary>
    ''' Unlike the category routine, this checks the Edit permission, not EditFolders. Without it,
    ''' only the generic buttons are added.
    ''' </summary>
    Private Sub EkTbBlogCalendarConfig()
        Dim sPerms As Hashtable = New Hashtable
        sPerms = m_obSiteRef.GetPermissions(m_menuInformation.FolderId, 0, "folder")
        If Len(m_strError) > 0 Then
            Exit Sub
        End If

        ' As in the category routine, a missing Edit key converts to False and no properties
        ' button is added.
        If (CType(sPerms("Edit"), Boolean)) Then
            Dim propertiesbutton As EkWebMenuButton = New EkWebMenuButton
            propertiesbutton.Icon = m_buttonIcons.Properties

            If (IsUXEnabled) Then
                ' This link omits the showpane parameter, so it opens the plain folder view.
                propertiesbutton.Href = g_appPath & "workarea.aspx?page=content.aspx" + GetAutoNavString("") & "&amp;action=ViewFolder&amp;id=" & m_menuInformation.FolderId.ToString() & "&amp;LangType=" & m_menuInformation.ObjectLanguage

                propertiesbutton.OnClick = Me.OpenNewWindow
            Else
                ' The popup uses the 'Admin400' window name and the shared g_Width and g_Height,
                ' the same as every non-UX branch in this class part.
                propertiesbutton.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "workarea.aspx?page=content.aspx" + GetAutoNavString("") & "&amp;action=ViewFolder&amp;id=" & m_menuInformation.FolderId.ToString() & "&amp;LangType=" & m_menuInformation.ObjectLanguage & "', 'Admin400', " & g_Width & "," & g_Height & ", 1, 1);return false;"
            End If
            propertiesbutton.AltText = m_refMsg.GetMessage("properties text")
            m_menuInformation.AddButton(propertiesbutton)
        End If
        EkTbGetGenericButtons()

        sPerms = Nothing
    End Sub
#End Region

End Class
