' Turns stored XML configuration file names into complete physical and logical paths, and builds
' links, folder lookups, license lists and configuration copies for the content API. The path
' helpers share one pattern: an HTTP or HTTPS address keeps an empty physical path and its URL as
' the logical one, a relative name is joined to the configuration's physical and logical base
' paths, and an empty name gives empty strings in both. Both path builders add the same keys in
' the same order, so readers of PhysPathComplete and LogicalPathComplete see one shape. Most
' public methods create a DataIO.EkContentRW or EkUserRW for the current request and pass their
' result straight back.
Imports Jallavik.Cms.Common.EkConstants
Imports Jallavik.Cms.Tidy
Imports Jallavik.Cms.Common
Imports System.Configuration
Imports System.Data.SqlClient
Imports System.Web
Imports Jallavik.Cms.Workarea
Imports Jallavik.Cms.Framework.User
Imports Jallavik.Cms.Framework.Settings.Extensions
Imports Jallavik.Cms.Framework.Settings.Login
Imports Jallavik.cms.framework.calendarevent
Imports Jallavik.Cms.Framework.Activity
Imports Jallavik.Cms.ImageGalleryInterop
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Search.Index.Datasource
Imports Jallavik.Cms.Search.Lucene
Imports Jallavik.Cms.Permission
Imports Jallavik.Cms.Search
Imports Jallavik.Cms.Framework.Content
Imports Jallavik.Cms.UrlAliasing
Imports Jallavik.Cms.BusinessObjectPermissionHelper
Imports Jallavik.Cms.Extensibility.Events.Args

Partial Public Class EkContent
    Implements DataIO.IPermission


#Region "Members"

#End Region

