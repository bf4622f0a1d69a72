' Builds the floating toolbar for a content item (blog post, post template, category or form) by
' creating EkWebMenuButton objects and passing each to ObjectInformation.AddButton. It first
' prepares the edit, compare and history URLs, then reads task and folder permissions, and returns
' early if m_strError is set after either read. The object's language decides the path: for a
' non-original language only an Add or Properties button is offered, while for the original
' language the CanI flags select Edit, Approve, Preview, Diff, History, Delete, Task and
' Properties. Along the way MenuBorderColor and the status text in Path are set from the content
' state. EkTbGetGenericButtons runs last. Option Strict Off is needed because permissions are read
' by late-bound string indexing on Object values.
Option Strict Off
Option Explicit On
Imports System.Web
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Interfaces.Context
Imports System.ComponentModel
Imports Jallavik.Cms.Framework.Components
Imports System.Runtime.CompilerServices
Imports Jallavik.Cms.Framework.UI
Imports Jallavik.Cms.Framework.UI.Controls.ZenteTo


Partial Public Class EkWebMenu

#Region "Configure Section - Blog Posts"

  ''' <summary>
  ''' Each button set up here starts as a new EkWebMenuButton and is added in code order, so the
  ''' toolbar shows buttons in the order of these blocks, followed by the generic ones.
  ''' </summary>
  Private Sub EkTbBlogPostConfig()
    Dim bEnable As Boolean
    Dim CanI As Object
    Dim allIPermissions As Microsoft.VisualBasic.Collection
    Dim ComparePath As String
    Dim AddEditPath As String
    Dim HistoryPath As String
    ' Status text shown in brackets in the Properties tooltip when MenuDisplay is 0; it stays
    ' empty until a content-state branch assigns it.
    Dim Path As String = ""
    Dim button As EkWebMenuButton

    'Init object
    AddEditPath = g_appPath & "editarea.aspx?id="

    'Checkout option determines whether you see Edit or Add TAB for non-default languages:
    If (m_menuInformation.ObjectLanguage = m_RequestInfo.OriginalLanguageId) Then
      ' In the update case the id is the content itself, e.g. object 42 gives
      ' id=42&amp;type=update with the current content language.
      AddEditPath += m_menuInformation.ObjectId & "&amp;type=update&amp;LangType=" & m_RequestInfo.ContentLanguage
    Else
      ' The add case passes the folder as id and the content as content_id, tagged with the
      ' original language, e.g. folder 7, object 42 and language 1033 give
      ' id=7&amp;content_id=42&amp;type=add&amp;LangType=1033.
      AddEditPath += m_menuInformation.FolderId & "&amp;content_id=" & m_menuInformation.ObjectId & "&amp;type=add&amp;LangType=" & m_RequestInfo.OriginalLanguageId
    End If

    ' Query separators are written as the &amp; entity throughout because these strings end up
    ' inside page markup.
    ComparePath = g_appPath & "compare.aspx?id=" & m_menuInformation.ObjectId & "&amp;LangType=" & m_RequestInfo.ContentLanguage
    HistoryPath = g_appPath & "historyarea.aspx?action=report&amp;id=" & m_menuInformation.ObjectId & "&amp;LangType=" & m_RequestInfo.ContentLanguage & "&amp;showbackbutton=false"

    ' CanI is the same object as m_userPermissions and is read below by keys such as "CanIEdit",
    ' "ContentState" and "UserName".
    CanI = m_userPermissions
    ' Task-related permissions for the object, used only by the Add Task button further down.
    allIPermissions = m_objContRef.CanIv2_0(ObjectInformation.ObjectId, "tasks")
    ' When m_strError is non-empty, the sub ends before any button is added and before
    ' EkTbGetGenericButtons runs.
    If Len(m_strError) > 0 Then
      Exit Sub
    End If

    'Do not know context so keep old one should be for content.
    bEnable = m_objContRef.IsAllowed(m_menuInformation.FolderId, 0, "folder", "transversefolder", 0)
    If Len(m_strError) > 0 Then
      Exit Sub
    End If

    ' A language other than the original one is a translation view, and here only the "Add"
    ' permission is consulted.
    If (m_menuInformation.ObjectLanguage <> m_RequestInfo.OriginalLanguageId) Then
      'Different language
      If CBool(m_userPermissions("Add")) Then
        ' Form display gets a Properties button, and any other display gets the Add/Edit button
        ' built from AddEditPath.
        If (DisplayType.DisplayType = DisplayType.Form) Then
          button = New EkWebMenuButton
          button.Enabled = bEnable
          button.Icon = m_buttonIcons.Properties

          ' Object type 2 is handled as a form and routed to cmsform.aspx with form_id; every
          ' other type goes to content.aspx.
          If (m_menuInformation.ObjectType = 2) Then
            'for Forms
            If (m_RequestInfo.MenuDisplay = 0) Then
              ' Path has not been assigned yet on this path, so the brackets are empty here.
              button.AltText = m_refMsg.GetMessage("generic title label") & " " & m_menuInformation.ObjectTitle & "&nbsp;&nbsp;[" & Path & "]"
            Else
              button.AltText = m_refMsg.GetMessage("properties text")
            End If
            ' When IsUXEnabled is set, the button gets a plain link opened through OpenNewWindow.
            ' Otherwise it runs a script popup sized by g_Width and g_Height. The same split
            ' repeats for every button below.
            If IsUXEnabled Then
              button.Href = g_appPath & "workarea.aspx?tab=properties&amp;page=cmsform.aspx" & _
                  GetAutoNavString("") & _
                "&amp;action=ViewForm" & _
                "&form_id=" & m_menuInformation.ObjectId & _
                "&amp;LangType=" & m_menuInformation.ObjectLanguage
              button.OnClick = OpenNewWindow
            Else
              button.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "workarea.aspx?tab=properties&amp;page=cmsform.aspx" &
              GetAutoNavString("") & _
            "&amp;action=ViewForm" & _
            "&form_id=" & m_menuInformation.ObjectId & _
            "&amp;LangType=" & m_menuInformation.ObjectLanguage & _
            "', 'Admin400', " & g_Width & "," & g_Height & ", 1, 1);return false;"
            End If
          Else
            'for Blog Post,Post Template and Category
            If (m_RequestInfo.MenuDisplay = 0) Then
              button.AltText = m_refMsg.GetMessage("generic title label") & " " & m_menuInformation.ObjectTitle & "&nbsp;&nbsp;[" & Path & "]"
            Else
              button.AltText = m_refMsg.GetMessage("properties text")
            End If
            If IsUXEnabled Then
              button.Href = g_appPath & "workarea.aspx?page=content.aspx" & _
                  GetAutoNavString("") & _
                "&amp;action=View" & _
                "&amp;id=" & m_menuInformation.ObjectId & _
                "&amp;LangType=" & m_menuInformation.ObjectLanguage
              button.OnClick = OpenNewWindow
            Else
              button.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "workarea.aspx?page=content.aspx" &
              GetAutoNavString("") & _
            "&amp;action=View" & _
            "&amp;id=" & m_menuInformation.ObjectId & _
            "&amp;LangType=" & m_menuInformation.ObjectLanguage & _
            "', 'Admin400', " & g_Width & "," & g_Height & ", 1, 1);return false;"
            End If
          End If
          ' Green border marks the item as editable in this translation view.
          MenuBorderColor = "GREEN"
          ObjectInformation.AddButton(button)
        Else
          button = New EkWebMenuButton
          button.Enabled = True
          If IsUXEnabled Then
            button.Href = AddEditPath
            button.OnClick = OpenNewWindow
          Else
            button.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & AddEditPath & "', 'Edit', " & g_Width & "," & g_Height & ", 1, 1);return false;"
          End If

          If (m_menuInformation.ObjectLanguage = m_RequestInfo.OriginalLanguageId) Then
            button.Icon = m_buttonIcons.Edit
            button.AltText = m_refMsg.GetMessage("generic Edit title")
          Else
            button.Icon = m_buttonIcons.Add
            button.AltText = m_refMsg.GetMessage("generic Add new language")
            ' For XML content the Add-language button is still shown, but it is disabled.
            If m_menuInformation.XMLContent Then
              button.Enabled = False
            End If
          End If
          MenuBorderColor = "GREEN"
          ' Path is set after this button's tooltip has been built, so it reaches only code that
          ' reads Path later.
          Path = m_refMsg.GetMessage("status:Published")
          ObjectInformation.AddButton(button)
        End If
      End If
    Else
      'Default language
      If (CanI("CanIEdit")) Then
        ' On a Mac showing a form, no Edit button is created, and Path and MenuBorderColor are not
        ' changed by this block.
        If IsMac() And IsForm() Then
          ' This fixes the case 'Form Add' in which button is not shown on Mac -related to IE5.0 bug
        Else
          button = New EkWebMenuButton
          button.Enabled = True
          If IsUXEnabled Then
            button.Href = AddEditPath
            button.OnClick = OpenNewWindow
          Else
            button.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & AddEditPath & "', 'Edit', " & g_Width & "," & g_Height & ", 1, 1);return false;"
          End If

          button.Icon = m_buttonIcons.Edit
          button.AltText = m_refMsg.GetMessage("generic Edit title")
          ' Editors get a green border for Published, CheckedIn and CheckedOut, and olive
          ' (#C0C000) for pending submit or delete. Any other state leaves Path and the border
          ' color as they were.
          If (CanI("ContentState") = "Published") Then
            MenuBorderColor = "GREEN"
            Path = m_refMsg.GetMessage("status:Published")
          ElseIf (CanI("ContentState") = "CheckedIn") Then
            MenuBorderColor = "GREEN"
            Path = m_refMsg.GetMessage("status:Checked In by") & " " & CanI("UserName")
          ElseIf (CanI("ContentState") = "CheckedOut") Then
            MenuBorderColor = "GREEN"
            Path = m_refMsg.GetMessage("status:Checked Out by") & " " & CanI("UserName")
          ElseIf (CanI("ContentState") = "SubmittedForPublish") Then
            MenuBorderColor = "#C0C000"
            Path = m_refMsg.GetMessage("generic Submitted by") & " " & CanI("UserName")
          ElseIf (CanI("ContentState") = "SubmittedForDelete") Then
            MenuBorderColor = "#C0C000"
            Path = m_refMsg.GetMessage("status:Deletion Requested by") & " " & CanI("UserName")
          End If
          ObjectInformation.AddButton(button)
        End If
      Else
        ' Without edit rights, CheckedOut turns the border red, and PendingDate adds a grey
        ' (#808080) status that the edit branch does not cover.
        If (CanI("ContentState") = "Published") Then
          MenuBorderColor = "GREEN"
          Path = m_refMsg.GetMessage("status:Published")
        ElseIf (CanI("ContentState") = "CheckedIn") Then
          MenuBorderColor = "GREEN"
          Path = m_refMsg.GetMessage("status:Checked In by") & " " & CanI("UserName")
        ElseIf (CanI("ContentState") = "CheckedOut") Then
          Path = m_refMsg.GetMessage("status:Checked Out by") & " " & CanI("UserName")
          MenuBorderColor = "RED"
        ElseIf (CanI("ContentState") = "SubmittedForPublish") Then
          Path = m_refMsg.GetMessage("generic Submitted by") & " " & CanI("UserName")
          MenuBorderColor = "#C0C000"
        ElseIf (CanI("ContentState") = "SubmittedForDelete") Then
          Path = m_refMsg.GetMessage("status:Deletion Requested by") & " " & CanI("UserName")
          MenuBorderColor = "#C0C000"
        ElseIf (CanI("ContentState") = "PendingDate") Then
          Path = m_refMsg.GetMessage("status:Pending Go Live Date")
          MenuBorderColor = "#808080"
        End If
      End If

      ' The Approve button reuses one icon for two requests: SubmittedForPublish opens a publish
      ' approval, and any other state opens a delete approval.
      If (CanI("CanIApprove")) Then
        button = New EkWebMenuButton
        button.Enabled = True
        button.Icon = m_buttonIcons.Approval

        If (CanI("ContentState") = "SubmittedForPublish") Then
          button.AltText = m_refMsg.GetMessage("generic Approve title")

          If IsUXEnabled Then
            button.Href = g_appPath & "workarea.aspx?page=approval.aspx&amp;action=viewContent" & _
              "&amp;id=" & m_menuInformation.ObjectId & _
              "&amp;LangType=" & m_menuInformation.ObjectLanguage
            button.OnClick = OpenNewWindow
          Else
            button.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "workarea.aspx?page=approval.aspx&amp;action=viewContent" & _
              "&amp;id=" & m_menuInformation.ObjectId & _
              "&amp;LangType=" & m_menuInformation.ObjectLanguage & _
              "', 'Admin400', " & g_Width & "," & g_Height & ", 1, 1);return false;"
          End If
        Else
          ' The tooltip names the user taken from CanI("UserName") alongside the delete request.
          button.AltText = m_refMsg.GetMessage("Approve:Delete Request by") & " " & CanI("UserName")
          If IsUXEnabled Then
            ' The delete approval uses the same approval.aspx view as publishing, told apart only
            ' by requestType=approveDelete.
            button.Href = g_appPath & "workarea.aspx?page=approval.aspx&amp;action=viewContent" & _
              "&amp;id=" & m_menuInformation.ObjectId & _
              "&amp;LangType=" & m_menuInformation.ObjectLanguage & _
              "&requestType=approveDelete"
            button.OnClick = OpenNewWindow
          Else
            button.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "workarea.aspx?page=approval.aspx&amp;action=viewContent" & _
              "&amp;id=" & m_menuInformation.ObjectId & _
              "&amp;LangType=" & m_menuInformation.ObjectLanguage & _
              "&requestType=approveDelete" & _
              "', 'Admin400', " & g_Width & "," & g_Height & ", 1, 1);return false;"
          End If
        End If

        ObjectInformation.AddButton(button)
      End If

      If (CanI("CanIPreview")) Then
        button = New EkWebMenuButton
        button.Enabled = True
        button.Icon = m_buttonIcons.Preview
        button.AltText = m_refMsg.GetMessage("generic Preview title")
        ' Both branches rely on a client-side GetPreviewURL function to build the preview address.
        If QueryString <> "" Then
          If IsUXEnabled Then
            button.OnClick = "GetPreviewURL();return false;"
          Else
            button.EventCommand = "javascript:EkTbWebMenuPopUpWindow(GetPreviewURL(), 'Preview'," & g_Width & "," & g_Height & ", 1, 1);return false;"
          End If
        Else
          If IsUXEnabled Then
            button.OnClick = "GetPreviewURL();return false;"
          Else
            button.EventCommand = "javascript:EkTbWebMenuPopUpWindow(GetPreviewURL(), 'Preview', " & g_Width & "," & g_Height & ", 1, 1);return false;"
          End If
        End If
        ObjectInformation.AddButton(button)

        ' Content difference is offered only for types that EkConstants.IsAssetContentType does
        ' not report as assets, and only when preview is allowed.
        If Not (EkConstants.IsAssetContentType(CType(m_menuInformation.ObjectType, Long), True)) Then
          ' View content difference button
          button = New EkWebMenuButton
          button.Enabled = True
          button.Icon = m_buttonIcons.DocDiff
          button.AltText = m_refMsg.GetMessage("view content difference msg")
          If IsUXEnabled Then
            button.Href = ComparePath
            button.OnClick = OpenNewWindow
          Else
            ' The compare popup uses a fixed 785 by 650 window instead of g_Width and g_Height.
            button.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & ComparePath & "', 'Compare',  785, 650, 1, 1);return false;"
          End If
          ObjectInformation.AddButton(button)
        End If
      End If

      If (CanI("CanIHistory")) Then
        button = New EkWebMenuButton
        button.Enabled = True
        button.Icon = m_buttonIcons.History
        button.AltText = m_refMsg.GetMessage("view hist menu")
        If IsUXEnabled Then
          button.Href = HistoryPath
          button.OnClick = OpenNewWindow
        Else
          button.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & HistoryPath & "', 'History', " & g_Width & "," & g_Height & ", 1, 1);return false;"
        End If
        ObjectInformation.AddButton(button)
      End If

      If (CanI("CanIDelete")) Then
        button = New EkWebMenuButton
        button.Enabled = True
        button.Icon = m_buttonIcons.Delete
        button.AltText = m_refMsg.GetMessage("generic Delete title")
        If IsUXEnabled Then
          ' Delete does not remove anything directly; it opens the content view with
          ' calledfrom=webpage, where the deletion takes place.
          button.Href = g_appPath & "workarea.aspx?page=content.aspx&amp;action=View" & _
                          "&amp;id=" & m_menuInformation.ObjectId & _
                          "&amp;LangType=" & m_menuInformation.ObjectLanguage & _
                          "&amp;calledfrom=webpage"
          button.OnClick = OpenNewWindow
        Else
          button.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "workarea.aspx?page=content.aspx&amp;action=View" & _
            "&amp;id=" & m_menuInformation.ObjectId & _
            "&amp;LangType=" & m_menuInformation.ObjectLanguage & _
            "&amp;calledfrom=webpage', 'Admin400', " & g_Width & "," & g_Height & ", 1, 1);return false;"
        End If

        ObjectInformation.AddButton(button)
      End If

      ' Under Option Strict Off, And evaluates both late-bound values, so the Add Task button
      ' needs the history flag together with "CanIAddTask" from the task permission collection.
      If (CanI("CanIHistory") And allIPermissions.Item("CanIAddTask")) Then
        button = New EkWebMenuButton
        button.Enabled = True
        button.Icon = m_buttonIcons.Task
        button.AltText = m_refMsg.GetMessage("btn add task")
        If IsUXEnabled Then
          ' callbackpage=exit.htm tells the task page which page to load once the task has been
          ' added.
          button.Href = g_appPath & "tasks.aspx?action=AddTask&amp;cid=" & m_menuInformation.ObjectId & "&amp;LangType=" & m_menuInformation.ObjectLanguage & GetAutoNavString("") & "&amp;callbackpage=exit.htm"
          button.OnClick = OpenNewWindow
        Else
          button.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "tasks.aspx?action=AddTask&amp;cid=" & _
            m_menuInformation.ObjectId & "&amp;LangType=" & m_menuInformation.ObjectLanguage & GetAutoNavString("") & "&amp;callbackpage=exit.htm" & "', 'AddTask', " & g_Width & "," & g_Height & ", 1, 1);return false;"
        End If
        ObjectInformation.AddButton(button)
      End If

      ' This Properties button is for the original language. Its tooltip can include the status
      ' set above, e.g. title "My Post" and Published give the title label, then My Post, then the
      ' published text in brackets.
      If (CanI("SeeProperties")) Then

        button = New EkWebMenuButton
        ' Enabled only when the folder traverse check earlier returned true.
        button.Enabled = bEnable
        button.Icon = m_buttonIcons.Properties

        If (m_menuInformation.ObjectType = 2) Then
          'for Forms
          If (m_RequestInfo.MenuDisplay = 0) Then
            button.AltText = m_refMsg.GetMessage("generic title label") & " " & m_menuInformation.ObjectTitle & "&nbsp;&nbsp;[" & Path & "]"
          Else
            button.AltText = m_refMsg.GetMessage("properties text")
          End If
          If IsUXEnabled Then
            button.Href = g_appPath & "workarea.aspx?tab=properties&amp;page=cmsform.aspx" & _
                GetAutoNavString("") & _
              "&amp;action=ViewForm" & _
              "&form_id=" & m_menuInformation.ObjectId & _
              "&amp;LangType=" & m_menuInformation.ObjectLanguage
            button.OnClick = OpenNewWindow
          Else
            button.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "workarea.aspx?tab=properties&amp;page=cmsform.aspx" &
               GetAutoNavString("") & _
              "&amp;action=ViewForm" & _
              "&form_id=" & m_menuInformation.ObjectId & _
              "&amp;LangType=" & m_menuInformation.ObjectLanguage & _
              "', 'Admin400', " & g_Width & "," & g_Height & ", 1, 1);return false;"
          End If
        Else
          'for Blog Post,Post Template and Category
          If (m_RequestInfo.MenuDisplay = 0) Then
            button.AltText = m_refMsg.GetMessage("generic title label") & " " & m_menuInformation.ObjectTitle & "&nbsp;&nbsp;[" & Path & "]"
          Else
            button.AltText = m_refMsg.GetMessage("properties text")
          End If
          If IsUXEnabled Then
            ' Unlike the translation-view Properties link, this one also opens the properties tab
            ' of content.aspx.
            button.Href = g_appPath & "workarea.aspx?tab=properties&amp;page=content.aspx" & _
                GetAutoNavString("") & _
              "&amp;action=View" & _
              "&amp;id=" & m_menuInformation.ObjectId & _
              "&amp;LangType=" & m_menuInformation.ObjectLanguage
            button.OnClick = OpenNewWindow
          Else
            button.EventCommand = "javascript:EkTbWebMenuPopUpWindow('" & g_appPath & "workarea.aspx?tab=properties&amp;page=content.aspx" & _
              GetAutoNavString("") & _
              "&amp;action=View" & _
              "&amp;id=" & m_menuInformation.ObjectId & _
              "&amp;LangType=" & m_menuInformation.ObjectLanguage & _
              "', 'Admin400', " & g_Width & "," & g_Height & ", 1, 1);return false;"
          End If
        End If

        ObjectInformation.AddButton(button)
      End If
    End If

    ' The generic buttons are appended after all the item-specific ones, and this runs for both
    ' language paths unless an early exit occurred.
    Call EkTbGetGenericButtons()


  End Sub

#End Region


End Class
