' Extends the partial CommonApi class with several groups of helpers: mapping XML configuration
' xpaths to index field names, checking role membership, deciding admin status, tracking visitors
' through cookies, fetching calendar output and rewriting blog quick links. The user-scoped role
' checks resolve the user through GetUserId, which falls back to the current request's user when
' given zero, and treat a non-positive id as no membership. IsAdmin caches its answer in the
' InProc session keys "IsInitAdminCommon" and "IsAdminCommon", which ClearIsAdmin resets. The four
' IsARoleMember overloads consult IsAdmin before asking EkContentRef. UpdateBlogQuickLink reads
' parameter names through GetCustomValue and strips separators with TrimStart. Most methods pass
' errors to EkException.ThrowException, while the visitor and calendar helpers catch errors and
' return empty or message text.
Imports System.Web
Imports System.Web.UI
Imports System.Web.SessionState
Imports System.Xml
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.Site
Imports Jallavik.Cms.Organization
Imports Jallavik.Cms.Framework.Organization
Imports Jallavik.Cms.Framework.User
Imports Jallavik.Cms.Framework.Content
Imports Jallavik.Cms.Framework.Core
Imports Jallavik.Cms.Framework.Context
Imports Jallavik.Cms.Framework.Navigation
Imports Jallavik.Cms.Framework.Settings.Display
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.BusinessObjects
Imports Jallavik.Cms.User
Imports Jallavik.Cms.Library.MIME
Imports Jallavik.Cms.Framework.Settings
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Framework.Settings.Sites

Partial Public Class CommonApi
    Inherits CommonApiBase
    Implements IRequestInfoProvider