#Region "Utilities"

    ''' <summary>
    ''' Fills PhysPathComplete and LogicalPathComplete on each array element in place and returns
    ''' the same array. The base paths are joined by plain concatenation, so they must already end
    ''' in a separator. For example, PhysicalPath "C:/site/xml/" with EditXslt "edit.xsl" gives
    ''' physical "C:\site\xml\edit.xsl" and, with LogicalPath "/site/xml/", logical
    ''' "/site/xml/edit.xsl".
    ''' </summary>
    Private Function pCompleteXmlPathsforArray(ByVal XmlData() As XmlConfigData) As XmlConfigData()
        Dim cList As New Collection
        Dim cPhysList As New Collection

        Try
            ' An empty array comes back unchanged and no element gets path collections.
            If XmlData.Length = 0 Then
                cList = Nothing
                cPhysList = Nothing
                Return XmlData
            End If

            For index As Integer = 0 To XmlData.Length - 1
                ' Fresh collections for each element, because the element keeps a reference to
                ' them and sharing would mix paths between elements.
                cList = New Collection
                cPhysList = New Collection

                ' Every stylesheet field is read through .Length, so each must be a non-null
                ' string, even when empty.
                If (XmlData(index).EditXslt.Length > 0) Then
                    If (pIsHttpAddress(XmlData(index).EditXslt) = True) Then
                        cPhysList.Add("", "EditXslt")
                        cList.Add(XmlData(index).EditXslt, "EditXslt")
                    Else
                        ' Only the physical path has forward slashes turned into backslashes; the
                        ' logical path keeps the URL form.
                        cPhysList.Add(Replace(XmlData(index).PhysicalPath & XmlData(index).EditXslt, "/", "\"), "EditXslt")
                        cList.Add(XmlData(index).LogicalPath & XmlData(index).EditXslt, "EditXslt")
                    End If
                Else
                    cPhysList.Add("", "EditXslt")
                    cList.Add("", "EditXslt")
                End If
                If (XmlData(index).SaveXslt.Length > 0) Then
                    If (pIsHttpAddress(XmlData(index).SaveXslt) = True) Then
                        cPhysList.Add("", "SaveXslt")
                        cList.Add(XmlData(index).SaveXslt, "SaveXslt")
                    Else
                        cPhysList.Add(Replace(XmlData(index).PhysicalPath & XmlData(index).SaveXslt, "/", "\"), "SaveXslt")
                        cList.Add(XmlData(index).LogicalPath & XmlData(index).SaveXslt, "SaveXslt")
                    End If
                Else
                    cPhysList.Add("", "SaveXslt")
                    cList.Add("", "SaveXslt")
                End If
                If (XmlData(index).Xslt1.Length > 0) Then
                    If (pIsHttpAddress(XmlData(index).Xslt1) = True) Then
                        cPhysList.Add("", "Xslt1")
                        cList.Add(XmlData(index).Xslt1, "Xslt1")
                    Else
                        cPhysList.Add(Replace(XmlData(index).PhysicalPath & XmlData(index).Xslt1, "/", "\"), "Xslt1")
                        cList.Add(XmlData(index).LogicalPath & XmlData(index).Xslt1, "Xslt1")
                    End If
                Else
                    cPhysList.Add("", "Xslt1")
                    cList.Add("", "Xslt1")
                End If
                If (XmlData(index).Xslt2.Length > 0) Then
                    If (pIsHttpAddress(XmlData(index).Xslt2) = True) Then
                        cPhysList.Add("", "Xslt2")
                        cList.Add(XmlData(index).Xslt2, "Xslt2")
                    Else
                        cPhysList.Add(Replace(XmlData(index).PhysicalPath & XmlData(index).Xslt2, "/", "\"), "Xslt2")
                        cList.Add(XmlData(index).LogicalPath & XmlData(index).Xslt2, "Xslt2")
                    End If
                Else
                    cPhysList.Add("", "Xslt2")
                    cList.Add("", "Xslt2")
                End If
                If (XmlData(index).Xslt3.Length > 0) Then
                    If (pIsHttpAddress(XmlData(index).Xslt3) = True) Then
                        cPhysList.Add("", "Xslt3")
                        cList.Add(XmlData(index).Xslt3, "Xslt3")
                    Else
                        cPhysList.Add(Replace(XmlData(index).PhysicalPath & XmlData(index).Xslt3, "/", "\"), "Xslt3")
                        cList.Add(XmlData(index).LogicalPath & XmlData(index).Xslt3, "Xslt3")
                    End If
                Else
                    cPhysList.Add("", "Xslt3")
                    cList.Add("", "Xslt3")
                End If
                If (XmlData(index).Xslt4.Length > 0) Then
                    If (pIsHttpAddress(XmlData(index).Xslt4) = True) Then
                        cPhysList.Add("", "Xslt4")
                        cList.Add(XmlData(index).Xslt4, "Xslt4")
                    Else
                        cPhysList.Add(Replace(XmlData(index).PhysicalPath & XmlData(index).Xslt4, "/", "\"), "Xslt4")
                        cList.Add(XmlData(index).LogicalPath & XmlData(index).Xslt4, "Xslt4")
                    End If
                Else
                    cPhysList.Add("", "Xslt4")
                    cList.Add("", "Xslt4")
                End If
                If (XmlData(index).Xslt5.Length > 0) Then
                    If (pIsHttpAddress(XmlData(index).Xslt5) = True) Then
                        cPhysList.Add("", "Xslt5")
                        cList.Add(XmlData(index).Xslt5, "Xslt5")
                    Else
                        cPhysList.Add(Replace(XmlData(index).PhysicalPath & XmlData(index).Xslt5, "/", "\"), "Xslt5")
                        cList.Add(XmlData(index).LogicalPath & XmlData(index).Xslt5, "Xslt5")
                    End If
                Else
                    cPhysList.Add("", "Xslt5")
                    cList.Add("", "Xslt5")
                End If
                If (XmlData(index).XmlSchema.Length > 0) Then
                    If (pIsHttpAddress(XmlData(index).XmlSchema) = True) Then
                        cPhysList.Add("", "XmlSchema")
                        cList.Add(XmlData(index).XmlSchema, "XmlSchema")
                    Else
                        cPhysList.Add(Replace(XmlData(index).PhysicalPath & XmlData(index).XmlSchema, "/", "\"), "XmlSchema")
                        cList.Add(XmlData(index).LogicalPath & XmlData(index).XmlSchema, "XmlSchema")
                    End If
                Else
                    cPhysList.Add("", "XmlSchema")
                    cList.Add("", "XmlSchema")
                End If
                ' The namespace is copied unchanged into both collections so both keep the same
                ' set of keys.
                cPhysList.Add(XmlData(index).XmlNameSpace, "XmlNameSpace")
                cList.Add(XmlData(index).XmlNameSpace, "XmlNameSpace")

                If (XmlData(index).XmlAdvConfig.Length > 0) Then
                    If (pIsHttpAddress(XmlData(index).XmlAdvConfig) = True) Then
                        cPhysList.Add("", "XmlAdvConfig")
                        cList.Add(XmlData(index).XmlAdvConfig, "XmlAdvConfig")
                    Else
                        cPhysList.Add(Replace(XmlData(index).PhysicalPath & XmlData(index).XmlAdvConfig, "/", "\"), "XmlAdvConfig")
                        cList.Add(XmlData(index).LogicalPath & XmlData(index).XmlAdvConfig, "XmlAdvConfig")
                    End If
                Else
                    cPhysList.Add("", "XmlAdvConfig")
                    cList.Add("", "XmlAdvConfig")
                End If
                XmlData(index).PhysPathComplete = cPhysList
                XmlData(index).LogicalPathComplete = cList
            Next
        Catch ex As Exception
            ' Errors are passed to EkException.ThrowException rather than rethrown directly.
            EkException.ThrowException(ex)
            Return XmlData
        Finally
            cList = Nothing
            cPhysList = Nothing
        End Try
        Return XmlData
    End Function

    ''' <summary>
    ''' Joins two path parts with exactly one delimiter between them. Only one trailing delimiter is
    ''' trimmed from Path1. Example: ("C:\a\", "\b.xsl", "\") gives "C:\a" &amp; "\b.xsl" =
    ''' "C:\a\b.xsl", and ("/x", "y.xsl", "/") gives "/x/y.xsl". An empty Path1 with a relative
    ''' Path2 "b" gives "\b".
    ''' </summary>
    Private Function ConcatPath(ByVal Path1 As String, ByVal Path2 As String, ByVal Delimiter As String) As String
        If (Path1.EndsWith(Delimiter)) Then
            Path1 = Path1.Substring(0, Path1.Length - 1)
        End If
        If (Path2.StartsWith(Delimiter)) Then
            Return (Path1 + Path2)
        End If

        Return (Path1 + Delimiter + Path2)
    End Function

    ''' <summary>
    ''' Private helper function.
    ''' Adds the complete XML paths for the specified Name to the physical and logical path collections.
    ''' </summary>
    ''' <param name="Name">AS STRING, Xslt name to Update</param>
    ''' <param name="XmlData">AS Collection, the collection to read the Xslt file name from</param>
    ''' <param name="sPhysicalPath">AS STRING, the physical path to this collection of xslt files.</param>
    ''' <param name="cPhysical">AS Collection, the collection of physical paths of Xslt files.</param>
    ''' <param name="sLogicalPath">AS STRING, the Logical path to this collection of xslt files.</param>
    ''' <param name="cLogical">AS Collection, the collection of logical paths of Xslt files.</param>
    Private Sub pCompleteXmlPath(ByVal Name As String, ByVal XmlData As Collection, ByVal sPhysicalPath As String, _
                                ByVal cPhysical As Collection, _
                                ByVal sLogicalPath As String, _
                                ByVal cLogical As Collection)

        ' Adds exactly one entry under Name to each collection in every branch, so the two
        ' collections always stay aligned. A missing key and an empty value both give "".
        If EkFunctions.DoesKeyExist(XmlData, Name) Then
            Dim path As String = XmlData.Item(Name)
            If Len(path) > 0 Then
                If (pIsHttpAddress(path) = True) Then
                    cPhysical.Add("", Name)
                    cLogical.Add(path, Name)
                Else
                    ' Uses ConcatPath here, unlike the array version, so a base path with or
                    ' without a trailing separator gives the same result. sPhysicalPath must
                    ' already use backslashes, which pCompleteXmlPaths ensures.
                    cPhysical.Add(ConcatPath(sPhysicalPath, Replace(path, "/", "\"), "\"), Name)
                    cLogical.Add(ConcatPath(sLogicalPath, path, "/"), Name)
                End If
            Else
                cPhysical.Add("", Name)
                cLogical.Add("", Name)
            End If
        Else
            cPhysical.Add("", Name)
            cLogical.Add("", Name)
        End If
    End Sub
    ''' <summary>
    ''' Private helper function.
    ''' Updates the XmlData collection with the Complete XML paths for the Stylesheets.
    ''' </summary>
    ''' <param name="XmlData">AS Collection, the collection to update by ref.</param>
    Private Function pCompleteXmlPaths(ByRef XmlData As Collection) As Boolean
        ' These collections become members of XmlData. Setting the local names to Nothing in
        ' Finally does not discard them.
        Dim cList As New Collection
        Dim cPhysList As New Collection

        Try
            ' An empty collection returns False and leaves XmlData untouched. This is the only
            ' path that returns False without an exception.
            If XmlData.Count = 0 Then
                pCompleteXmlPaths = False
                cList = Nothing
                cPhysList = Nothing
                Exit Function
            End If
            ' PhysicalPath, LogicalPath and later XmlNameSpace must exist as keys. Reading a
            ' missing key from a VB Collection throws, and the error goes to the handler below.
            Dim sPhysicalPath As String = Replace(CType(XmlData("PhysicalPath"), String), "/", "\")
            Dim sLogicalPath As String = CStr(XmlData("LogicalPath"))

            ' The keys are added in the same order as the array version, so both shapes list the
            ' same names.
            pCompleteXmlPath("EditXslt", XmlData, sPhysicalPath, cPhysList, sLogicalPath, cList)
            pCompleteXmlPath("SaveXslt", XmlData, sPhysicalPath, cPhysList, sLogicalPath, cList)
            pCompleteXmlPath("Xslt1", XmlData, sPhysicalPath, cPhysList, sLogicalPath, cList)
            pCompleteXmlPath("Xslt2", XmlData, sPhysicalPath, cPhysList, sLogicalPath, cList)
            pCompleteXmlPath("Xslt3", XmlData, sPhysicalPath, cPhysList, sLogicalPath, cList)
            pCompleteXmlPath("Xslt4", XmlData, sPhysicalPath, cPhysList, sLogicalPath, cList)
            pCompleteXmlPath("Xslt5", XmlData, sPhysicalPath, cPhysList, sLogicalPath, cList)
            pCompleteXmlPath("XmlSchema", XmlData, sPhysicalPath, cPhysList, sLogicalPath, cList)
            cPhysList.Add(XmlData("XmlNameSpace"), "XmlNameSpace")
            cList.Add(XmlData("XmlNameSpace"), "XmlNameSpace")
            pCompleteXmlPath("XmlAdvConfig", XmlData, sPhysicalPath, cPhysList, sLogicalPath, cList)
            ' Collection.Add rejects a key that already exists, so calling this twice on the same
            ' collection fails here after the path work is done.
            XmlData.Add(cPhysList, "PhysPathComplete")
            XmlData.Add(cList, "LogicalPathComplete")
            pCompleteXmlPaths = True
        Catch ex As Exception
            EkException.ThrowException(ex)
            Exit Function
        Finally
            cList = Nothing
            cPhysList = Nothing
        End Try
    End Function

    Private Function pIsHttpAddress(ByRef Uri As String) As Boolean

        If ((LCase(Left(Uri, 7)) <> "http://") And (LCase(Left(Uri, 8)) <> "https://")) Then
            pIsHttpAddress = False
        Else
            pIsHttpAddress = True
        End If

    End Function

#End Region

#Region "Notification Email"

    ''' <summary>
    ''' Sends the given status text and subject to every user in the group with ID 1, one message
    ''' per user through peMailUserMessage. It returns False on the normal path.
    ''' </summary>
    Public Function ErrStatusToAdminGroup(ByVal status As String, ByVal subject As String) As Boolean
        Dim userRW As New DataIO.EkUserRW(m_RequestInfo)
        Dim mRecordset As Collection = Nothing
        Dim RecordSet2 As Collection = Nothing
        Try
            ' Only a logged-in caller may send. Anyone else gets the localized permission message
            ' as an exception before any user lookup.
            If Me.IsAllowed(0, 0, "users", "IsLoggedIn", 0) = False Then
                Throw (New Exception(Me.GetMessage("com: user does not have permission")))
            End If
            Dim contentRW As New DataIO.EkContentRW(m_RequestInfo)
            mRecordset = userRW.GetUsersByGroupv2_0(1, "")
            If mRecordset.Count <> 0 Then
                ' Each item is a per-user Collection; only its UserID entry is used.
                For Each RecordSet2 In mRecordset
                    peMailUserMessage(RecordSet2.Item("UserID"), status, subject)
                Next
            End If
            ErrStatusToAdminGroup = False
        Catch ex As Exception
            EkException.ThrowException(ex)
            Exit Function
        Finally
            mRecordset = Nothing
            RecordSet2 = Nothing
        End Try
    End Function
#End Region

#Region "FolderPath"

    ''' <summary>
    ''' Returns the folder path from the data layer. Any failure is rethrown as a plain Exception
    ''' that carries only the original message, so callers cannot catch the original exception type.
    ''' </summary>
    Public Function GetFolderPath(ByVal FolderId As Long) As String
        Dim strPath As String = ""
        Try
            Dim contentApiRW As DataIO.EkContentRW = New DataIO.EkContentRW(m_RequestInfo)
            strPath = contentApiRW.GetFolderPath(FolderId)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally

        End Try
        Return (strPath)
    End Function

    ''' <summary>
    ''' Same wrapping as GetFolderPath, but the data layer returns the folder's ID path instead of
    ''' its name path.
    ''' </summary>
    Public Function GetFolderIdPath(ByVal FolderId As Long) As String
        Dim strPath As String = ""
        Try
            Dim contentApiRW As DataIO.EkContentRW = New DataIO.EkContentRW(m_RequestInfo)
            strPath = contentApiRW.GetFolderIdPath(FolderId)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally

        End Try
        Return (strPath)
    End Function

    ''' <summary>
    ''' Reverse lookup from a folder path to its ID. The local starts at 0, but any data-layer
    ''' failure is rethrown, so 0 is returned only if the data layer itself returns it.
    ''' </summary>
    Public Function GetFolderID(ByVal FolderPath As String) As Long
        Dim lngFolderID As Long = 0
        Try
            Dim contentApiRW As DataIO.EkContentRW = New DataIO.EkContentRW(m_RequestInfo)
            lngFolderID = contentApiRW.GetFolderId(FolderPath)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally

        End Try
        Return (lngFolderID)
    End Function
#End Region

#Region "Get Active Submenu Id"
    ''' <summary>
    ''' -1 is the starting value. The data layer's answer replaces it before the Finally block
    ''' copies it into the function result.
    ''' </summary>
    Public Function GetActiveSubmenuId(ByVal MenuId As Long, ByVal ContentId As Long) As Long
        Dim lngActiveMenuId As Long = -1

        Try
            Dim contentApiRW As DataIO.EkContentRW = New DataIO.EkContentRW(m_RequestInfo)
            lngActiveMenuId = contentApiRW.GetActiveSubmenuId(MenuId, ContentId)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        Finally
            ' The result is assigned in Finally, so it is set even when the Catch rethrows. The
            ' new exception still reaches the caller, though.
            GetActiveSubmenuId = lngActiveMenuId
        End Try
    End Function
#End Region

#Region "Quicklink"
    ''' <summary>
    ''' Builds the URL of a form item. It prefers a "forms" library entry for the content in that
    ''' folder, and falls back to the folder's template with an ekfrm parameter. The result starts
    ''' as "", so that is what remains if the lookup fails and ThrowException returns.
    ''' </summary>
    Public Function GetContentFormlink(ByVal contId As Long, ByVal FolderId As Long) As String
        Dim mRecordset As Collection
        Dim LinkUnique As String, num As String
        Dim tDataRW As DataIO.EkContentRW
        Dim t As TemplateData = Nothing
        GetContentFormlink = ""
        Try
            tDataRW = New DataIO.EkContentRW(m_RequestInfo)
            mRecordset = tDataRW.GetLibItemByContentAndParentv2_0("forms", contId, FolderId)
            If (mRecordset.Count() <> 0) Then
                ' VB Collections are 1-based, so item 1 is the first matching library record.
                GetContentFormlink = Me.AppendSitePathToFile(mRecordset(1).Item("LibraryFilename"))
            Else
                t = tDataRW.GetTemplateByFolderId(FolderId)
                LinkUnique = Me.AppendSitePathToFile(t.FileName)
                ' The separator depends on whether the template URL already has a query string.
                ' Template "form.aspx?x=1" and content 42 give "…form.aspx?x=1&ekfrm=42", and
                ' "form.aspx" gives "…form.aspx?ekfrm=42".
                If (InStr(LinkUnique, "?") > 0) Then
                    num = "&"
                Else
                    num = "?"
                End If
                GetContentFormlink = LinkUnique & num & "ekfrm=" & contId
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            tDataRW = Nothing
            mRecordset = Nothing
            t = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Get the image or link quicklink for an item.
    ''' When opening an asset, use the asset's "advanced" link.
    ''' </summary>
    ''' <param name="contId">The item's ID.</param>
    ''' <param name="folderID">The folder where it lives.</param>
    ''' <returns>The url required to display this asset.</returns>
    Public Function GetContentQlink(ByVal contId As Long, ByVal folderID As Long) As String
        Dim mRecordset As Collection
        Dim LinkUnique As String, num As String
        Dim tDataRW As DataIO.EkContentRW
        Dim t As TemplateData = Nothing
        Dim returnValue As String = Nothing
        Try
            tDataRW = New DataIO.EkContentRW(m_RequestInfo)
            ' Searches both the quicklinks and images library types for this content in this
            ' folder.
            mRecordset = tDataRW.GetLibItemByContentAndParentv2_0("quicklinks,images", contId, folderID)
            If (mRecordset.Count() <> 0) Then
                ' The ContentType key is checked first because not every library record carries
                ' it. Only records of type Assets use the asset quicklink built from the
                ' application path, content ID and current language.
                If EkFunctions.DoesKeyExist(mRecordset(1), "ContentType") AndAlso mRecordset(1)("ContentType") = ContentType.Assets Then
                    LinkUnique = EkFunctions.GetAssetQuickLink(m_RequestInfo.ApplicationPath, contId, m_RequestInfo.ContentLanguage)
                Else
                    ' Just get the image or link quicklink.
                    LinkUnique = Me.AppendSitePathToFile(mRecordset(1).Item("LibraryFilename"))
                End If
                returnValue = LinkUnique
            Else
                ' With no library record, the folder's template is used with an id parameter,
                ' following the same ? or & rule as GetContentFormlink. Content 7 on template
                ' "page.aspx" gives "…page.aspx?id=7".
                t = tDataRW.GetTemplateByFolderId(folderID)
                LinkUnique = Me.AppendSitePathToFile(t.FileName)
                If (InStr(LinkUnique, "?") > 0) Then
                    num = "&"
                Else
                    num = "?"
                End If
                returnValue = LinkUnique & num & "id=" & contId
                t = Nothing
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            mRecordset = Nothing
        End Try
        Return returnValue
    End Function
#End Region


#Region "Get Extra Editor Qty"

    ''' <summary>
    ''' Creates a new EkSite on each call and returns its CMSGetStatus text. GetExtraEditorLics
    ''' calls it once per module license.
    ''' </summary>
    Private Function GetVarStatus() As String
        Dim ekSite As New Jallavik.Cms.Site.EkSite(m_RequestInfo)
        Dim VarStatus As String

        VarStatus = ekSite.CMSGetStatus()
        GetVarStatus = VarStatus
    End Function

    Private Function GetExtraEditorLics(ByVal ModuleLicenses As String, ByVal EditorLicenses As String) As String
        'this function will compare the Modules and check if they have the
        'correct level of users for the Editors license
        'if so the license will be returned in the list
        Dim EditorLic As New Cms.License.EkLicenses
        ' One EkLicenses object is reused for every module key. Its Licenses, ServerName and
        ' VarStatus are reset on each pass, while the type and coefficients set below stay fixed.
        Dim ModuleLic As New Cms.License.EkLicenses
        Dim aModuleLicenses() As String
        Dim sitemgr As DataIO.EkUserRW
        Dim iTotalUsers As Integer
        Dim i As Long

        GetExtraEditorLics = ""

        Try

            ' Input is a comma-separated list of module license keys. Each key is tested on its
            ' own against the editor license and the site's user count.
            aModuleLicenses = Split(ModuleLicenses, ",")
            ModuleLic.LicenseType = Cms.License.LicenseType.MEDIR
            ' The same fixed coefficient string is used for both the normal and the trial check.
            ModuleLic.Coefficients = 7 & " " & 56 & " " & 22
            ModuleLic.TrialCoefficients = 7 & " " & 56 & " " & 22
            EditorLic.Licenses = EditorLicenses
            sitemgr = New DataIO.EkUserRW(m_RequestInfo)
            ' The total user count is read once, before the loop, and used for every key.
            iTotalUsers = sitemgr.GetTotalUsersNumberV4

            For i = LBound(aModuleLicenses) To UBound(aModuleLicenses)
                ModuleLic.Licenses = aModuleLicenses(i)
                ModuleLic.ServerName = RequestInformation.HostUrl
                ModuleLic.VarStatus = GetVarStatus()

                ' A key passes only if it validates and at least one of these holds: its max users
                ' is at least the editor license's, which must not be -2; its max users equals -2;
                ' or its max users covers the current total users.
                If ((ModuleLic.ValidLic = True) _
                AndAlso ((ModuleLic.GetMaxUsers() >= EditorLic.GetMaxUsers() And (EditorLic.GetMaxUsers() <> -2)) _
                    Or (ModuleLic.GetMaxUsers() = -2) _
                    Or (ModuleLic.GetMaxUsers() >= iTotalUsers And (ModuleLic.GetMaxUsers() >= iTotalUsers)))) Then
                    ' Passing keys are appended with a trailing comma.
                    GetExtraEditorLics &= aModuleLicenses(i) & ","
                End If

            Next
            ' The trailing comma is trimmed, so passing keys "A" and "C" from "A,B,C" give "A,C".
            ' If nothing passes, the result is "".
            If (Len(GetExtraEditorLics) > 0) Then GetExtraEditorLics = Left(GetExtraEditorLics, Len(GetExtraEditorLics) - 1)

        Catch ex As Exception
            'the license didn't pass validation so nothing is added, and we get on with our business
        End Try

    End Function

#End Region

#Region "XmlPackage Update"
    ''' <summary>
    ''' Saves a Content Designer package for an XML configuration. The caller must supply
    ''' XmlCollectionID, Package, displayXslt and DesignStylesheet. FieldList is optional.
    ''' </summary>
    Public Function UpdatexmlCollectionPackage(ByVal Package As Collection, ByVal UserID As Long) As Boolean
        Try
            Dim XmlCollectionId As Long = Package("XmlCollectionID")
            Dim pPackage As String = Package("Package")
            Dim displayXslt As String = Package("displayXslt")
            Dim DesignStylesheet As String = Package("DesignStylesheet")
            Dim FieldList As String
            If (EkFunctions.DoesKeyExist(Package, "FieldList")) Then
                FieldList = Package("FieldList")
            Else
                ' Without a supplied field list, one is derived in two XSLT passes.
                ' unpackageDesign.xslt runs on the package, then DesignToFieldList.xslt runs on
                ' that output. Both files come from ContentDesigner under the physical application
                ' path.
                Dim cms_ContDesignPath As String = EkFunctions.QualifyURL(m_RequestInfo.PhysicalAppPath, "ContentDesigner/")
                FieldList = EkXml.XSLTransform(EkXml.XSLTransform(pPackage, EkFunctions.QualifyURL(cms_ContDesignPath, "unpackageDesign.xslt"), True, False, Nothing, False, Nothing), EkFunctions.QualifyURL(cms_ContDesignPath, "DesignToFieldList.xslt"), True, False, Nothing, False, Nothing)
            End If
            Dim pRW As New DataIO.EkContentRW(m_RequestInfo)
            ' The data layer's boolean result becomes the function result.
            UpdatexmlCollectionPackage = pRW.UpdateXmlPackage(XmlCollectionId, pPackage, displayXslt, DesignStylesheet, FieldList)
        Catch ex As Exception
            EkException.ThrowException(ex)
            Exit Function
        Finally
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Copies an existing XML configuration under a new, unused title and returns the new
    ''' configuration ID. The copy's description is reset to note which configuration it came from.
    ''' </summary>
    Public Function RelicateXmlConfiguration(ByVal InheritXmlID As Long, ByVal newTitle As String) As Long
        Dim pRW As DataIO.EkContentRW = Nothing
        Dim cList As Collection = Nothing
        Dim item As Collection = Nothing
        Dim packageXsl As String = ""
        Dim displayXslt As String = ""
        Dim fieldList As String = ""
        Dim insertedId As Long = 0
        Try
            ' Only folder administrators or members of the AssetManager role may copy.
            If Not (IsAllowed(0, 0, "folder", "IsAdmin", 0) OrElse IsARoleMember(EkEnumeration.CmsRoleIds.AssetManager, m_RequestInfo.CallerId, False)) Then
                Throw New Exception(Me.GetMessage("com: user does not have permission"))
            End If
            pRW = New DataIO.EkContentRW(m_RequestInfo)
            cList = pRW.GetAllXmlConfigurations("title")
            If cList.Count <> 0 Then
                For Each item In cList
                    ' Titles are compared with =, across every existing configuration, before
                    ' anything is written. A match stops the copy with an exception.
                    If newTitle = item("CollectionTitle") Then
                        Throw New Exception("There is already an xml configuration with this title")
                    End If
                Next
            End If
            item = Nothing

            item = pRW.GetXmlConfiguration(InheritXmlID)
            ' Collection values cannot be replaced in place, so each changed key is removed and
            ' re-added. Remove throws if CollectionDescription or CollectionTitle is missing.
            item.Remove("CollectionDescription")
            ' The description is built before CollectionTitle is replaced, so it names the source
            ' configuration's title, not the new one.
            item.Add("This configuration was derived from " & item("CollectionTitle"), "CollectionDescription")
            item.Remove("CollectionTitle")
            item.Add(newTitle, "CollectionTitle")
            packageXsl = item("PackageXslt")
            displayXslt = item("PackageDisplayXslt")
            fieldList = item("FieldList")

            ' The package is saved as a separate step after the insert because it needs the newly
            ' created ID.
            insertedId = pRW.AddXmlConfigurationV40(item)
            ' Len returns a number, and any nonzero length counts as True. So the package update
            ' runs only when the source had package XSLT.
            If Len(packageXsl) Then
                pRW.UpdateXmlPackage(insertedId, packageXsl, displayXslt, item("DesignStyleSheet"), fieldList)
            End If
            ' The XML index update runs for the new ID whether or not a package was copied.
            pRW.OnAfterUpdateXmlIndex(insertedId, Nothing)
            Return insertedId
        Catch ex As Exception
            EkException.ThrowException(ex)

        Finally
            pRW = Nothing
            cList = Nothing
            item = Nothing
        End Try
    End Function

End Class
