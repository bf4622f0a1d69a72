Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Content
Imports Jallavik.Cms.User
Imports Jallavik.Cms.UI
Imports Jallavik.Cms.Collection
Imports Jallavik.Cms.Settings
Imports Jallavik.Cms.Membership
Imports Jallavik.Cms.Personalization
Imports Jallavik.Cms.PageBuilder
Imports Jallavik.Cms.Workarea
Imports Jallavik.Cms.BusinessObjectsValidator
Imports Jallavik.Cms.Extensibility
Imports System.Threading
Imports Jallavik.Cms.Localization
Imports Jallavik.Cms.AssetConfig
Imports Jallavik.Cms.Instrumentation

''' <summary>
''' Implements the ISite service over the site data layer: it works out a user's permission hash for
''' content, folders and tasks, reads and writes site variables and settings, checks licence data,
''' lists sites and languages, and forwards synchronisation and workflow calls. Each instance copies
''' the caller id, site path and cookie site from the request information when it is built, and
''' nearly every method creates a fresh data-access object from that same request. GetPermissions is
''' the core: it combines the cookie, the user and group identities and the per-item permission rows
''' into one hashtable, and it can reuse either a per-request cache or a state collection that the
''' caller keeps across calls. Write paths such as UpdateSiteVariables and the task-permission
''' setters first call GetPermissions to require IsAdmin, and site-variable and module-licence
''' writes are wrapped by configuration strategies that run before and after the data-layer call.
''' </summary>
<System.ServiceModel.ServiceBehavior(IncludeExceptionDetailInFaults:=True)> _
<System.Runtime.Serialization.KnownType(GetType(LDAPSettingsData))> _
<System.Runtime.Serialization.KnownType(GetType(System.Collections.Hashtable))> _
<System.Runtime.Serialization.KnownType(GetType(System.Collections.Generic.IList(Of Jallavik.Cms.Extensibility.ConfigurationStrategy)))> _
<System.Runtime.Serialization.KnownType(GetType(PaymentSettingsData))>
Public Class EkSite
    Implements ISite

    ''' <summary>
    ''' Request context passed to every data-access object this class creates; the property setter
    ''' can replace it, but the caller id, site and cookie fields below keep the values copied in
    ''' the constructor.
    ''' </summary>
    Private m_RequestInfo As Jallavik.Cms.Common.EkRequestInformation = Nothing
    ''' <summary>
    ''' Site path copied from the request; GetPermissions adds a trailing slash and compares it with
    ''' the first cookie element, and the CallerId overload of GetSiteVariables refuses a path that
    ''' contains a comma.
    ''' </summary>
    Private m_strSite As String = ""
    ''' <summary>
    ''' Caller id copied at construction; EncryptString and GetInternal return an empty string while
    ''' it is 0, and UpdatePaymentOptions checks it for internal-admin or commerce-admin rights.
    ''' </summary>
    Private m_iCallerId As Int64 = 0
    ''' <summary>
    ''' Comma-separated cookie value: the first element is a site path and the second a login
    ''' number, and GetPermissions matches both against the current site and the user's stored
    ''' LoginNumber.
    ''' </summary>
    Private m_strCookieSite As String = ""

    ''' <summary>
    ''' Message helper created lazily the first time a permission or validation message is needed,
    ''' then reused for the rest of this instance's life.
    ''' </summary>
    Private m_refMsg As EkMessageHelper = Nothing
    ''' <summary>
    ''' Set once in the constructor from the AsynchStaging site variable; stays False when the
    ''' request carries no connection string.
    ''' </summary>
    Protected m_isStaging As Boolean = False

    ''' <summary>
    ''' Lock object for the double-checked cache fill in GetMultiSiteList; as an instance field,
    ''' each EkSite has its own lock while the cached list is application-wide.
    ''' </summary>
    Private domainRegEx As Object = New Object

    ' Constructor

    Public Sub New()
        ' Parameterless construction leaves the copied caller id, site path and cookie site at
        ' their defaults, so EncryptString and GetInternal return empty strings until a caller id
        ' is present.
        m_RequestInfo = New EkRequestInformation()
    End Sub

#Region "Api Registration"
    ''' <summary>
    ''' Copies the request fields used later and, when a connection string is present, reads the
    ''' site variables once to set the staging flag, so building an instance this way already
    ''' touches the data layer.
    ''' </summary>
    Public Sub New(ByVal RI As EkRequestInformation)

        m_RequestInfo = RI

        ' Validate Request Info that it's not Empty or Null
        EkRequestInformation.ValidateRI(m_RequestInfo)

        m_iCallerId = m_RequestInfo.CallerId
        m_strSite = m_RequestInfo.SitePath
        m_strCookieSite = m_RequestInfo.CookieSite

        ' Without a connection string, GetSiteVariables would fill one in from the application
        ' configuration; skipping the read here keeps construction from changing the request
        ' object.
        If Not String.IsNullOrEmpty(m_RequestInfo.ConnectionString) Then
            m_isStaging = (GetSiteVariables().Item("AsynchStaging") = True)
        End If

    End Sub

    ''' <summary>
    ''' Replacing the request here changes the data-access objects and cache keys of later calls,
    ''' but not m_iCallerId, m_strSite or m_strCookieSite, which keep their constructor values.
    ''' </summary>
    Public Property RequestInformation() As Jallavik.Cms.Common.EkRequestInformation Implements ISite.RequestInformation
        Get
            Return Me.m_RequestInfo
        End Get
        Set(ByVal value As Jallavik.Cms.Common.EkRequestInformation)
            Me.m_RequestInfo = value
        End Set
    End Property
#End Region

#Region "GetLanguageByID"

    'getLanguageDataById

    Public Function GetLanguageDataById(ByVal Id As Integer) As LanguageData _
    Implements ISite.GetLanguageDataById
        ' Reads one language record through a new EkLanguageRW; any failure is handed to
        ' EkException.ThrowException, and langData stays Nothing if that call returns.
        Dim langData As LanguageData = Nothing

        Try

            langData = (New EkLanguageRW(m_RequestInfo)).GetLanguageDataByID(Id)

        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        End Try

        Return langData
    End Function

#End Region