#Region "public methods"

    ''' <summary>
    ''' Builds the configuration's field list and returns the name of the first field whose xpath
    ''' attribute equals the given xpath exactly, with a case-sensitive comparison. If the
    ''' normalized xpath differs from that name, it returns the normalized xpath with slashes turned
    ''' into underscores instead. For example, "/root/item/title/text()" becomes "item/title/text";
    ''' against a field named "Title" the result is "item_title_text". An empty field list or no
    ''' matching field yields "".
    ''' </summary>
    Public Function GetFieldNameForXPath(ByVal XmlConfigID As Long, ByVal xpath As String) As String
        Dim fieldName As String
        Dim api As New ContentAPI()

        Try
            Dim config As XmlConfigData = api.GetXmlConfiguration(XmlConfigID)

            ' Both stylesheets are resolved from the ContentDesigner folder under the
            ' application's physical path.
            Dim designPath As String = EkFunctions.QualifyURL(Me.RequestInformationRef.PhysicalAppPath, "ContentDesigner/")

            ' The inner transform unpacks the design from PackageXslt, and the outer one turns it
            ' into the field list XML that is searched below.
            Dim fieldlist As String = EkXml.XSLTransform(EkXml.XSLTransform(config.PackageXslt, EkFunctions.QualifyURL(designPath, "unpackageDesign.xslt"), True, False, Nothing, False, Nothing), EkFunctions.QualifyURL(designPath, "DesignToFieldList.xslt"), True, False, Nothing, False, Nothing)

            Dim fieldNode As XmlNode
            fieldName = ""
            If (Len(fieldlist) > 0) Then
                Dim dataXML As New XmlDocument()
                dataXML.LoadXml(fieldlist)
                fieldNode = Nothing
                ' Fields without an xpath attribute are skipped, and the loop stops at the first
                ' match, so later fields with the same xpath are never considered.
                For Each candidate As XmlNode In dataXML.SelectNodes("/fieldlist/field")
                    Dim xpathAttribute As XmlAttribute = candidate.Attributes("xpath")
                    If xpathAttribute IsNot Nothing AndAlso xpathAttribute.Value = xpath Then
                        fieldNode = candidate
                        Exit For
                    End If
                Next
                If fieldNode IsNot Nothing Then
                    ' The matched field must carry a name attribute; the value read here is the
                    ' default result.
                    fieldName = fieldNode.Attributes("name").Value

                    Dim copyXpath As String = xpath

                    ' The case test trims and lowercases, so " /ROOT/text() " also keeps the
                    ' configured name.
                    Select Case copyXpath.ToString.Trim.ToLower
                        Case "/root/text()"
                            'don't replace anything because the root index consists of all the text contained within its children (including images).
                        Case Else
                            ' Every occurrence of "/root" is removed, not only the leading one.
                            copyXpath = copyXpath.Replace("/root", String.Empty) 'remove /root 
                            If copyXpath.StartsWith("/") Then copyXpath = copyXpath.Remove(0, 1) 'remove leading / 
                            copyXpath = copyXpath.Replace("/a/@href", String.Empty) 'replace children nodes which are non-searchable
                            copyXpath = copyXpath.Replace("/a/text()", String.Empty) 'replace children nodes which are non-searchable
                            copyXpath = copyXpath.Replace("/img/@alt", String.Empty) 'replace children nodes which are non-searchable
                            copyXpath = copyXpath.Replace("/img/@src", String.Empty) 'replace children nodes which are non-searchable
                            ' Any attribute marker left after the specific patterns above is
                            ' dropped, so "item/@id" becomes "item/id".
                            If copyXpath.Contains("@") Then
                                copyXpath = copyXpath.Replace("@", String.Empty) 'replace @ for attributes - such as alt, src, href
                            End If
                            ' "/text()" is handled before bare "text()" so that both a child text
                            ' node and a path consisting of only "text()" end up as "text".
                            copyXpath = copyXpath.Replace("/text()", "/text") 'correct forward slash node, if it's a self-referencing text-only node
                            copyXpath = copyXpath.Replace("text()", "text") 'correct self-referencing text-only node
                            ' The match ignores case and surrounding whitespace; when the
                            ' normalized path equals the name, the configured name is kept.
                            If Not copyXpath.Trim.ToLower = fieldName.Trim.ToLower Then ' if it doesn't match return - sans all the node garbage - then its not the right field & likely multiple fields are mapped to the same field
                                fieldName = copyXpath.Replace("/", "_") 'to support historical solr indexes - converts to what fieldname once was
                            End If
                    End Select
                End If
            End If

        Catch ex As Exception
            ' Failures from the configuration lookup, the transforms or XML parsing reach the
            ' caller.
            Throw ex
        End Try

        Return (fieldName)
    End Function

    ''' <summary>
    ''' Retrieves a dynamic field name's associated its underlying path list for a given Content Block XML Configuration ID.
    ''' </summary>
    ''' <param name="XmlConfigID"></param>
    Public Function GetFieldListXML(ByVal XmlConfigID As Long) As XmlDocument
        ' Produces the same field list document that GetFieldNameForXPath searches, using the same
        ' two transforms, but returns the whole document.
        Dim api As New ContentAPI()

        Try

            Dim config As XmlConfigData = api.GetXmlConfiguration(XmlConfigID)

            ' A missing configuration returns Nothing rather than raising an error.
            If Not (config Is Nothing) Then

                Dim designPath As String = EkFunctions.QualifyURL(Me.RequestInformationRef.PhysicalAppPath, "ContentDesigner/")

                Dim fieldlist As String = EkXml.XSLTransform(EkXml.XSLTransform(config.PackageXslt, EkFunctions.QualifyURL(designPath, "unpackageDesign.xslt"), True, False, Nothing, False, Nothing), EkFunctions.QualifyURL(designPath, "DesignToFieldList.xslt"), True, False, Nothing, False, Nothing)

                ' An empty transform result also returns Nothing, so callers must check for
                ' Nothing before reading the document.
                If (Len(fieldlist) > 0) Then
                    Dim dataXML As New XmlDocument()

                    dataXML.LoadXml(fieldlist)

                    Return dataXML
                Else
                    Return Nothing
                End If

            Else
                Return Nothing
            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Public ReadOnly Property TreeModel As Integer
        Get
            Return Me.m_RequestInformation.TreeModel
        End Get
    End Property

    ''' <summary>
    ''' Randomize reseeds from the system timer on each call, and Rnd lies in [0, 1), so a positive
    ''' argument gives a value from 1 to intHighestNumber. For example, 10 with Rnd 0.95 gives
    ''' Int(9.5) + 1 = 10. An argument of 0 always gives 1.
    ''' </summary>
    Public Function RandomNumber(ByVal intHighestNumber As Long) As Long
        Randomize()
        Dim result As Long = CLng(Int(Rnd() * intHighestNumber) + 1)
        Return result
    End Function

    ''' <summary>
    ''' Checks the current user. Passing 0 to GetUserId makes it fall back to the request's user; an
    ''' anonymous result of 0 returns False without any lookup.
    ''' </summary>
    Public Function IsARoleMember(ByVal RoleId As Long) As Boolean
        Dim _IsRoleMember As Boolean = False
        Dim nUserId As Long = 0
        'Returns TRUE if the current user is a member of the specified role
        Try
            nUserId = GetUserId(nUserId)
            If (nUserId > 0) Then
                ' Delegates to the three-argument overload, so the admin shortcut there applies
                ' here too.
                _IsRoleMember = Me.IsARoleMember(RoleId, nUserId, False) 'group-flag is false.
            Else
                _IsRoleMember = False
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (_IsRoleMember)
    End Function

    ''' <summary>
    ''' Same flow as the Long overload, but it routes to the enum-typed three-argument overload.
    ''' </summary>
    Public Function IsARoleMember(ByVal RoleId As EkEnumeration.CmsRoleIds) As Boolean
        Dim _IsRoleMember As Boolean = False
        Dim nUserId As Long = 0
        'Returns TRUE if the current user is a member of the specified role
        Try
            nUserId = GetUserId(nUserId)
            If (nUserId > 0) Then
                _IsRoleMember = Me.IsARoleMember(RoleId, nUserId, False) 'group-flag is false.
            Else
                _IsRoleMember = False
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (_IsRoleMember)
    End Function

    ''' <summary>
    ''' The shortcut grants membership when the caller of this request is an admin and nUserId
    ''' belongs to the Public group. IsAdmin judges the current caller, not nUserId, and may write
    ''' its session cache. In every other case EkContentRef decides, with GroupFlag passed through
    ''' unchanged.
    ''' </summary>
    Public Function IsARoleMember(ByVal RoleId As Long, ByVal nUserId As Long, Optional ByVal GroupFlag As Boolean = False) As Boolean
        Dim _IsRoleMember As Boolean = False
        Dim _UserAPI As New UserAPI
        'Returns TRUE if the specified user is a member of the specified role
        Try
            If (IsAdmin() AndAlso _UserAPI.IsAGroupMember(nUserId, EkEnumeration.CmsUserGroupIds.[Public])) Then
                _IsRoleMember = True
            Else
                _IsRoleMember = EkContentRef.IsARoleMember(RoleId, nUserId, GroupFlag)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (_IsRoleMember)
    End Function

    ''' <summary>
    ''' Mirrors the Long overload for enum role ids, with the same admin and Public group shortcut.
    ''' </summary>
    Public Function IsARoleMember(ByVal RoleId As EkEnumeration.CmsRoleIds, ByVal nUserId As Long, Optional ByVal GroupFlag As Boolean = False) As Boolean
        Dim _IsRoleMember As Boolean = False
        Dim _UserAPI As New UserAPI
        'Returns TRUE if the specified user is a member of the specified role
        Try
            If (IsAdmin() AndAlso _UserAPI.IsAGroupMember(nUserId, EkEnumeration.CmsUserGroupIds.[Public])) Then
                _IsRoleMember = True
            Else
                _IsRoleMember = EkContentRef.IsARoleMember(RoleId, nUserId, GroupFlag)
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return (_IsRoleMember)
    End Function

    ''' <summary>
    ''' Unlike IsARoleMember, this has no admin shortcut, and the answer comes straight from
    ''' EkContentRef for the given folder. A zero nUserId means the current user; a non-positive
    ''' resolved id returns False.
    ''' </summary>
    Public Function IsARoleMemberForFolder(ByVal RoleId As Long, ByVal FolderId As Long, Optional ByVal nUserId As Long = 0, Optional ByVal GroupFlag As Boolean = False) As Boolean
        Dim bResult As Boolean = False
        Try
            nUserId = GetUserId(nUserId)
            If (nUserId > 0) Then
                bResult = EkContentRef.IsARoleMemberForFolder(RoleId, FolderId, nUserId, GroupFlag)
            Else
                Return (False)
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            IsARoleMemberForFolder = bResult
        End Try
    End Function

    ''' <summary>
    ''' Content-scoped counterpart of IsARoleMemberForFolder, with the same user resolution and the
    ''' same False result for a non-positive user.
    ''' </summary>
    Public Function IsARoleMemberForContent(ByVal RoleId As Long, ByVal ContentId As Long, Optional ByVal nUserId As Long = 0, Optional ByVal GroupFlag As Boolean = False) As Boolean
        Dim bResult As Boolean = False
        Try
            nUserId = GetUserId(nUserId)
            If (nUserId > 0) Then
                bResult = EkContentRef.IsARoleMemberForContent(RoleId, ContentId, nUserId, GroupFlag)
            Else
                Return (False)
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            IsARoleMemberForContent = bResult
        End Try
    End Function

    ''' <summary>
    ''' Fixes the role to FolderUserAdmin and leaves user resolution to IsARoleMemberForFolder.
    ''' </summary>
    Public Function IsARoleMemberForFolder_FolderUserAdmin(ByVal FolderId As Long, Optional ByVal nUserId As Long = 0, Optional ByVal GroupFlag As Boolean = False) As Boolean
        Return IsARoleMemberForFolder(EkEnumeration.CmsRoleIds.FolderUserAdmin, FolderId, nUserId, GroupFlag)
    End Function

    ''' <summary>
    ''' Fixes the role to FolderUserAdmin for a content item.
    ''' </summary>
    Public Function IsARoleMemberForContent_FolderUserAdmin(ByVal ContentId As Long, Optional ByVal nUserId As Long = 0, Optional ByVal GroupFlag As Boolean = False) As Boolean
        Return IsARoleMemberForContent(EkEnumeration.CmsRoleIds.FolderUserAdmin, ContentId, nUserId, GroupFlag)
    End Function

    ''' <summary>
    ''' Fixes the role to MetadataAdmin for a folder.
    ''' </summary>
    Public Function IsARoleMemberForFolder_MetadataAdmin(ByVal FolderId As Long, Optional ByVal nUserId As Long = 0, Optional ByVal GroupFlag As Boolean = False) As Boolean
        Return IsARoleMemberForFolder(EkEnumeration.CmsRoleIds.MetadataAdmin, FolderId, nUserId, GroupFlag)
    End Function

    ''' <summary>
    ''' Looks up a role permission by name at system scope. It stays False for a non-positive user
    ''' because bResult is assigned in Finally.
    ''' </summary>
    Public Function GetRolePermissionSystem(ByVal RoleName As String, Optional ByVal nUserId As Long = 0) As Boolean
        Dim bResult As Boolean = False
        Try
            nUserId = GetUserId(nUserId)
            If (nUserId > 0) Then
                bResult = EkContentRef.GetRolePermissionSystem(RoleName, nUserId)
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            GetRolePermissionSystem = bResult
        End Try
    End Function

    ''' <summary>
    ''' Folder-scoped version of GetRolePermissionSystem, with the same False result for an
    ''' unresolved user.
    ''' </summary>
    Public Function GetRolePermissionFolder(ByVal RoleName As String, ByVal nFolderId As Long, Optional ByVal nUserId As Long = 0) As Boolean
        Dim bResult As Boolean = False
        Try
            nUserId = GetUserId(nUserId)
            If (nUserId > 0) Then
                bResult = EkContentRef.GetRolePermissionFolder(RoleName, nFolderId, nUserId)
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            GetRolePermissionFolder = bResult
        End Try
    End Function

    ''' <summary>
    ''' The Finally assignment returns the array fetched so far, or Nothing if the fetch did not
    ''' complete.
    ''' </summary>
    Public Function GetAllRolePermissions() As UserRolePermissionData()
        Dim uRolePermData() As UserRolePermissionData = Nothing
        Try
            uRolePermData = EkContentRef.GetAllRolePermissions()
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            GetAllRolePermissions = uRolePermData
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as GetAllRolePermissions, returning only the permission names.
    ''' </summary>
    Public Function GetAllRolePermissionNames() As String()
        Dim uRolePermData() As String = Nothing
        Try
            uRolePermData = EkContentRef.GetAllRolePermissionNames()
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            GetAllRolePermissionNames = uRolePermData
        End Try
    End Function

    ''' <summary>
    ''' Adds a role permission by name; the success flag comes from EkContentRef and is False if the
    ''' call does not complete.
    ''' </summary>
    Public Function AddRolePermission(ByVal RoleName As String) As Boolean
        Dim bResult As Boolean = False
        Try
            bResult = EkContentRef.AddRolePermission(RoleName)

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            AddRolePermission = bResult
        End Try
    End Function

    ''' <summary>
    ''' Deletes a role permission by name, following the same result rules as AddRolePermission.
    ''' </summary>
    Public Function DeleteRolePermission(ByVal RoleName As String) As Boolean
        Dim bResult As Boolean = False
        Try
            bResult = EkContentRef.DeleteRolePermission(RoleName)

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            DeleteRolePermission = bResult
        End Try
    End Function

#End Region

#Region "decrepated, removed, or private methods, fields, etc."

    ''' <summary>
    ''' A non-zero argument is returned unchanged, including negative values. Zero falls back to the
    ''' request information's UserId when that object exists; otherwise it uses Me.UserId only if
    ''' that is positive. The result stays 0 when neither source applies.
    ''' </summary>
    Protected Function GetUserId(Optional ByVal nUserId As Long = 0) As Long
        Try
            If nUserId = 0 Then
                If (m_RequestInformation Is Nothing = False) Then
                    nUserId = m_RequestInformation.UserId
                Else
                    If Me.UserId > 0 Then
                        nUserId = Me.UserId
                    End If
                End If
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            GetUserId = nUserId
        End Try
    End Function

    ''' <summary>
    ''' Clearing both keys makes the next IsAdmin call fetch permissions again. The keys are only
    ''' cleared for InProc sessions, which are the only sessions IsAdmin caches in.
    ''' </summary>
    Private Sub ClearIsAdmin()

        ' Reset session information to indicate that collectiondata has not been checked.
        If (HttpContext.Current IsNot Nothing) AndAlso
            (HttpContext.Current.Session IsNot Nothing) AndAlso
            (HttpContext.Current.Session.Mode = SessionStateMode.InProc) AndAlso
            (HttpContext.Current.Session IsNot Nothing) Then
            HttpContext.Current.Session("IsInitAdminCommon") = Nothing
            HttpContext.Current.Session("IsAdminCommon") = Nothing
        End If

    End Sub


    ''' <summary>
    ''' An internal admin caller is always True, and a CallerId of 0 is always False. Otherwise a
    ''' cached init flag means the cached admin flag is used; without one, the site permissions are
    ''' fetched and their "IsAdmin" entry decides. Outside an InProc session nothing is cached, so
    ''' each call fetches permissions again.
    ''' </summary>
    Public Function IsAdmin() As Boolean
        Dim permissionData As Hashtable = Nothing
        Dim result As Boolean = False
        Dim _initAdmin As Boolean = False
        Dim _admin As Boolean = False

        Try
            ' The internal admin caller returns true before any session value is read or written.
            If (Me.RequestInformationRef.CallerId = EkConstants.InternalAdmin) Then
                result = True
                Return result

            End If

            ' Reset session information to indicate that collectiondata has not been checked.
            If (EkFunctions.IsContextValid()) AndAlso
                (HttpContext.Current.Session IsNot Nothing) AndAlso
                (HttpContext.Current.Session.Mode = SessionStateMode.InProc) AndAlso
                (HttpContext.Current.Session("IsInitAdminCommon") IsNot Nothing) Then
                ' The init flag tells whether the admin flag in the session was computed earlier
                ' in this session.
                _initAdmin = CBool(HttpContext.Current.Session("IsInitAdminCommon"))
            End If

            If (Me.RequestInformationRef.CallerId <> 0) Then

                If (_initAdmin = True) Then

                    If (EkFunctions.IsContextValid()) AndAlso
                        (HttpContext.Current.Session IsNot Nothing) AndAlso
                        (HttpContext.Current.Session.Mode = SessionStateMode.InProc) AndAlso
                        (HttpContext.Current.Session("IsAdminCommon") IsNot Nothing) Then
                        _admin = CBool(HttpContext.Current.Session("IsAdminCommon"))
                    End If

                    result = _admin

                Else
                    ' The permission table is requested with zero ids for the "folder" type, and
                    ' only its "IsAdmin" entry is used.
                    permissionData = Me.EkSiteRef.GetPermissions(0, 0, "folder")

                    ' If no table comes back, the init flag stays False, so the next call tries
                    ' the fetch again.
                    If (Not (IsNothing(permissionData))) Then

                        ' The entry is converted to Boolean; a missing key counts as not admin.
                        If (permissionData.Contains("IsAdmin") AndAlso permissionData("IsAdmin")) Then
                            _initAdmin = True
                            _admin = True
                            result = True
                        Else
                            _initAdmin = True
                        End If

                        If (EkFunctions.IsContextValid()) AndAlso
                           (HttpContext.Current.Session IsNot Nothing) AndAlso
                           (HttpContext.Current.Session.Mode = SessionStateMode.InProc) Then
                            ' The init flag is stored only after a permission table was obtained,
                            ' so it always pairs with the admin flag written below.
                            HttpContext.Current.Session("IsInitAdminCommon") = _initAdmin
                        End If

                    End If

                End If

            Else

                _initAdmin = False
                _admin = False
                result = False

            End If

            ' Reset session information to indicate that collectiondata has not been checked.
            If (EkFunctions.IsContextValid()) AndAlso
                (HttpContext.Current.Session IsNot Nothing) AndAlso
                (HttpContext.Current.Session.Mode = SessionStateMode.InProc) Then
                ' Every path that reaches this point overwrites the cached admin flag, including
                ' the CallerId 0 case, which stores False.
                HttpContext.Current.Session("IsAdminCommon") = _admin
            End If

        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally

            IsAdmin = result

        End Try

    End Function

    ''' <summary>
    ''' Page overload; any failure, including a Nothing page, yields an empty string.
    ''' </summary>
    Public Shared Function GetVisitorID(ByVal page As Page) As String
        Dim result As String = String.Empty

        Try
            result = GetVisitorID(page.Request, page.Response)

        Catch ex As Exception
            result = String.Empty
        End Try

        Return result

    End Function

    ''' <summary>
    ''' The visitor id comes from GetTellaraGUID. An analytics cookie is created when the request
    ''' has none, and the request's "EkAnalytics" value is aligned with the id when a "TellaraGUID"
    ''' cookie value is present. Any exception, such as a missing cookie, turns the result into an
    ''' empty string.
    ''' </summary>
    Public Shared Function GetVisitorID(ByVal request As HttpRequest, ByVal response As HttpResponse) As String

        Dim result As String = String.Empty

        Try

            result = GetTellaraGUID()

            If request.Cookies.Get("EkAnalytics") Is Nothing Then
                CreateAnalyticCookie(result)
            End If

            If Not String.IsNullOrEmpty(request.Cookies.Get("TellaraGUID").Value) Then

                ' Only the request-side cookie value is changed here; no response cookie is
                ' written.
                If request.Cookies.Get("EkAnalytics").Value <> result Then
                    request.Cookies.Get("EkAnalytics").Value = result
                End If

            End If

        Catch ex As Exception
            result = String.Empty
        End Try

        Return result

    End Function

    Public Shared Function IsNewVisitor(ByVal page As Page) As Boolean

        Dim result As Boolean = IsNewVisitor(page.Request, page.Response)

        Return result

    End Function

    ''' <summary>
    ''' A visitor is new when there is no "EkAnalytics" cookie or its value is "0". In the "0" case,
    ''' a non-empty "TellaraGUID" value is copied into the response's "EkAnalytics" cookie, and the
    ''' response collection's indexer creates that cookie if needed. Exceptions are not caught here,
    ''' unlike in GetVisitorID.
    ''' </summary>
    Public Shared Function IsNewVisitor(ByVal pageRequest As HttpRequest, ByVal pageResponse As HttpResponse) As Boolean

        Dim result As Boolean

        If pageRequest.Cookies.Get("EkAnalytics") Is Nothing Then
            result = True
        ElseIf pageRequest.Cookies.Get("EkAnalytics").Value = "0" Then

            If Not String.IsNullOrEmpty(pageRequest.Cookies.Get("TellaraGUID").Value) Then
                pageResponse.Cookies("EkAnalytics").Value = pageRequest.Cookies.Get("TellaraGUID").Value
            End If

            result = True
        Else
            result = False
        End If

        Return result

    End Function

    Public Function OutputRenderedCalendarHTML(ByVal calendarID As Long, ByVal displayType As String, ByVal startDate As Date, ByVal endDate As Date, Optional ByVal highlightEventID As Long = 0, Optional ByVal highlightEventTypeID As Long = 0) As String
        Try
            ' The "day" comparison is case-sensitive, and a day view always gets a one-day range
            ' whatever endDate was passed.
            If displayType = "day" Then
                endDate = startDate
            End If

            Return EkModuleRef.OutputRenderedCalendarHTML(calendarID, displayType, startDate, endDate, highlightEventID, highlightEventTypeID)

        Catch ex As Exception
            ' The error text is returned as the method's output, so callers receive it in place of
            ' calendar HTML.
            Return ex.Message

        Finally
        End Try
    End Function

    Public Function outputRawEventCalendarXML(ByVal calendarIdList As String, ByVal languageIdList As String, ByVal startDate As Date, ByVal endDate As Date, Optional ByVal highlightEventID As Integer = 0, Optional ByVal highlightEventTypeID As Long = 0) As String
        outputRawEventCalendarXML = ""
        Try
            outputRawEventCalendarXML = EkModuleRef.outputRawEventCalendarXML(calendarIdList, languageIdList, startDate, endDate, highlightEventID, highlightEventTypeID)
        Catch ex As Exception
            ' As with the rendered calendar, an error message comes back in place of the XML.
            Return ex.Message
        Finally

        End Try
    End Function

    Public Function outputRawEventCalendarXML(ByVal calendarID As Long, ByVal startDate As Date, ByVal endDate As Date, Optional ByVal highlightEventID As Long = 0, Optional ByVal highlightEventTypeID As Long = 0) As String
        outputRawEventCalendarXML = ""
        Try
            ' Errors are silently ignored here, and the method returns "" from the initial
            ' assignment.
            outputRawEventCalendarXML = EkModuleRef.outputRawEventCalendarXML(calendarID, startDate, endDate, highlightEventID, highlightEventTypeID)
        Catch
        End Try
    End Function


    ''' <summary>
    ''' Returns the index of the last element whose Id matches, because the loop does not stop at a
    ''' match. For example, ids 5, 7, 5 searched for 5 give 2. A Nothing or empty array gives -1.
    ''' </summary>
    Private Function FindPostID(ByVal iPostID As Long, ByVal PostArray() As ContentBase) As Long
        Dim iRet As Long = -1

        If PostArray Is Nothing Then
            iRet = -1
        ElseIf PostArray.Length > 0 Then
            Dim iLoop As Integer
            For iLoop = 0 To PostArray.Length - 1
                If PostArray(iLoop).Id = iPostID Then
                    iRet = iLoop
                End If
            Next iLoop
        Else
            iRet = -1
        End If
        Return (iRet)
    End Function

    ''' <summary>
    ''' Does nothing without a valid HTTP context. The one-year expiry is set only when the request
    ''' has no "TellaraToolbar" cookie, and the value is always written as "1" or "0". The request
    ''' information flag is set alongside the cookie so the current request sees the change.
    ''' </summary>
    Public Sub SetShowBorders(ByVal ShowBorders As Boolean)
        If (EkFunctions.IsContextValid()) Then
            If HttpContext.Current.Request.Cookies("TellaraToolbar") Is Nothing Then
                HttpContext.Current.Response.Cookies.Add(New HttpCookie("TellaraToolbar"))
                HttpContext.Current.Response.Cookies("TellaraToolbar").Expires = System.DateTime.UtcNow.AddYears(1)
            End If
            If ShowBorders Then
                HttpContext.Current.Response.Cookies("TellaraToolbar").Value = "1"
                Me.m_RequestInformation.ShowBorders = True
            Else
                HttpContext.Current.Response.Cookies("TellaraToolbar").Value = "0"
                Me.m_RequestInformation.ShowBorders = False
            End If
        End If
    End Sub

    Public ReadOnly Property RedirectToLoginURL As String
        Get
            Return m_RequestInformation.RedirectToLoginURL
        End Get
    End Property

    Public ReadOnly Property MeasurementSystem As EkEnumeration.MeasurementSystem
        Get
            Return Me.m_RequestInformation.MeasurementSystem
        End Get
    End Property

    ''' <summary>
    ''' Returns the table's value for keyName, converted to String. A Nothing table or a missing key
    ''' gives defaultValue.
    ''' </summary>
    Protected Function GetCustomValue(ByVal keyName As String, ByVal defaultValue As String, ByRef customparams As Hashtable) As String
        If (Not (IsNothing(customparams)) AndAlso customparams.Contains(keyName) = True) Then
            Return customparams(keyName)
        Else
            Return defaultValue
        End If
    End Function

    ''' <summary>
    ''' Removes a single leading occurrence, so "&amp;&amp;x" trimmed of "&amp;" gives "&amp;x".
    ''' </summary>
    Protected Function TrimStart(ByVal inString As String, ByVal toRemove As String) As String
        If inString.StartsWith(toRemove) Then
            Return inString.Remove(0, toRemove.Length)
        End If
        Return inString
    End Function

    Protected Function UpdateBlogQuickLink(ByVal quickLink As String, ByRef customparams As Hashtable) As String
        Dim result As String = String.Empty
        ' A leading "&amp;", then a leading "&", is stripped so the separator added below is
        ' not doubled. For example, "&amp;x=1" becomes "x=1".
        Dim extraParamtersString As String = TrimStart(TrimStart(GetCustomValue("ExternalQuerystringValues", "", customparams), "&amp;"), "&")
        'if they pass us a legacy link just send it back as is.
        If quickLink.EndsWith("/") Then
            ' A trailing slash marks a path-style link, which gets no parameter renaming.
            result = quickLink
        Else
            ' The ampersands are escaped first so the "&amp;id=" and "&amp;blogid=" patterns
            ' can match. Matching ignores case. For example, with postparameter "p" and
            ' dynamicparameter "b", "blog.aspx?blogid=5&id=12" becomes
            ' "blog.aspx?b=5&amp;p=12".
            result = Replace(Replace(Replace(Replace(quickLink.Replace("&", "&amp;"), "?id=", "?" & GetCustomValue("postparameter", "id", customparams) & "=", 1, -1, CompareMethod.Text), "&amp;id=", "&amp;" & GetCustomValue("postparameter", "id", customparams) & "=", 1, -1, CompareMethod.Text), "?blogid=", "?" & GetCustomValue("dynamicparameter", "blogid", customparams) & "=", 1, -1, CompareMethod.Text), "&amp;blogid=", "&amp;" & GetCustomValue("dynamicparameter", "blogid", customparams) & "=", 1, -1, CompareMethod.Text)
        End If

        ' Extra parameters are appended only when both strings are non-empty, using "&amp;" to
        ' match the escaped links. For example, "blog.aspx?b=5&amp;p=12" with "x=1" becomes
        ' "blog.aspx?b=5&amp;p=12&amp;x=1", and "post/" becomes "post/?x=1".
        If ((extraParamtersString.Length > 0) And (result <> "")) Then
            If result.Contains("?") Then ' add to the existing querystring
                result = result & "&amp;" & extraParamtersString
            Else ' start a querystring
                result = result & "?" & extraParamtersString
            End If
        End If

        Return result
    End Function
#End Region
End Class