#Region "Site Permissions"


    ''' <summary>
    ''' Merges one permission row into the accumulated hash as a logical OR: a key is set to True
    ''' when the row grants it and is never set back to False, so rows from several groups or items
    ''' add up to the widest grant. The library, folder and content keys are read only when the row
    ''' has an Add key, while the three task keys are checked separately. A key missing from the row
    ''' reads as Nothing, which CBool turns into False.
    ''' </summary>
    Private Function SetPermissions(ByRef PermissionSource As Hashtable, ByRef PermissionDestination As Hashtable) As Boolean

        Try
            'module "Add"
            If PermissionSource.ContainsKey("Add") Then
                ' Remove followed by Add is used throughout because Hashtable.Add throws on an
                ' existing key, while Remove on a missing key does nothing.
                If Convert.ToBoolean(PermissionSource("Add")) = True Then
                    PermissionDestination.Remove("Add")
                    PermissionDestination.Add("Add", True)
                End If

                'module "Edit"
                If CBool(PermissionSource("Edit")) = True Then
                    ' Edit is the only grant that also turns on another key, AddToQuicklinkLib,
                    ' which is added whether or not the destination already had it.
                    PermissionDestination.Remove("Edit")
                    PermissionDestination.Add("Edit", True)
                    If PermissionDestination.ContainsKey("AddToQuicklinkLib") Then
                        PermissionDestination.Remove("AddToQuicklinkLib")
                        PermissionDestination.Add("AddToQuicklinkLib", True)
                    Else
                        PermissionDestination.Add("AddToQuicklinkLib", True)
                    End If
                End If

                'content "Delete"
                If CBool(PermissionSource("Delete")) = True Then
                    PermissionDestination.Remove("Delete")
                    PermissionDestination.Add("Delete", True)
                End If

                ' Restore and every later grant that tests InMembership stay off once the
                ' destination is flagged as a membership user, even when the row allows them; Add,
                ' Edit, Delete, ReadOnly, AddToImageLib, ReadOnlyLib and AddToFileLib ignore that
                ' flag.
                If CBool(PermissionSource("Restore") And Not PermissionDestination("InMembership")) = True Then
                    PermissionDestination.Remove("Restore")
                    PermissionDestination.Add("Restore", True)
                End If

                If CBool(PermissionSource("ReadOnly")) = True Then
                    PermissionDestination.Remove("ReadOnly")
                    PermissionDestination.Add("ReadOnly", True)
                End If

                'module "Add image"
                If CBool(PermissionSource("AddToImageLib")) = True Then
                    PermissionDestination.Remove("AddToImageLib")
                    PermissionDestination.Add("AddToImageLib", True)
                End If

                If CBool(PermissionSource("ReadOnlyLib")) = True Then
                    PermissionDestination.Remove("ReadOnlyLib")
                    PermissionDestination.Add("ReadOnlyLib", True)
                End If

                'module "Add file"
                If CBool(PermissionSource("AddToFileLib")) = True Then
                    PermissionDestination.Remove("AddToFileLib")
                    PermissionDestination.Add("AddToFileLib", True)
                End If

                'module "Add link"
                If CBool(PermissionSource("AddToHyperlinkLib") And Not PermissionDestination("InMembership")) = True Then
                    PermissionDestination.Remove("AddToHyperlinkLib")
                    PermissionDestination.Add("AddToHyperlinkLib", True)
                End If

                'module "Overwrite file"
                If CBool(PermissionSource("OverwriteLib") And Not PermissionDestination("InMembership")) = True Then
                    PermissionDestination.Remove("OverwriteLib")
                    PermissionDestination.Add("OverwriteLib", True)
                End If

                If CBool(PermissionSource("AddFolders") And Not PermissionDestination("InMembership")) = True Then
                    PermissionDestination.Remove("AddFolders")
                    PermissionDestination.Add("AddFolders", True)
                End If

                'module "Edit folder settings"
                If CBool(PermissionSource("EditFolders") And Not PermissionDestination("InMembership")) = True Then
                    PermissionDestination.Remove("EditFolders")
                    PermissionDestination.Add("EditFolders", True)
                End If

                'module "Delete folders"
                If CBool(PermissionSource("DeleteFolders") And Not PermissionDestination("InMembership")) = True Then
                    PermissionDestination.Remove("DeleteFolders")
                    PermissionDestination.Add("DeleteFolders", True)
                End If

                If CBool(PermissionSource("EditApprovals") And Not PermissionDestination("InMembership")) = True Then
                    PermissionDestination.Remove("EditApprovals")
                    PermissionDestination.Add("EditApprovals", True)
                End If

                'module "Administrate collection"
                If CBool(PermissionSource("Collections") And Not PermissionDestination("InMembership")) = True Then
                    PermissionDestination.Remove("Collections")
                    PermissionDestination.Add("Collections", True)
                End If

                'module "Transverse folder"
                If CBool(PermissionSource("TransverseFolder") And Not PermissionDestination("InMembership")) = True Then
                    PermissionDestination.Remove("TransverseFolder")
                    PermissionDestination.Add("TransverseFolder", True)
                End If
            End If

            ' Module Tasks
            If PermissionSource.ContainsKey("CreateTask") Then
                ' Task keys sit outside the Add block, so a row that carries only task permissions
                ' still grants them, again withheld from membership users.
                If CBool(PermissionSource("CreateTask") And Not PermissionDestination("InMembership")) = True Then
                    PermissionDestination.Remove("CreateTask")
                    PermissionDestination.Add("CreateTask", True)
                End If
            End If

            ' Module Tasks
            If PermissionSource.ContainsKey("RedirectTask") Then
                If CBool(PermissionSource("RedirectTask") And Not PermissionDestination("InMembership")) = True Then
                    PermissionDestination.Remove("RedirectTask")
                    PermissionDestination.Add("RedirectTask", True)
                End If
            End If

            ' Module Tasks
            If PermissionSource.ContainsKey("DestructTask") Then
                If CBool(PermissionSource("DestructTask") And Not PermissionDestination("InMembership")) = True Then
                    PermissionDestination.Remove("DestructTask")
                    PermissionDestination.Add("DestructTask", True)
                End If
            End If
        Catch ex As Exception
            ' The rewrap keeps only the message with the method tag appended; the original
            ' exception is not attached as an inner exception.
            Throw New Exception(ex.Message & "[EkSite-->SetPermissions]")
        End Try

    End Function

    ''' <summary>
    ''' Returns 1 unconditionally; nothing inside the Try block can throw.
    ''' </summary>
    Private Function IsUsrMgtInstalled() As Integer
        Try
            Return 1
        Catch ex As Exception
            Throw New Exception(ex.Message & "[EkSite-->IsUsrMgtInstalled]")
        End Try
    End Function

    ''' <summary>
    ''' Scans the keys by position and stops at the first one equal to Key; an empty collection
    ''' returns False. The VB = operator is used, so the project's Option Compare setting decides
    ''' whether the match is case-sensitive.
    ''' </summary>
    Private Function DoesNameValueExist(ByVal NameValue As Collections.Specialized.NameValueCollection, ByVal Key As String) As Boolean

        Dim i As Integer = 0
        Dim bFound As Boolean = False

        For i = 0 To NameValue.Count - 1

            If NameValue.GetKey(i) = Key Then
                bFound = True
                Exit For
            End If

        Next i

        Return bFound

    End Function
    ''' <summary>
    ''' Uses the request's CallerId as the user and passes no state collection, so this overload can
    ''' both read and fill the per-request permission cache.
    ''' </summary>
    Public Function GetPermissions(ByVal ItemID As Long, ByVal ItemLanguage As Integer, ByVal RequestType As String) As Hashtable

        Try
            Dim recState As Collection = Nothing
            Return Me.GetPermissions(m_RequestInfo.CallerId, ItemID, ItemLanguage, RequestType, recState)
        Catch ex As Exception
            Throw New Exception(ex.Message & "[EkSite->GetPermissions(Int,Int,String,[&Collection]]")
        End Try
    End Function
    ''' <summary>
    ''' Passes the caller's state collection by reference, which turns the request cache off and
    ''' lets repeated calls on different items reuse the user, group and permission data already
    ''' loaded into it.
    ''' </summary>
    Public Function GetPermissions(ByVal ItemID As Long, ByVal ItemLanguage As Integer, ByVal RequestType As String, ByRef recState As Collection) As Hashtable

        Try
            Return Me.GetPermissions(m_RequestInfo.CallerId, ItemID, ItemLanguage, RequestType, recState)
        Catch ex As Exception
            Throw New Exception(ex.Message & "[EkSite->GetPermissions(Int,Int,String,[&Collection]]")
        End Try
    End Function

    ''' <summary>
    ''' Builds the 23-key permission hash with every key set to Value except InMembership, which
    ''' always starts False; GetPermissions starts from the all-False list and returns the all-True
    ''' list for full-access users.
    ''' </summary>
    Private Function LoadPermissionList(Optional ByVal Value As Boolean = False) As Hashtable
        Return New Hashtable() From {{"Add", Value}, {"Edit", Value}, {"Delete", Value}, {"Restore", Value}, {"ReadOnly", Value}, {"AddToImageLib", Value}, {"AddToFileLib", Value}, {"OverwriteLib", Value}, {"ReadOnlyLib", Value}, {"AddToHyperlinkLib", Value}, {"AddToQuicklinkLib", Value}, {"AddFolders", Value}, {"EditFolders", Value}, {"DeleteFolders", Value}, {"Collections", Value}, {"TransverseFolder", Value}, {"IsAdmin", Value}, {"IsLoggedIn", Value}, {"InMembership", False}, {"CreateTask", Value}, {"RedirectTask", Value}, {"DestructTask", Value}, {"EditApprovals", Value}}
    End Function


    ''' <summary>
    ''' Appends a slash only when it is missing, e.g. /site becomes /site/ and /site/ stays the
    ''' same, so cookie and site paths compare equal whichever form was stored.
    ''' </summary>
    Private Function AddFolderSlash(ByVal Path As String) As String
        If Path.EndsWith("/") = False Then
            Path += "/"
        End If
        Return Path
    End Function

    ''' <summary>
    ''' Returns the permission hash for UserID on ItemID. The result is chosen in this order: a
    ''' non-empty request-cache hit; user 0 with everything off; the internal admin or a
    ''' cookie-matched built-in user with everything on; an eligible user whose first group is id 1
    ''' with everything on; then, for content, folder and tasks requests, the OR of the matching
    ''' permission rows. An ineligible user or one with no groups gets the all-False hash, and other
    ''' request types get only IsLoggedIn.
    ''' </summary>
    Public Function GetPermissions(ByVal UserID As Long, ByVal ItemID As Long, ByVal ItemLanguage As Integer, ByVal RequestType As String, Optional ByRef recState As Collection = Nothing) As Hashtable


        Dim aPermission As New Hashtable
        Dim IsStateCookieUsed As Boolean = False
        Dim arSiteVals() As String = Nothing
        Dim SiteVal As String
        Dim htUserInfo As Hashtable
        Dim htGrpInfo As Hashtable = Nothing
        Dim htOneGrp As Hashtable
        Dim i As Integer = 0
        Dim IsContent As Boolean = False
        Dim parentFolderId As Long = 0
        Dim DataAccess As EkSiteRW = New EkSiteRW(m_RequestInfo)

        Dim cacheKey As String = ""
        ' Namespace for this method's entries in the request cache, so its keys cannot collide
        ' with those of other callers.
        Dim cacheObject As String = "eksiteGetPermissions"

        ' dynamic key object. Used to hash against 2nd and subsequent permission 
        ' blocks of page. Each executioin should provide the value of the Pord_id
        ' for that block. (folder object).
        Dim dataKeysFound As New List(Of String)

        ' Cleared when the item has no permission rows, so an all-False result that only reflects
        ' missing rows is not cached for the rest of the request.
        Dim writePermissionsToCache As Boolean = True

        Try

            ' Lower-casing makes Content and content equivalent and fixes the spelling used both
            ' in the cache key and in the request-type tests below.
            RequestType = RequestType.ToLower()

            ' this will force execution of method in worst case scenario
            If Not (IsNothing(recState)) Then
                ' A state collection means the caller manages reuse across calls, so the request
                ' cache is bypassed for both reading and writing.
                IsStateCookieUsed = True
                ' A new, empty collection is seeded with three False flags; later calls read these
                ' keys directly, so the collection must keep them between calls.
                If recState.Count = 0 Then
                    recState.Add(False, "UserInit", Nothing, Nothing)
                    recState.Add(False, "GroupInit", Nothing, Nothing)
                    recState.Add(False, "PermsInit", Nothing, Nothing)
                End If
            End If

            If Me.m_RequestInfo.EnableRequestCache AndAlso IsStateCookieUsed = False Then
                'Security will take the language of the item which has focus
                'Works for content, templates, quicklinks, menus
                Dim langtype As String
                ' Example: user 5, item 12, item language 0 with content language 1033 and request
                ' content gives the key SitePermission_5_12_1033_content.
                If (ItemLanguage > 0) Then
                    langtype = ItemLanguage.ToString()
                Else
                    langtype = m_RequestInfo.ContentLanguage.ToString()
                End If

                cacheKey = "SitePermission_" & UserID.ToString() & "_" & ItemID.ToString() & "_" & langtype & "_" & RequestType

                Dim swapCache As Hashtable = Jallavik.Cms.Common.Cache.RequestCache(Of Hashtable).Get(cacheKey, cacheObject)
                If Not (swapCache Is Nothing) Then
                    ' An empty cached hash is treated as a miss and the permissions are computed
                    ' again.
                    If (swapCache.Count > 0) Then
                        Return swapCache
                    End If
                End If
            End If

            ' default hash with all users permission turned off
            aPermission = LoadPermissionList()

            'load permissions from cookie
            If Not m_strCookieSite Is Nothing Then
                ' Example: a cookie value of /site,42 splits into /site and 42, and an empty
                ' cookie value gives one empty element.
                arSiteVals = m_strCookieSite.Split(","c)
            End If

            ' Anonymous users get the all-False hash; this return comes before the cache write, so
            ' nothing is cached for user 0.
            If UserID = 0 Then
                Return aPermission ' return if not logged in user
            End If


            'load permissions from db site
            Dim cookieRoot As String = ""
            ' Both sides get a trailing slash so that /site in the cookie matches /site/ as the
            ' site path.
            cookieRoot = AddFolderSlash(m_strSite)

            If Not IsNothing(arSiteVals) Then
                arSiteVals.SetValue(AddFolderSlash(arSiteVals(0)), 0)
            Else
                ' With no cookie, a single empty element keeps arSiteVals(0) valid for the tests
                ' below; it can never equal the slash-terminated site path, so the cookie match
                ' fails.
                arSiteVals = New String() {""}
            End If

            ' flow-control var to bypass asss perm check
            htUserInfo = New Hashtable

            If UserID = EkConstants.InternalAdmin Then
                ' The internal admin needs no database lookup; a placeholder LoginNumber of 0 is
                ' stored and the full-access test below does not depend on it.
                htUserInfo.Add("LoginNumber", 0)
            Else
                If IsStateCookieUsed = False Then
                    htUserInfo = DataAccess.GetUserIdentity(UserID)
                Else
                    ' find "User" key
                    If recState("UserInit") = False Then
                        ' First call with this state: the user is loaded, stored as UserObject and
                        ' UserInit is set to True; htUserInfo is then read back from the
                        ' collection after this block.
                        htUserInfo = DataAccess.GetUserIdentity(UserID)
                        recState.Add(htUserInfo, "UserObject", Nothing, Nothing)
                        recState.Remove("UserInit")
                        recState.Add(True, "UserInit", Nothing, Nothing)
                        htUserInfo = Nothing
                    Else
                        ' A user different from the stored one replaces the stored user and also
                        ' resets the group and permission data derived from it, so both reload
                        ' further down.
                        If recState("UserObject")("UserID") <> UserID Then
                            htUserInfo = DataAccess.GetUserIdentity(UserID)
                            recState.Remove("UserObject")
                            recState.Add(htUserInfo, "UserObject", Nothing, Nothing)
                            recState.Remove("GroupObject")
                            recState.Remove("GroupInit")
                            recState.Add(False, "GroupInit", Nothing, Nothing)
                            recState.Remove("PermsObject")
                            recState.Remove("PermsInit")
                            recState.Add(False, "PermsInit", Nothing, Nothing)
                        End If
                    End If

                    htUserInfo = recState("UserObject") ' grab user object
                End If
            End If


            ' Full access for the internal admin, or for the built-in user when the cookie's site
            ' matches and its login number equals a nonzero stored LoginNumber. The Length test
            ' comes before arSiteVals(1), so a one-element cookie cannot index out of range; the
            ' site comparison here is case-sensitive.
            If UserID = EkConstants.InternalAdmin OrElse (UserID = EkConstants.BuiltIn AndAlso htUserInfo.Count > 0 AndAlso cookieRoot = arSiteVals(0) AndAlso arSiteVals.Length > 1 AndAlso CLng(arSiteVals(1)) = CLng(htUserInfo.Item("LoginNumber")) AndAlso CLng(htUserInfo.Item("LoginNumber")) <> 0) Then
                aPermission = LoadPermissionList(True)
                Return aPermission
            End If


            'only eligible users come through here
            If (htUserInfo.Count <> 0 AndAlso cookieRoot.ToLower = arSiteVals(0).ToLower AndAlso (arSiteVals.Length > 1 AndAlso CLng(arSiteVals(1)) = CLng(htUserInfo.Item("LoginNumber")) AndAlso CLng(htUserInfo.Item("LoginNumber")) <> 0)) OrElse (CBool(htUserInfo.Count) AndAlso htUserInfo.Item("AuthenticationToken") = RequestInformation.AuthenticationToken AndAlso Not String.IsNullOrEmpty(CType(htUserInfo.Item("AuthenticationToken"), String))) Then
                ' Get current user's group information
                If IsStateCookieUsed = False Then
                    ' Reached only when the cookie matches the site case-insensitively with a
                    ' login number equal to the nonzero stored LoginNumber, or when the stored
                    ' AuthenticationToken is non-empty and equal to the request's token; anyone
                    ' else keeps the all-False hash and falls through to the cache write.
                    htGrpInfo = DataAccess.GetGroupIdentity(UserID)
                    Dim ids As List(Of String) = CType(htGrpInfo("IdList"), List(Of String))
                    Dim membership As Boolean = CBool(htGrpInfo("InMembership"))
                    ' IdList and InMembership are removed so that the remaining entries are the
                    ' group records and Count reflects whether the user belongs to any group.
                    htGrpInfo.Remove("IdList")
                    htGrpInfo.Remove("InMembership")
                Else
                    If recState("GroupInit") = False Then
                        htGrpInfo = DataAccess.GetGroupIdentity(UserID)
                        Dim ids As List(Of String) = CType(htGrpInfo("IdList"), List(Of String))
                        Dim membership As Boolean = CBool(htGrpInfo("InMembership"))
                        htGrpInfo.Remove("IdList")
                        htGrpInfo.Remove("InMembership")
                        ' The stripped group table is stored once per state collection and reused
                        ' until a change of user resets GroupInit.
                        recState.Add(htGrpInfo, "GroupObject", Nothing, Nothing)
                        recState.Remove("GroupInit")
                        recState.Add(True, "GroupInit", Nothing, Nothing)
                    End If
                    htGrpInfo = CType(recState("GroupObject"), Hashtable)
                End If

                ' If the current user is a member of at least 1 group, get current group permissions(site)
                If htGrpInfo.Count <> 0 Then

                    ' If 1 = Lowest access group permission in site 
                    htOneGrp = htGrpInfo(0)
                    ' Only the entry stored under key 0 is examined; when its UserGroupID is 1,
                    ' every permission including IsAdmin is granted and no item rows are read.
                    If htOneGrp("UserGroupID") = 1 Then

                        aPermission = LoadPermissionList(True)

                    Else

                        'Also set up the IsLoggedIn key
                        aPermission.Remove("IsLoggedIn")
                        ' Every other group member is at least logged in, and that is all that
                        ' request types other than content, folder and tasks receive; for example
                        ' a site request yields IsAdmin False, so UpdateSiteVariables rejects such
                        ' a caller.
                        aPermission.Add("IsLoggedIn", True)

                        If RequestType = "content" Or RequestType = "folder" Or RequestType = "tasks" Then
                            ' The group flag is OR-ed with the user flag inside an AndAlso on the
                            ' same user flag, so the outcome is the user's MemberShipUser value;
                            ' once set, SetPermissions withholds the grants that test
                            ' InMembership.
                            If CBool((htUserInfo("MemberShipUser") AndAlso CBool((htOneGrp("MemberShipGroup") Or htUserInfo("MemberShipUser"))))) Then
                                aPermission.Remove("InMembership")
                                aPermission.Add("InMembership", True)
                            End If

                            ' Look for permissions attached to the item(s)
                            Dim rgPerms As Hashtable
                            Dim ZonesEkfrm As Hashtable

                            If IsStateCookieUsed = False Then

                                ' Now we have all the groups we're a member of, load the permissions.
                                ZonesEkfrm = DataAccess.GetItemPermissions(UserID, "", ItemID, ItemLanguage, RequestType, True)
                                ' Rows come from the item's direct permission query for this user,
                                ' item, language and request type, so every row returned already
                                ' applies to this item.
                                If ZonesEkfrm Is Nothing OrElse ZonesEkfrm.Count = 0 Then
                                    ' First thing we do below is exit the nested
                                    ' if-then-else blocks, and send the permission hash(currently defaulted to FALSE in all)
                                    ' so we must avoid adding them to the cache layer. 
                                    writePermissionsToCache = False
                                End If
                            Else

                                ' The user's whole permission set is loaded once into PermsObject;
                                ' IsContent picks the content form of that load only on first use,
                                ' so later requests of another type reuse whatever the first call
                                ' loaded.
                                If recState("PermsInit") = False Then
                                    If RequestType = "content" Then
                                        IsContent = True
                                    End If

                                    recState.Add(DataAccess.GetCachePermissions(UserID, "", IsContent, True), "PermsObject", Nothing, Nothing)
                                    recState.Remove("PermsInit")
                                    recState.Add(True, "PermsInit", Nothing, Nothing)
                                End If

                                ZonesEkfrm = recState("PermsObject")("PermissionsData") ' populate from cache
                                ' parentFolderId starts as the item itself and moves to the folder
                                ' the permissions are inherited from when the stored folder or
                                ' content record says they are inherited.
                                parentFolderId = ItemID
                                If RequestType = "folder" Then
                                    If EkFunctions.DoesKeyExist(recState("PermsObject")("FolderData"), CStr(ItemID)) Then
                                        If recState("PermsObject")("FolderData")(CStr(ItemID))("Inherited") <> False Then
                                            ' Example: folder 30 inheriting from folder 2 is
                                            ' matched against rows whose FolderId is 2.
                                            parentFolderId = recState("PermsObject")("FolderData")(CStr(ItemID))("InheritedFrom")
                                        End If
                                    End If
                                Else
                                    If EkFunctions.DoesKeyExist(recState("PermsObject")("ContentData"), CStr(ItemID)) Then
                                        If recState("PermsObject")("ContentData")(CStr(ItemID))("Inherited") <> False Then
                                            parentFolderId = recState("PermsObject")("ContentData")(CStr(ItemID))("InheritedFrom")
                                            ' Inherited content takes its folder's permissions, so
                                            ' the request is handled as a folder from here on,
                                            ' which changes the branch the loop below takes.
                                            RequestType = "folder"
                                        End If
                                    End If
                                End If
                            End If

                            ' CCMS-1176 and CCMS-1176-2 changed ID to ItemID when searching for inheritedID=ID
                            If Not IsNothing(ZonesEkfrm) Then

                                ' Rows are read as ZonesEkfrm(i), a Hashtable lookup by key, so
                                ' each row must be stored under its integer position 0 to Count-1.
                                For i = 0 To (ZonesEkfrm.Count - 1)

                                    rgPerms = ZonesEkfrm(i)

                                    If IsStateCookieUsed = False Then
                                        ' Without a state collection every returned row belongs to
                                        ' this item, so all of them are merged.
                                        IsContent = SetPermissions(rgPerms, aPermission)
                                    Else
                                        ' 9.1 State Cookie
                                        If RequestType = "folder" Then
                                            ' From the shared state, only rows whose FolderId
                                            ' equals the resolved folder count; a tasks request
                                            ' matches neither branch and merges no rows here.
                                            If EkFunctions.IsNumeric(rgPerms("FolderId")) AndAlso (parentFolderId = rgPerms("FolderId")) Then
                                                IsContent = SetPermissions(rgPerms, aPermission)
                                            End If
                                        ElseIf RequestType = "content" Then
                                            ' looking at html block on content.
                                            If EkFunctions.IsNumeric(rgPerms("ContentId")) AndAlso (parentFolderId = rgPerms("ContentId")) Then
                                                IsContent = SetPermissions(rgPerms, aPermission)
                                            End If
                                        End If
                                    End If

                                Next

                            End If ' End of block that looks for permission block for item 

                        End If

                    End If

                End If

            End If

            ' Writes to the request cache only when a key was built above, which already implies
            ' caching was on and no state collection was used.
            If cacheKey.Length > 0 AndAlso Me.m_RequestInfo.EnableRequestCache AndAlso IsStateCookieUsed = False Then
                If (writePermissionsToCache) Then
                    If Not aPermission Is Nothing Then
                        Jallavik.Cms.Common.Cache.RequestCache(Of Hashtable).Insert(cacheKey, cacheObject, aPermission)
                    Else
                        Jallavik.Cms.Common.Cache.RequestCache(Of Hashtable).Invalidate(cacheKey, cacheObject)
                    End If
                End If
            End If

        Catch ex As Exception
            ' The message carries the method tag; what happens next is decided by
            ' EkException.ThrowException, and if it returns, the hash built so far is returned.
            EkException.ThrowException(New Exception(ex.Message & "[EkSite-->GetPermissions(Int,Int,Int,String,[&Collection)]]"))
        End Try

        Return aPermission
    End Function
#End Region

#Region "Site"

    Public Function GetSiteVariableDictionary() As System.Collections.IDictionary Implements ISite.GetSiteVariableDictionary
        ' Reads the variables without flushing and drops ModuleLicenses before handing the table
        ' out as an IDictionary.
        Dim result As System.Collections.Hashtable = Me.GetSiteVariables(False)
        result.Remove("ModuleLicenses") ' which we remove because it is not serializable.
        Return result
    End Function

    Public Function IsMultiSite() As Boolean Implements ISite.IsMultiSite

        ' Defaults to True, and any failure is logged and also answered with True.
        Dim bIsCms As Boolean = True

        Try

            ' An empty connection string is filled from the Jallavik.DbConnection entry of the
            ' application configuration before the data layer is used; this changes the request
            ' object shared by the whole instance.
            If String.IsNullOrEmpty(m_RequestInfo.ConnectionString) Then
                m_RequestInfo.SetConnectionStringSettings(System.Configuration.ConfigurationManager.ConnectionStrings("Jallavik.DbConnection"))
            End If

            bIsCms = (New EkSiteRW(m_RequestInfo)).IsMultiSite()
        Catch ex As Exception
            Jallavik.Cms.EkException.LogException(ex)
            bIsCms = True
        End Try

        Return bIsCms
    End Function

    'This overload should only be used within the CMS to avoid circular dependancies
    Public Function GetSiteVariables() As Hashtable Implements ISite.GetSiteVariables
        ' Reads through the data layer's cache; the next overload with True forces a reload
        ' instead.
        Return Me.GetSiteVariables(False)
    End Function

    Public Function GetSiteVariables(ByVal FlushCache As Boolean) As Hashtable Implements ISite.GetSiteVariables

        Dim DataAccess As EkSiteRW
        Dim htSiteVariable As Hashtable = Nothing
        Dim objLi As New License.EkLicenses

        Try

            ' Same configuration fallback as in IsMultiSite, applied before the data-access object
            ' is created so it sees the connection string.
            If (String.IsNullOrEmpty(m_RequestInfo.ConnectionString)) Then
                m_RequestInfo.SetConnectionStringSettings(System.Configuration.ConfigurationManager.ConnectionStrings("Jallavik.DbConnection"))
            End If

            DataAccess = New EkSiteRW(m_RequestInfo)

            ' Flushing first makes the following read return values just written, which
            ' UpdateSiteVariables relies on for its licence check.
            If (FlushCache) Then
                DataAccess.FlushSiteVariablesCache()
            End If

            htSiteVariable = DataAccess.GetSiteVariables()

        Catch ex As Exception
            ' The rewrap keeps only the message with the method tag appended.
            Throw New Exception(ex.Message & "[EkSite->GetSiteVariables()]")
        End Try

        Return htSiteVariable
    End Function

    'This overload should only be used within the CMS to avoid circular dependancies
    Public Function GetSiteVariables(ByVal CallerId As Object, Optional ByVal FlushCache As Boolean = False) As Hashtable Implements ISite.GetSiteVariables

        Dim colSite As Hashtable = Nothing
        Dim objLi As New License.EkLicenses
        Dim DataAccess As EkSiteRW = New EkSiteRW(m_RequestInfo)

        Try
            If (FlushCache) Then
                DataAccess.FlushSiteVariablesCache()
            End If

            ' The site path must not contain a comma and CallerId must be numeric, e.g. /site/
            ' with caller 7 passes, while /a/,/b/ is refused with the permission message.
            Dim arSiteArray() As String = m_strSite.Split(",")

            If m_strSite = arSiteArray(0) And EkFunctions.IsNumeric(CallerId) Then
                colSite = DataAccess.GetSiteVariables()
            Else

                If (m_refMsg Is Nothing) Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If

                EkException.ThrowException(New Exception(m_refMsg.GetMessage("com: user does not have permission")))
            End If

            Return colSite
        Catch ex As Exception
            Throw (ex)
        Finally
            ' Runs after Return has already taken the table, so the caller still receives it.
            colSite = Nothing
        End Try

    End Function

    ' This function retrieves the ssite settings based on the Id parameter.
    ' If Id = -1 it retrieves the site settings for the current site.  Otherwise
    ' it retrieves the settings of the parent site (given the Id of the site).

    Public Function GetSiteSettings(ByVal Id As Int64, ByVal flushcache As Boolean) As SettingsData _
    Implements ISite.GetSiteSettings
        Dim selectedSiteVariables As Hashtable
        Dim settings As SettingsData = Nothing
        Dim Licenses() As LicenseData = Nothing
        Dim counter As Integer = 0
        Dim licenseItem As Collection

        Try

            ' Id -1 reads the current variables with the caller's flush choice; any other Id goes
            ' to the CallerId overload, which only requires Id to be numeric and always flushes
            ' the cache.
            If (Id = -1) Then
                selectedSiteVariables = GetSiteVariables(flushcache)
            Else
                selectedSiteVariables = GetSiteVariables(Id, True)
            End If

            ' An empty variable table leaves settings as Nothing for the caller.
            If (selectedSiteVariables.Count > 0) Then
                settings = New SettingsData

                settings.PublishPdfSupported = CBool(selectedSiteVariables("PublishPdfSupported"))
                settings.PublishPdfEnabled = CBool(selectedSiteVariables("PublishPdfEnabled"))
                settings.LicenseKey = CStr(selectedSiteVariables("LicKey"))
                settings.Language = CStr(selectedSiteVariables("Language"))
                settings.Email = CStr(selectedSiteVariables("SystemEmail"))
                settings.EnableMessaging = CBool(selectedSiteVariables("EnableMessaging"))
                settings.ADAuthentication = CLng(selectedSiteVariables("ADAuthentication"))
                settings.ADIntegration = CBool(selectedSiteVariables("ADIntegration"))
                settings.ADAutoUserAdd = CBool(selectedSiteVariables("ADAutoUserAdd"))
                settings.ADAutoUserAddType = CType(selectedSiteVariables("ADAutoUserAddType"), Jallavik.Cms.Common.EkEnumeration.AutoAddUserTypes)
                settings.ADAutoUserToGroup = CBool(selectedSiteVariables("ADAutoUserToGroup"))
                settings.ADDomainName = CStr(selectedSiteVariables("ADDomainName"))
                settings.FileSystemSupport = CBool(selectedSiteVariables("FileSystemSupport"))
                settings.PreApprovalGroup = CStr(selectedSiteVariables("PreApprovalGroup"))
                settings.PreApprovalGroupId = CStr(selectedSiteVariables("PreApprovalGroupID"))
                settings.EnableFontButtons = CBool(selectedSiteVariables("EnableFontButtons"))
                settings.RemoveStyles = CBool(selectedSiteVariables("RemoveStyles"))
                settings.PreserveWordStyles = CBool(selectedSiteVariables("PreserveWordStyles"))
                settings.PreserveWordClasses = CBool(selectedSiteVariables("PreserveWordClasses"))
                settings.MaxContentSize = CStr(selectedSiteVariables("MaxContentSize"))
                settings.MaxSummarySize = CStr(selectedSiteVariables("MaxSummarySize"))
                settings.IsAdInstalled = CBool(selectedSiteVariables("ADInstalled"))
                settings.AdValid = CBool(selectedSiteVariables("AdValid"))
                If Not IsNothing(selectedSiteVariables("ModuleLicenses")) Then
                    ' ModuleLicenses is a 1-based collection copied into a 0-based array, e.g.
                    ' three entries fill Licenses(0) to Licenses(2); when present but empty,
                    ' ModuleLicense is set to Nothing.
                    If (selectedSiteVariables("ModuleLicenses").count > 0) Then
                        ReDim Licenses(CInt(selectedSiteVariables("ModuleLicenses").count - 1))
                        For counter = 1 To CInt(selectedSiteVariables("ModuleLicenses").count)
                            licenseItem = selectedSiteVariables("ModuleLicenses")(counter)
                            Licenses(counter - 1) = New LicenseData
                            Licenses(counter - 1).Id = CLng(licenseItem("ID"))
                            Licenses(counter - 1).Type = CStr(licenseItem("Type"))
                            Licenses(counter - 1).License = CStr(licenseItem("License"))
                        Next
                    End If

                    settings.ModuleLicense = Licenses
                End If
                settings.VerifyUserOnAdd = CBool(selectedSiteVariables("VerifyUserOnAdd"))
                settings.EnablePreApproval = CBool(selectedSiteVariables("EnablePreApproval"))
                settings.AsynchronousLocation = CStr(selectedSiteVariables("AsynchLocation"))
                settings.AsynchronousStaging = CStr(selectedSiteVariables("AsynchStaging"))
                settings.Accessibility = CStr(selectedSiteVariables("Accessibility"))
                ' DirectCast requires these entries to be of the named types or Nothing; any other
                ' type throws and is rewrapped below.
                settings.PaymentSettings = DirectCast(selectedSiteVariables("PaymentSettings"), PaymentSettingsData)
                settings.LDAPSettings = DirectCast(selectedSiteVariables("LDAPSettings"), LDAPSettingsData)
                settings.PasswordRegexSettings = DirectCast(selectedSiteVariables("PasswordRegexSettings"), PasswordRegexSettingsData)
            End If

        Catch ex As Exception
            ' Only the message survives this rewrap; the method tag and original stack are not
            ' kept.
            Throw New Exception(ex.Message)
        End Try
        Return settings
    End Function

    Public Function GetSites() As Generic.List(Of FolderData) _
    Implements ISite.GetSites
        Dim sites As Generic.List(Of FolderData)
        Try
            ' Failures go to EkException.ThrowException, and Nothing is returned if that call
            ' returns; the next two wrappers follow the same pattern.
            sites = (New EkSiteRW(m_RequestInfo)).GetSites()
        Catch ex As Exception
            EkException.ThrowException(ex)
            sites = Nothing
        End Try

        Return sites
    End Function

    Public Function GetSiteList() As Generic.Dictionary(Of Long, String) Implements ISite.GetSiteList
        Dim sites As Generic.Dictionary(Of Long, String)
        Try
            sites = (New EkSiteRW(m_RequestInfo)).GetSiteList()
        Catch ex As Exception
            EkException.ThrowException(ex)
            sites = Nothing
        End Try
        Return sites
    End Function

    Public Function GetSiteId(host As String) As Long Implements ISite.GetSiteId
        Dim retVal As Long
        Try
            ' Returns 0 when the lookup fails and ThrowException returns.
            retVal = (New EkSiteRW(m_RequestInfo)).GetSiteId(host)
        Catch ex As Exception
            EkException.ThrowException(ex)
            retVal = 0
        End Try
        Return retVal
    End Function

    Public Function GetMultiSiteList(RevertLinks As Boolean) As Generic.List(Of FolderDomainData) Implements ISite.GetMultiSiteList
        Dim sites As Generic.List(Of FolderDomainData) = Nothing

        Try
            ' The reverted and normal lists are cached under separate application-wide keys, so
            ' both forms can be held at once.
            Dim cacheKey As String = If(RevertLinks, "JallavikMultiSiteListRevert", "JallavikMultiSiteList")
            sites = DirectCast(Cache.ApplicationCache.Get(Of Object)(cacheKey), Generic.List(Of FolderDomainData))
            If (sites Is Nothing) Then

                ' Double-checked fill: the second lookup inside the lock stops a caller that
                ' waited on the lock from loading the list again.
                SyncLock domainRegEx
                    sites = DirectCast(Cache.ApplicationCache.Get(Of Object)(cacheKey), Generic.List(Of FolderDomainData))

                    If (sites Is Nothing) Then
                        sites = (New EkSiteRW(m_RequestInfo)).GetMultiSiteList(RevertLinks)


                        Jallavik.Cms.Common.Cache.ApplicationCache.Insert(cacheKey, sites)
                    End If
                End SyncLock
            End If
        Catch ex As Exception
            EkException.ThrowException(ex)
            sites = Nothing
        End Try
        Return sites
    End Function

    ''' <summary>
    ''' Merges Items over the current site variables into a complete update table, applies it
    ''' through the configuration strategies and the data layer, then re-checks the licence's user
    ''' limit and finally adds, deletes or updates module licences. Only callers whose permission
    ''' hash has IsAdmin may proceed.
    ''' </summary>
    Public Sub UpdateSiteVariables(ByVal CallerId As Int64, ByVal Items As Hashtable) Implements ISite.UpdateSiteVariables
        Dim objLi As New License.EkLicenses
        Dim m_CurrentUsersCount As Integer = 0
        Dim htSiteVariable As Hashtable
        Dim htSiteVar As Hashtable
        Dim htTmp As Hashtable
        Dim iCtr2 As Integer = 0
        Dim lADAuthentication As Long = 0
        Dim DataAccess As EkSiteRW = New EkSiteRW(m_RequestInfo)

        Try
            ' Nothing as ItemID becomes 0; a site request reaches IsAdmin only for the internal
            ' admin, a cookie-matched built-in user or a member whose first group id is 1.
            htSiteVariable = Me.GetPermissions(CallerId, Nothing, 0, "Site")
            If htSiteVariable("IsAdmin") = False Then
                If (m_refMsg Is Nothing) Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                EkException.ThrowException(New Exception(m_refMsg.GetMessage("com: user does not have permission")))
            End If

            ' The current values supply every key the caller left out; this snapshot is also the
            ' source of the older values assembled when the user limit is exceeded.
            htSiteVar = Me.GetSiteVariables(CallerId, False)
            htTmp = New Hashtable

            ' Several input keys differ from the stored names: LicenseKey falls back to LicKey and
            ' AppLanguage falls back to Language.
            If Items.ContainsKey("LicenseKey") Then
                htTmp.Add("LicenseKey", Items("LicenseKey"))
            Else
                htTmp.Add("LicenseKey", htSiteVar("LicKey"))
            End If

            If Items.ContainsKey("PasswordRegexSettings") Then
                htTmp.Add("PasswordRegexSettings", Items("PasswordRegexSettings"))
            Else
                htTmp.Add("PasswordRegexSettings", htSiteVar("PasswordRegexSettings"))
            End If

            If Items.ContainsKey("AppLanguage") Then
                htTmp.Add("AppLanguage", Items("AppLanguage"))
            Else
                htTmp.Add("AppLanguage", htSiteVar("Language"))
            End If

            If Items.ContainsKey("Currency") Then
                htTmp.Add("Currency", Items("Currency"))
            Else
                htTmp.Add("Currency", htSiteVar("Currency"))
            End If

            If Items.ContainsKey("SystemEmail") Then
                htTmp.Add("SystemEmail", Items("SystemEmail"))
            Else
                htTmp.Add("SystemEmail", htSiteVar("SystemEmail"))
            End If

            If Items.ContainsKey("EnableMessaging") Then
                htTmp.Add("EnableMessaging", Items("EnableMessaging"))
            Else
                htTmp.Add("EnableMessaging", htSiteVar("EnableMessaging"))
            End If

            If Items.ContainsKey("AsynchLocation") Then
                htTmp.Add("AsynchLocation", Items("AsynchLocation"))
            Else
                htTmp.Add("AsynchLocation", htSiteVar("AsynchLocation"))
            End If

            If Items.ContainsKey("AsynchStaging") Then
                htTmp.Add("AsynchStaging", Items("AsynchStaging"))
            Else
                htTmp.Add("AsynchStaging", htSiteVar("AsynchStaging"))
            End If

            If Items.ContainsKey("FileSystemSupport") Then
                htTmp.Add("FileSystemSupport", Items("FileSystemSupport"))
            Else
                htTmp.Add("FileSystemSupport", htSiteVar("FileSystemSupport"))
            End If

            ' A present but empty size becomes 65000 rather than the stored value; only a missing
            ' key keeps the stored value. MaxSummarySize below follows the same rule.
            If (Items.ContainsKey("MaxContentSize")) Then
                If (Items("MaxContentSize").ToString() <> "") Then
                    htTmp.Add("MaxContentSize", Items("MaxContentSize"))
                Else
                    htTmp.Add("MaxContentSize", 65000)
                End If
            Else
                htTmp.Add("MaxContentSize", htSiteVar("MaxContentSize"))
            End If

            If (Items.ContainsKey("MaxSummarySize")) Then
                If (Items("MaxSummarySize").ToString() <> "") Then
                    htTmp.Add("MaxSummarySize", Items("MaxSummarySize"))
                Else
                    htTmp.Add("MaxSummarySize", 65000)
                End If
            Else
                htTmp.Add("MaxSummarySize", htSiteVar("MaxSummarySize"))
            End If

            ' dirty work-around to strip Invalid AD Settings sent 
            ' back via the Admin Site Settings UI. If the license for AD is
            ' flagged as Invalid, and someone changes one of these invalid configs, and
            ' saves, this code will Fix the problem. When we are Referencing htSiteVar that is obviously
            ' stale data captured when the site settings were loaded. Note also that if there is 
            ' a problem with an UPDATE to these fields that we get no audit trail. 
            ' this work around forcibly changes them back to the valid settings within DB if
            ' they hack the data entered in the admin UI.
            If Items.ContainsKey("ADAuthentication") Then
                ' A missing ADAuthentication leaves this at 0, so the guard below only fires when
                ' 1 is explicitly requested.
                lADAuthentication = CLng(Items("ADAuthentication"))
            End If
            ' Refuses an update that asks for ADAuthentication 1 together with any AD key while
            ' the stored AdValid flag is False; other ADAuthentication values pass this check.
            If htSiteVar("AdValid") = False AndAlso lADAuthentication = 1 AndAlso (Items.ContainsKey("ADAuthentication") OrElse Items.ContainsKey("ADIntegration") OrElse Items.ContainsKey("ADAutoUserAdd") OrElse Items.ContainsKey("ADAutoUserToGroup") OrElse Items.ContainsKey("ADDomainName")) Then
                If (m_refMsg Is Nothing) Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                Throw New Exception(m_refMsg.GetMessage("com: invalid ad license for config update"))
            End If

            If Items.ContainsKey("ADAuthentication") Then
                htTmp.Add("ADAuthentication", CLng(Items("ADAuthentication")))
            Else
                htTmp.Add("ADAuthentication", CLng(htSiteVar("ADAuthentication")))
            End If

            ' AD settings cascade: ADAuthentication 0 forces ADIntegration False and ADDomainName
            ' empty, and ADIntegration False forces both auto-add flags False. Example: Items with
            ' ADAuthentication 0 and ADAutoUserAdd True stores ADIntegration False and
            ' ADAutoUserAdd False.
            If CLng(htTmp("ADAuthentication")) = 0 Then
                htTmp.Add("ADIntegration", False)
            Else
                If Items.ContainsKey("ADIntegration") Then
                    htTmp.Add("ADIntegration", CBool(Items("ADIntegration")))
                Else
                    htTmp.Add("ADIntegration", CBool(htSiteVar("ADIntegration")))
                End If
            End If

            ' Reads the value chosen just above, so this block must stay after the ADIntegration
            ' decision.
            If htTmp("ADIntegration") = False Then
                htTmp.Add("ADAutoUserAdd", False)
            Else
                If Items.ContainsKey("ADAutoUserAdd") Then
                    htTmp.Add("ADAutoUserAdd", CBool(Items("ADAutoUserAdd")))
                Else
                    htTmp.Add("ADAutoUserAdd", CBool(htSiteVar("ADAutoUserAdd")))
                End If
            End If

            ' The auto-add type is not part of the cascade and is always taken from Items or the
            ' stored value.
            If Items.ContainsKey("ADAutoUserAddType") Then
                htTmp.Add("ADAutoUserAddType", Items("ADAutoUserAddType"))
            Else
                htTmp.Add("ADAutoUserAddType", htSiteVar("ADAutoUserAddType"))
            End If

            If htTmp("ADIntegration") = False Then
                htTmp.Add("ADAutoUserToGroup", False)
            Else
                If Items.ContainsKey("ADAutoUserToGroup") Then
                    htTmp.Add("ADAutoUserToGroup", CBool(Items("ADAutoUserToGroup")))
                Else
                    htTmp.Add("ADAutoUserToGroup", CBool(htSiteVar("ADAutoUserToGroup")))
                End If
            End If

            If CLng(htTmp("ADAuthentication")) = 0 Then
                htTmp.Add("ADDomainName", "")
            Else
                If Items.ContainsKey("ADDomainName") Then
                    htTmp.Add("ADDomainName", Items("ADDomainName"))
                Else
                    htTmp.Add("ADDomainName", htSiteVar("ADDomainName"))
                End If
            End If

            If Items.ContainsKey("EnableFontButtons") Then
                htTmp.Add("EnableFontButtons", Items("EnableFontButtons"))
            Else
                htTmp.Add("EnableFontButtons", htSiteVar("EnableFontButtons"))
            End If

            If Items.ContainsKey("RemoveStyles") Then
                htTmp.Add("RemoveStyles", Items("RemoveStyles"))
            Else
                htTmp.Add("RemoveStyles", htSiteVar("RemoveStyles"))
            End If

            If Items.ContainsKey("PreserveWordStyles") Then
                htTmp.Add("PreserveWordStyles", Items("PreserveWordStyles"))
            Else
                htTmp.Add("PreserveWordStyles", htSiteVar("PreserveWordStyles"))
            End If

            If Items.ContainsKey("PreserveWordClasses") Then
                htTmp.Add("PreserveWordClasses", Items("PreserveWordClasses"))
            Else
                htTmp.Add("PreserveWordClasses", htSiteVar("PreserveWordClasses"))
            End If

            If Items.ContainsKey("PreApprovalGroup") Then
                htTmp.Add("PreApprovalGroup", Items("PreApprovalGroup"))
            Else
                htTmp.Add("PreApprovalGroup", htSiteVar("PreApprovalGroup"))
            End If

            If Items.ContainsKey("PublishPdfEnabled") Then
                htTmp.Add("PublishPdfEnabled", Items("PublishPdfEnabled"))
            Else
                htTmp.Add("PublishPdfEnabled", htSiteVar("PublishPdfEnabled"))
            End If

            If Items.ContainsKey("VerifyUserOnAdd") Then
                htTmp.Add("VerifyUserOnAdd", Items("VerifyUserOnAdd"))
            Else
                htTmp.Add("VerifyUserOnAdd", htSiteVar("VerifyUserOnAdd"))
            End If

            If Items.ContainsKey("EnablePreApproval") Then
                htTmp.Add("EnablePreApproval", Items("EnablePreApproval"))
            Else
                htTmp.Add("EnablePreApproval", htSiteVar("EnablePreApproval"))
            End If

            If Items.ContainsKey("accessibility") Then
                htTmp.Add("accessibility", Items("accessibility"))
            Else
                htTmp.Add("accessibility", htSiteVar("accessibility"))
            End If

            ' PaymentOptions is taken from Items and logged only when it differs from the stored
            ' value; an equal value is kept without a log entry.
            If (Items.ContainsKey("PaymentOptions") AndAlso htSiteVar("PaymentOptions") <> Items("PaymentOptions")) Then
                htTmp.Add("PaymentOptions", Items("PaymentOptions"))

                Log.WriteMessage("Payment Options Updated: " & Items("PaymentOptions").ToString(), New String() {"CommerceRightsAccess"}, GetLogProperties())
            Else
                htTmp.Add("PaymentOptions", htSiteVar("PaymentOptions"))
            End If

            ' Before-update strategies can cancel through CheckCancelAction before anything is
            ' written; after-update strategies run only once the write has returned.
            ExecuteBeforeUpdateStrategies(htTmp)

            DataAccess.UpdateSiteVariables(htTmp)

            ExecuteAfterUpdateStrategies(htTmp)

            ' Re-reads with a flush so the licence check sees the values just written rather than
            ' cached ones.
            htSiteVariable = Me.GetSiteVariables(CallerId, True)
            ' Counts users of every type through the data layer; this number is compared with
            ' MaxUsersAllowed below.
            m_CurrentUsersCount = DataAccess.GetUserCount(EkEnumeration.UserTypes.NotApplicable)

            'update license check
            objLi.SetLicenses(CStr(htSiteVariable("LicKey")), "", "")
            objLi.ServerName = m_RequestInfo.HostUrl
            objLi.VarStatus = Me.CMSGetStatus

            ' A licence reporting 0 maximum users skips the user-limit check entirely.
            If objLi.GetMaxUsers() = 0 Then
            Else
                ' When the stored licence key is non-empty, the user count is above
                ' MaxUsersAllowed and that limit is not -2, the older values from htSiteVar are
                ' assembled into a new table.
                If Not String.IsNullOrEmpty(htSiteVariable("LicKey")) AndAlso m_CurrentUsersCount > htSiteVariable("MaxUsersAllowed") AndAlso htSiteVariable("MaxUsersAllowed") <> -2 Then
                    htTmp = New Hashtable
                    htTmp.Add("LicenseKey", htSiteVar("LicKey"))
                    htTmp.Add("AppLanguage", htSiteVar("Language"))
                    htTmp.Add("SystemEmail", htSiteVar("SystemEmail"))
                    htTmp.Add("EnableMessaging", htSiteVar("EnableMessaging"))
                    htTmp.Add("MaxContentSize", htSiteVar("MaxContentSize"))
                    htTmp.Add("MaxSummarySize", htSiteVar("MaxSummarySize"))
                    htTmp.Add("PreApprovalGroup", htSiteVar("PreApprovalGroupID"))
                    htTmp.Add("ADAuthentication", htSiteVar("ADAuthentication"))
                    htTmp.Add("ADIntegration", htSiteVar("ADIntegration"))
                    htTmp.Add("ADAutoUserAdd", htSiteVar("ADAutoUserAdd"))
                    htTmp.Add("ADAutoUserAddType", htSiteVar("ADAutoUserAddType"))
                    htTmp.Add("ADAutoUserToGroup", htSiteVar("ADAutoUserToGroup"))
                    htTmp.Add("ADDomainName", htSiteVar("ADDomainName"))
                    htTmp.Add("FileSystemSupport", htSiteVar("FileSystemSupport"))
                    htTmp.Add("EnableFontButtons", htSiteVar("EnableFontButtons"))
                    htTmp.Add("RemoveStyles", htSiteVar("RemoveStyles"))
                    htTmp.Add("PreserveWordStyles", htSiteVar("PreserveWordStyles"))
                    htTmp.Add("PreserveWordClasses", htSiteVar("PreserveWordClasses"))
                    htTmp.Add("PublishPdfEnabled", htSiteVar("PublishPdfEnabled"))

                    If m_CurrentUsersCount <= htSiteVariable("MaxUsersAllowed") Then
                        ExecuteBeforeUpdateStrategies(htTmp)
                        DataAccess.UpdateSiteVariables(htTmp)
                        ExecuteAfterUpdateStrategies(htTmp)

                        If (m_refMsg Is Nothing) Then
                            m_refMsg = New EkMessageHelper(m_RequestInfo)
                        End If
                    Else

                        If (m_refMsg Is Nothing) Then
                            m_refMsg = New EkMessageHelper(m_RequestInfo)
                        End If

                        ' The message appends how many users are over the limit, e.g. 120 users
                        ' against 100 allowed adds 20; the values written above remain stored when
                        ' this throws, and module licences are not processed.
                        Throw New Exception((String.Format(m_refMsg.GetMessage("com: too many users to update license") & " " & (m_CurrentUsersCount - htSiteVariable("MaxUsersAllowed")))))
                    End If
                End If
            End If

            If Items.ContainsKey("ModuleLicenses") Then
                ' Each module licence entry is turned into a hashtable with ID, License and Type;
                ' a container that is not a Hashtable is read with string keys 0, 1 and so on, a
                ' Hashtable with integer keys.
                For iCtr2 = 0 To (Items.Item("ModuleLicenses").Count - 1)
                    If Convert.ToString(Items.Item("ModuleLicenses").GetType()) <> "System.Collections.Hashtable" Then
                        htTmp = New Hashtable
                        htTmp.Add("ID", Items("ModuleLicenses")(CStr(iCtr2))("ID"))
                        htTmp.Add("License", Items("ModuleLicenses")(CStr(iCtr2))("License"))
                        htTmp.Add("Type", Items("ModuleLicenses")(CStr(iCtr2))("Type"))
                    Else
                        htTmp = Items("ModuleLicenses")(iCtr2)
                    End If

                    htTmp.Remove("Type")
                    ' Type is always stored as 0 whatever the caller sent; an entry with ID 0 and
                    ' an empty licence matches none of the three cases below and is skipped.
                    htTmp.Add("Type", 0)

                    ' CASE 1: not previously set license added license, add ModuleLicense
                    If htTmp("ID") = 0 AndAlso Len(htTmp("License")) > 0 Then
                        'id = 0; does not exists in db, add
                        ExecuteBeforeAddStrategies(htTmp)
                        DataAccess.AddModuleLicense(htTmp) ' add record to db
                        ExecuteAfterAddStrategies(htTmp)
                    End If

                    ' CASE 2: previously set license has been deleted, delete license; do not add license
                    If htTmp("ID") > 0 AndAlso Len(htTmp("License")) = 0 Then
                        'if id > 0; license has been deleted, delete from db
                        ExecuteBeforeDeleteStrategies(htTmp)
                        DataAccess.DeleteModuleLicenseByID(htTmp("ID"))
                        ExecuteAfterDeleteStrategies(htTmp)
                    End If

                    ' CASE 3: previously set license has been modified, update license
                    'If id > 0; license has been modified, update db
                    If htTmp("ID") > 0 AndAlso Len(htTmp("License")) > 0 Then
                        'license has some value; likely added license
                        ExecuteBeforeUpdateStrategies(htTmp)
                        DataAccess.UpdateModuleLicense(htTmp)
                        ExecuteAfterUpdateStrategies(htTmp)
                    End If

                Next
            End If

        Catch ex As Exception
            ' Rethrows the same exception; the Finally only drops the licence object.
            Throw (ex)
        Finally
            objLi = Nothing
        End Try

    End Sub

    Public Function CMSGetStatus() As String Implements ISite.CMSGetStatus
        Dim DataAccess As New EkServerlicense

        Try
            ' Returns an empty string instead of throwing when the licence status call fails.
            CMSGetStatus = DataAccess.CMSGetStatus()
        Catch ex As Exception
            CMSGetStatus = ""
        End Try

    End Function

    Public Function EncryptString(ByVal bEncrypt As Boolean, ByVal szText As String) As String Implements ISite.EncryptString
        Dim DataAccess As New EkServerlicense
        ' A caller id of 0 gets an empty string instead of the data-layer result.
        If m_iCallerId <> 0 Then
            EncryptString = DataAccess.EncryptString(bEncrypt, szText)
        Else
            EncryptString = ""
        End If

    End Function

    Public Function GetEditorInternal() As String Implements ISite.GetEditorInternal
        ' Both the application path followed by version.xml and the element text pass through
        ' EkFunctions.EncodeString before being wrapped in an internal element.
        Return "<internal href=""" & EkFunctions.EncodeString(True, m_RequestInfo.ApplicationPath & "version.xml") & """>" & EkFunctions.EncodeString(True, "installation") & "</internal>"
    End Function ' GetXMLEditorInternal


    '
    ' Purpose: returns a string with xml editor build information
    '
    'This function is not being used and we are simply getting the code from string rather than returning an XML file
    Public Function GetEditorInternal(ByVal type As Integer) As Byte() Implements ISite.GetEditorInternal

        Dim sAnon As String = "EDITOR_LICENSE_KEY_XML_PLACEHOLDER"
        Dim sUser As String = "EDITOR_LICENSE_KEY_WIFX_PLACEHOLDER"
        'Return the plain text file for now instead of encrypted text file.

        Dim bytes() As Byte = Nothing

        ' Type 0 selects the first string and any other value the second; the method returns the
        ' UTF-8 bytes of that string.
        If type = 0 Then

            bytes = System.Text.Encoding.UTF8.GetBytes(sAnon)
        Else
            bytes = System.Text.Encoding.UTF8.GetBytes(sUser)
        End If

        Dim str As String = System.Text.Encoding.UTF8.GetString(bytes)

        Return bytes

    End Function ' GetXMLEditorInternal


    Public Function GetInternal() As String Implements ISite.GetInternal
        Dim sSiteLicense As String = ""
        Dim sRes As String = ""
        Dim DataAccess As New EkServerlicense
        Dim htSiteVar As New Hashtable

        ' The data-layer value is returned only for a nonzero caller, when CMSGetStatus equals the
        ' fixed string below and the LicKey site variable matches the Like pattern; every other
        ' path, including an exception, returns an empty string.
        If m_iCallerId <> 0 Then
            If CMSGetStatus() = "EtEikdr38pLaRM83 8432kdf daamkj df" Then
                Try
                    htSiteVar = GetSiteVariables()
                    If htSiteVar.Count > 0 Then
                        sSiteLicense = CStr(htSiteVar("LicKey"))
                    End If

                    If sSiteLicense Like "([*]*)*[?]#*" Then
                        sRes = DataAccess.GetInternal()
                    End If
                Catch ex As Exception
                    sRes = ""
                End Try
            End If

        End If

        Return sRes

    End Function ' GetInternal


    ''' <summary>
    ''' Configuration strategies are loaded on first use and kept for the life of this instance, so
    ''' every Execute helper below walks the same list.
    ''' </summary>
    Protected ReadOnly Property StrategyList() As Generic.List(Of ConfigurationStrategy)
        Get
            If _strategyList Is Nothing Then
                _strategyList = ObjectFactory.GetStrategyList(Of ConfigurationStrategy)("Configuration")
            End If
            Return _strategyList
        End Get
    End Property
    Private _strategyList As Generic.List(Of ConfigurationStrategy)

    ''' <summary>
    ''' Each strategy gets fresh event args carrying the request; CheckCancelAction is called right
    ''' after it with this helper's method name, so a strategy that requests cancellation is handled
    ''' before the next one runs.
    ''' </summary>
    Private Sub ExecuteBeforeUpdateStrategies(ByVal sitevar As Hashtable)
        For Each strategy As ConfigurationStrategy In StrategyList
            Dim args As New CmsEventArgs
            args.RequestInformation = m_RequestInfo
            strategy.OnBeforeUpdateConfiguration(sitevar, args)
            strategy.CheckCancelAction(System.Reflection.MethodInfo.GetCurrentMethod.Name, args)
        Next
    End Sub
    ''' <summary>
    ''' After-update hooks have no cancel check and run only once the data-layer call has returned.
    ''' </summary>
    Private Sub ExecuteAfterUpdateStrategies(ByVal sitevar As Hashtable)
        For Each strategy As ConfigurationStrategy In StrategyList
            Dim args As New CmsEventArgs
            args.RequestInformation = m_RequestInfo
            strategy.OnAfterUpdateConfiguration(sitevar, args)
        Next
    End Sub
    ''' <summary>
    ''' Same pattern for module licence additions, with a cancel check after each strategy.
    ''' </summary>
    Private Sub ExecuteBeforeAddStrategies(ByVal sitevar As Hashtable)
        For Each strategy As ConfigurationStrategy In StrategyList
            Dim args As New CmsEventArgs
            args.RequestInformation = m_RequestInfo
            strategy.OnBeforeAddConfiguration(sitevar, args)
            strategy.CheckCancelAction(System.Reflection.MethodInfo.GetCurrentMethod.Name, args)
        Next
    End Sub
    ''' <summary>
    ''' Runs after a licence row has been added, with no cancel check.
    ''' </summary>
    Private Sub ExecuteAfterAddStrategies(ByVal sitevar As Hashtable)
        For Each strategy As ConfigurationStrategy In StrategyList
            Dim args As New CmsEventArgs
            args.RequestInformation = m_RequestInfo
            strategy.OnAfterAddConfiguration(sitevar, args)
        Next
    End Sub
    ''' <summary>
    ''' Same pattern for licence deletion, with a cancel check after each strategy.
    ''' </summary>
    Private Sub ExecuteBeforeDeleteStrategies(ByVal sitevar As Hashtable)
        For Each strategy As ConfigurationStrategy In StrategyList
            Dim args As New CmsEventArgs
            args.RequestInformation = m_RequestInfo
            strategy.OnBeforeDeleteConfiguration(sitevar, args)
            strategy.CheckCancelAction(System.Reflection.MethodInfo.GetCurrentMethod.Name, args)
        Next
    End Sub
    ''' <summary>
    ''' Runs after a licence row has been deleted, with no cancel check.
    ''' </summary>
    Private Sub ExecuteAfterDeleteStrategies(ByVal sitevar As Hashtable)
        For Each strategy As ConfigurationStrategy In StrategyList
            Dim args As New CmsEventArgs
            args.RequestInformation = m_RequestInfo
            strategy.OnAfterDeleteConfiguration(sitevar, args)
        Next
    End Sub

    Public Function GetCorrectInfo(ByVal Info As String) As Boolean Implements ISite.GetCorrectInfo

        Dim bCorrectInfo As Boolean = False
        Dim DataAccess As EkSiteRW = New EkSiteRW(m_RequestInfo)

        Try
            Dim sSiteLicense As String = Trim(GetSiteVariables()("LicKey"))
            Dim iValA, iValB, iValC, iValD, iValDel, i As Integer

            If Info = "localhost" Or Info = "127.0.0.1" Then
                bCorrectInfo = True
            Else
                Dim ar As String() = Split(sSiteLicense, ",")
                If Len(sSiteLicense) > 0 Then
                    bCorrectInfo = True
                    For i = LBound(ar) To UBound(ar)
                        If CInt(IIf(ar(i).ToString.IndexOf("-8") <> -1, 1, InStr(UCase(ar(i)), "(" & UCase("cms44") & ")"))) Then
                            iValDel = InStr(UCase(ar(i)), "?")
                            iValA = CLng(Mid(ar(i), iValDel + 1, 1))
                            iValB = CLng(Mid(ar(i), iValDel + 4, 1))
                            iValC = CLng(Mid(ar(i), iValDel + 7, 1))
                            iValD = CLng(Mid(ar(i), iValDel + 10, 1))
                            ' The first and fourth digits must be equal, and the third must be the
                            ' last digit of the sum of the first two; one failing entry makes the
                            ' whole result False.
                            If Not (iValA = iValD And iValC = (iValA + iValB) Mod 10) Then
                                bCorrectInfo = False
                            End If
                        Else
                            bCorrectInfo = False
                        End If
                    Next
                End If
            End If

            Return bCorrectInfo

        Catch ex As Exception
            Return False
        Finally
        End Try

    End Function

#End Region

#Region "Language"

    ' This function returns all the Language as a Hashtable based on the Language ID

    Public Function GetLanguageByID(ByVal LanguageId As Integer) As Hashtable Implements ISite.GetLanguageByID
        Dim langs As Hashtable = Nothing
        Try
            ' Failures go to EkException.ThrowException, and Nothing is returned if that call
            ' returns.
            langs = (New EkLanguageRW(m_RequestInfo)).GetLanguageByID(LanguageId)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return langs
    End Function


    ' This function returns the languages in the given state as a data table

    Public Function GetLanguages(ByVal State As LanguageDataSet.LanguageState, Optional ByVal SortBy As LanguageDataSet.SortBy = Nothing, Optional ByVal SortDirection As LanguageDataSet.SortDirection = Nothing) As LanguageDataSet.LanguageDataTable
        Dim langs As LanguageDataSet.LanguageDataTable
        Try
            ' Omitted SortBy and SortDirection arrive as Nothing, which for these enums is their
            ' zero value.
            langs = (New EkLanguageRW(m_RequestInfo)).GetLanguages(State, SortBy, SortDirection)
        Catch ex As Exception
            EkException.ThrowException(ex)
            langs = Nothing
        End Try

        Return langs
    End Function


    ' This function returns all the Language as a Hashtable

    Public Function GetAllActiveLanguages() As Hashtable Implements ISite.GetAllActiveLanguages
        Dim langs As Hashtable = Nothing
        Try
            ' Same wrapper pattern; Nothing is returned if ThrowException returns.
            langs = (New EkLanguageRW(m_RequestInfo)).GetAllActiveLanguages()
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try

        Return langs
    End Function

    Public Sub UpdateSiteEnabledLanguages(ByVal LanguageIDs As String) Implements ISite.UpdateSiteEnabledLanguages
        Try
            Dim siteDataAccess As EkLanguageRW = New EkLanguageRW(m_RequestInfo)
            ' Enabled languages are saved first, then the system subscription settings are updated
            ' with the same id list.
            siteDataAccess.UpdateSiteEnabledLanguages(LanguageIDs)
            siteDataAccess.UpdateSystemSubscriptionSettings(LanguageIDs)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    Public Sub UpdatePaymentOptions(paymentOptions As PaymentSettingsData) Implements ISite.UpdatePaymentOptions
        Try
            Dim userRw As New EkUserRW(m_RequestInfo)
            Dim siteRw As New EkSiteRW(m_RequestInfo)

            ' Allowed only for the internal admin or a commerce admin; everyone else gets the
            ' permission message.
            If Not (m_iCallerId = EkConstants.InternalAdmin OrElse userRw.IsUserIdCommerceAdmin(m_iCallerId)) Then
                If (m_refMsg Is Nothing) Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                EkException.ThrowException(New Exception(m_refMsg.GetMessage("com: user does not have permission")))
            End If

            siteRw.UpdatePaymentOptions(paymentOptions)

            ' Logs the integer form of the new options under CommerceRightsAccess, with the user
            ' id and IP from GetLogProperties.
            Log.WriteMessage("Payment Options Updated: " & EkFunctions.GetIntegerFromPaymentSettings(paymentOptions).ToString(), New String() {"CommerceRightsAccess"}, GetLogProperties())
        Catch ex As Exception
            ' Logged here and rethrown with a bare Throw, which keeps the original exception and
            ' stack trace.
            EkException.LogException(ex)
            Throw
        End Try
    End Sub

    Public Sub UpdateSiteCurrency(ByVal currencyId As Integer) Implements ISite.UpdateSiteCurrency
        Try
            Dim siteRw As New EkSiteRW(m_RequestInfo)
            ' Writes the currency id through the data layer; failures are logged and rethrown
            ' unchanged.
            siteRw.UpdateSiteCurrency(currencyId)
        Catch ex As Exception
            EkException.LogException(ex)
            Throw
        End Try
    End Sub

    ' ######################################################################################
    '                   Task Permission API
    ' #####################################################################################
    Public Function SetTaskPermission(ByVal ID As Long, ByVal UserType As Integer, ByVal PermissionType As Integer) As Boolean Implements ISite.SetTaskPermission
        Dim DataAccess As EkContentRW
        Try
            DataAccess = New EkContentRW(m_RequestInfo)
            ' This three-argument overload treats 0 as item and language and takes the user from
            ' the request's CallerId; a site request grants IsAdmin only to full-access users.
            Dim htSiteVariable As Hashtable = Me.GetPermissions(0, 0, "Site")

            If htSiteVariable("IsAdmin") = False Then
                If (m_refMsg Is Nothing) Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                EkException.ThrowException(New Exception(m_refMsg.GetMessage("com: user does not have permission")))
            End If

            Return DataAccess.SetTaskPermission(ID, UserType, PermissionType)

        Catch ex As Exception
            ' The rewrap keeps only the message with the method tag appended.
            Throw New Exception(ex.Message & " [EkSite->SetTaskPermission]")
        End Try
    End Function

    Public Function GetTaskPermission(ByVal ID As Long, ByVal UserType As Integer) As Long Implements ISite.GetTaskPermission
        Dim DataAccess As EkContentRW
        Try
            DataAccess = New EkContentRW(m_RequestInfo)
            ' Same three-argument permission call as SetTaskPermission, with the request's
            ' CallerId as the user.
            Dim htSiteVariable As Hashtable = Me.GetPermissions(0, 0, "Site")

            Return DataAccess.GetTaskPermission(ID, UserType)

        Catch ex As Exception
            Throw New Exception(ex.Message & " [EkSite->GetTaskPermission]")
        End Try
    End Function

    Public Function IsTaskPermissionInherited(ByVal ID As Long) As Boolean Implements ISite.IsTaskPermissionInherited
        Dim DataAccess As EkContentRW
        Try
            DataAccess = New EkContentRW(m_RequestInfo)
            ' Same permission call, then the inheritance flag is read for ID.
            Dim htSiteVariable As Hashtable = Me.GetPermissions(0, 0, "Site")

            Return DataAccess.IsTaskPermissionInherited(ID)

        Catch ex As Exception
            Throw New Exception(ex.Message & " [EkSite->IsTaskPermissionInherited]")
        End Try
    End Function

    Public Function BreakTaskPermissionInherit(ByVal ID As Long) As Boolean Implements ISite.BreakTaskPermissionInherit
        Dim DataAccess As EkContentRW
        Try
            DataAccess = New EkContentRW(m_RequestInfo)
            ' Admin check identical to SetTaskPermission before inheritance is broken for ID.
            Dim htSiteVariable As Hashtable = Me.GetPermissions(0, 0, "Site")

            If htSiteVariable("IsAdmin") = False Then
                If (m_refMsg Is Nothing) Then
                    m_refMsg = New EkMessageHelper(m_RequestInfo)
                End If
                EkException.ThrowException(New Exception(m_refMsg.GetMessage("com: user does not have permission")))
            End If

            Return DataAccess.BreakTaskPermissionInherit(ID)

        Catch ex As Exception
            Throw New Exception(ex.Message & " [EkSite->BreakTaskPermissionInherit]")
        End Try
    End Function

    Private Function GetLogProperties() As Generic.Dictionary(Of String, Object)
        ' User id and remote IP from the request, attached to the payment audit messages.
        Return New Generic.Dictionary(Of String, Object) From {{"UserId", m_RequestInfo.UserId}, {"IPAddress", m_RequestInfo.RemoteIP}}
    End Function

#End Region

#Region "Synchronization"

    Public Function IsSyncReviewPending() As Boolean Implements ISite.IsSyncReviewPending
        Try
            ' Any failure goes to EkException.ThrowException, and False is returned if that call
            ' returns.
            Return (New EkSiteRW(m_RequestInfo)).IsSyncReviewPending()
        Catch ex As Exception
            EkException.ThrowException(ex)
            Return False
        End Try
    End Function

    Public Function GetSyncConflictList(objectType As EkEnumeration.CMSObjectTypes, reviewed As Boolean) As Generic.List(Of SyncResolveData) _
        Implements ISite.GetSyncConflictList
        Dim data As Generic.List(Of SyncResolveData)

        Try
            data = (New EkSiteRW(m_RequestInfo)).GetSyncConflictList(objectType, reviewed)
        Catch ex As Exception
            EkException.ThrowException(ex)
            ' Falls back to an empty list rather than Nothing if ThrowException returns; the next
            ' overload does the same.
            data = New Generic.List(Of SyncResolveData)
        End Try

        Return data
    End Function

    Public Function GetSyncConflictList(reviewed As Boolean) As Generic.List(Of SyncResolveData) _
        Implements ISite.GetSyncConflictList
        Dim data As Generic.List(Of SyncResolveData)

        Try
            data = (New EkSiteRW(m_RequestInfo)).GetSyncConflictList(reviewed)
        Catch ex As Exception
            EkException.ThrowException(ex)
            data = New Generic.List(Of SyncResolveData)
        End Try

        Return data
    End Function

    Public Sub UpdateConflictReview(ByVal data As Generic.List(Of SyncResolveData)) _
        Implements ISite.UpdateConflictReview

        Try
            ' Saves the review state for the given conflicts; failures go to
            ' EkException.ThrowException.
            Call (New EkSiteRW(m_RequestInfo)).UpdateConflictReview(data)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    Public Sub ResolveSyncConflicts() Implements ISite.ResolveSyncConflicts
        Try
            ' Asks the data layer to resolve the pending conflicts; failures go to
            ' EkException.ThrowException.
            Call (New EkSiteRW(m_RequestInfo)).ResolveSyncConflicts()
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

    Public Function SyncConflictsExist() As Boolean Implements ISite.SyncConflictsExist
        Dim conflictState As Boolean = False
        Try
            ' Stays False if the check fails and ThrowException returns.
            conflictState = (New EkSiteRW(m_RequestInfo)).SyncConflictsExist
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return conflictState
    End Function

    Public Function IsValidVersion() As Boolean Implements ISite.IsValidVersion
        Try
            ' Any failure is answered with False instead of an exception.
            Return (New EkSiteRW(m_RequestInfo)).IsValidVersion()
        Catch
            Return False
        End Try
    End Function

    Public Function GetAllSynchedRows(ByVal tableName As String) As DataSet Implements ISite.GetAllSynchedRows
        Try
            ' Any failure returns Nothing; the log and custom-entity readers below behave the same
            ' way.
            Return (New EkSiteRW(m_RequestInfo)).GetAllSynchedRows(tableName)
        Catch
            Return Nothing
        End Try
    End Function

    Public Function GetSyncLog() As Generic.List(Of Global.SyncLogData) Implements ISite.GetSyncLog
        Try
            Return (New EkSiteRW(m_RequestInfo)).GetSyncLog()
        Catch
            Return Nothing
        End Try
    End Function

    Public Function GetSyncLog(ByVal logId As Integer) As Global.SyncLogData Implements ISite.GetSyncLog
        Try
            Return (New EkSiteRW(m_RequestInfo)).GetSyncLog(logId)
        Catch
            Return Nothing
        End Try
    End Function


    Public Function GetAllCustomEntities() As Generic.List(Of String) Implements ISite.GetAllCustomEntities
        Try
            Return (New EkSiteRW(m_RequestInfo)).GetAllCustomEntities()
        Catch
            Return Nothing
        End Try
    End Function

#End Region

#Region "Workflow"

    Public Function GetWorkflowType(flowType As EkEnumeration.WorkflowType) As String Implements ISite.GetWorkflowType
        Dim typeName As String = String.Empty
        Try
            ' Returns an empty string if the lookup fails and ThrowException returns.
            typeName = (New EkSiteRW(m_RequestInfo)).GetWorkflowType(flowType)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
        Return typeName
    End Function

    Public Sub UpdateWorkflowType(typeName As String, flowType As EkEnumeration.WorkflowType) Implements ISite.UpdateWorkflowType
        Try
            ' Stores the type name for the given workflow type; failures go to
            ' EkException.ThrowException.
            Call (New EkSiteRW(m_RequestInfo)).UpdateWorkflowType(typeName, flowType)
        Catch ex As Exception
            EkException.ThrowException(ex)
        End Try
    End Sub

#End Region

End Class
