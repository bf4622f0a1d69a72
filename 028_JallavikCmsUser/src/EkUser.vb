' EkUser is a partial, sealed class whose shown part handles CMS login, license checks, credential
' validation and the merging of user preferences with defaults. The constructor keeps the request
' information and copies its caller id and site path, and every lazily built helper (message
' helper, user data access, Active Directory user) is created from that request information. The
' private login routine checks the license user limit before passing credentials to the data
' layer. ValidateUser authenticates against Active Directory first when a domain is given.
' pUserPreferences produces the same preference keys that GetUserPreferencesFromCollection reads
' back into a UserPreferenceData.
#Region "Imports"

Imports System.Data.SqlClient
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Extensibility.User
Imports Jallavik.Cms.Framework.Localization
Imports Jallavik.Cms.Framework.Membership
Imports Ek2FL = Jallavik.Cms.Framework.Membership
Imports Jallavik.Cms.Interfaces.Context
Imports Jallavik.Cms.Interfaces.Instrumentation
Imports Jallavik.Cms.Localization
Imports Jallavik.Cms.Managers
Imports Jallavik.Cms.Membership
Imports Jallavik.Cms.Services.Membership
Imports Jallavik.Cms.Settings
Imports Jallavik.Cms.Workarea
Imports Jallavik.ManagedReference.Framework.Configuration
Imports System.Net.Mail
Imports System.Collections.ObjectModel
Imports Jallavik.Cms.Commerce
Imports Jallavik.Cms.Core.BlackList
Imports Jallavik.Cms.Core.Configuration
Imports Jallavik.Cms.Extensibility.UserDetails

#End Region

''' <summary>Handles user functions</summary>
''' <remarks>
''' <pre>
''' Dim oUser As New Jallavik.Cms.User.EkUser(refContentApi.RequestInformation)  ' Instantiate the class
''' oUser.<em>[subroutine]</em>
''' </pre>
''' </remarks>
Partial Public NotInheritable Class EkUser
    Implements Jallavik.Cms.DataIO.IPermission

#Region "DataMembers"

    ''' <summary>
    ''' Every helper built in this class is created from this request information, so it must be set
    ''' before any of them is first used.
    ''' </summary>
    Private m_RequestInfo As Jallavik.Cms.Common.EkRequestInformation = Nothing
    Private m_iCallerId As Long = 0
    Private m_strSite As String = ""
    Private m_refMsg As Jallavik.Cms.Common.EkMessageHelper = Nothing
    Private m_VerifyUsersBeforeAdding As Boolean = False
    Private m_site_data As Hashtable = Nothing
    Private _userRw As DataIO.EkUserRW = Nothing
    Private _adUser As EkADUser = Nothing
    Private Auth As Jallavik.Cms.Common.Behaviors.User.ICMSAuthentication = Nothing
    Private _iPasswordValidation As Jallavik.Cms.Commerce.IPasswordValidation
    ''' <summary>
    ''' This will eventually become a full implementation of the UserService interface.
    ''' New methods should be added to IUserService, and not to EkUser.
    ''' </summary>
    Private _iUserservice As IUser
    Private _strategyList As List(Of Extensibility.UserStrategy)
    Private _userGroupStrategyList As List(Of Extensibility.UserGroupStrategy)
    Private _userCustomPropertyStrategyList As List(Of Extensibility.UserCustomPropertyStrategy)
#End Region

#Region "Constructors"

    ''' <summary>Constructs the EKUser object</summary>
    ''' <param name="RI">The <see cref="Common.EkRequestInformation">EkRequestInformation</see>.</param>
    ''' <remarks>
    ''' <pre>
    ''' Dim oUser As New Jallavik.Cms.User.EkUser(refCommonApi.RequestInformation)  ' Instantiate the class
    ''' oUser.<em>[subroutine]</em>
    ''' </pre>
    ''' </remarks>
    Public Sub New(ByVal RI As Common.EkRequestInformation)
        m_RequestInfo = RI
        ' The request information is validated before its CallerId and SitePath are copied into
        ' fields.
        Jallavik.Cms.Common.EkRequestInformation.ValidateRI(m_RequestInfo)
        m_iCallerId = m_RequestInfo.CallerId
        m_strSite = m_RequestInfo.SitePath
        VerifyUsersBeforeAdding()
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' The setter replaces only the request information. The caller id, the site path and any
    ''' helper already built were taken from the earlier value and are not refreshed.
    ''' </summary>
    Public Property RequestInformation() As Jallavik.Cms.Common.EkRequestInformation
        Get
            Return m_RequestInfo
        End Get
        Set(ByVal Value As Jallavik.Cms.Common.EkRequestInformation)
            m_RequestInfo = Value
        End Set
    End Property

    Public ReadOnly Property MessageHelper() As Jallavik.Cms.Common.EkMessageHelper
        Get
            ' Created on first use and then reused. pLogInUser fills the same field directly, so
            ' both paths share one instance.
            If (m_refMsg Is Nothing) Then
                m_refMsg = New Jallavik.Cms.Common.EkMessageHelper(m_RequestInfo)
            End If
            Return m_refMsg
        End Get
    End Property

    Private ReadOnly Property UserRw As Jallavik.Cms.DataIO.EkUserRW
        Get
            ' Built once per EkUser and reused. pLogInUser and ValidateUser each construct their
            ' own EkUserRW rather than using this cached one.
            If IsNothing(_userRw) Then
                _userRw = New Jallavik.Cms.DataIO.EkUserRW(m_RequestInfo)
            End If
            Return _userRw
        End Get
    End Property

    Private ReadOnly Property ADUser() As EkADUser
        Get
            If IsNothing(_adUser) Then
                _adUser = New EkADUser(m_RequestInfo)
            End If
            Return _adUser
        End Get
    End Property

#End Region

#Region "Methods"

#Region "Login"

    ''' <summary>
    ''' Any exception from the license server call becomes an empty status, so the license
    ''' evaluation in pLogInUser still proceeds.
    ''' </summary>
    Private Function CMSGetStatus() As String
        Dim status As String
        Dim ServerLicense As New Jallavik.Cms.DataIO.EkServerlicense
        Try
            status = ServerLicense.CMSGetStatus()
        Catch
            status = ""
        End Try
        Return status
    End Function
    ''' <summary>
    ''' Works out the allowed user count from the parameters, throws on a license violation, then
    ''' logs the user in through the data layer and returns its Hashtable.
    ''' </summary>
    Private Function pLogInUser(ByVal Parameters As Hashtable, ByVal username As String, ByVal Password As String, Optional ByVal Domain As String = "") As Hashtable
        Dim MyHash As New Hashtable
        Dim maxusers As Long
        Const UnLimited As Long = -1
        Dim lic_ As New License.EkLicenses
        Dim _DataIO As Jallavik.Cms.DataIO.EkUserRW
        Dim isMember As Boolean = False
        Dim forceLogin As Boolean = False

        Try
            If Parameters.ContainsKey("ForceLogin") Then
                forceLogin = CBool(Parameters.Item("ForceLogin"))
            End If
            _DataIO = New Jallavik.Cms.DataIO.EkUserRW(m_RequestInfo)

            maxusers = 0
            ' With no parameters at all the limit defaults to 10.
            If Parameters.Count = 0 Then
                maxusers = 10
            Else
                ' A missing LicKey makes Item return Nothing and Len(Nothing) returns 0, so the
                ' limit also falls back to 10 in that case.
                If Len(Parameters.Item("LicKey")) > 0 Then
                    lic_.SetLicenses(CType(Parameters.Item("LicKey"), String), "", "")
                    lic_.ServerName = RequestInformation.HostUrl
                    lic_.VarStatus = Me.CMSGetStatus
                    maxusers = lic_.GetMaxUsers
                    ' -1 from the license is replaced by 10, so the user-count check below
                    ' compares against 10.
                    If maxusers = UnLimited Then maxusers = 10
                Else
                    maxusers = 10
                End If
            End If
            ' A true "builtin" entry marks the login as a member login, which skips both license
            ' checks below.
            If EkFunctions.DoesKeyExist(Parameters, "builtin") AndAlso Parameters.Item("builtin") = True Then
                isMember = True
            Else
                isMember = False
            End If
            ' The checks run only when the limit is not -2 and the login is not builtin. A limit
            ' of 0 rejects non-member users. Any other limit rejects everyone once the total user
            ' count exceeds it, e.g. limit 10 with 11 users throws the locked message.
            If (Not (maxusers = -2) And Not isMember) Then
                If maxusers = 0 AndAlso Parameters.Item("memberuser") = False Then
                    If m_refMsg Is Nothing Then
                        m_refMsg = New Jallavik.Cms.Common.EkMessageHelper(m_RequestInfo)
                    End If
                    Throw (New Exception(m_refMsg.GetMessage("A license violation has occurred. CMS Users are not allowed to login.")))
                ElseIf (maxusers <> 0 AndAlso _DataIO.GetTotalUsersNumberV4 > maxusers) Then
                    If m_refMsg Is Nothing Then
                        m_refMsg = New Jallavik.Cms.Common.EkMessageHelper(m_RequestInfo)
                    End If
                    Throw (New Exception(m_refMsg.GetMessage("Error: A license violation has occurred and the application is presently locked. Please see your administrator.")))
                End If
            End If
            If (forceLogin) Then
                ' Both branches pass a fresh random number from 1 to Int32.MaxValue. They differ
                ' only in the final flag, which carries the ForceLogin parameter.
                MyHash = _DataIO.LogInUserv2_0(username, Password, EkFunctions.Random(1, Int32.MaxValue), Domain, True)
            Else
                MyHash = _DataIO.LogInUserv2_0(username, Password, EkFunctions.Random(1, Int32.MaxValue), Domain, False)
            End If
            Return (MyHash)
        Catch ex As Exception
            ' An inner exception whose message is "account locked", in any letter case, is
            ' rethrown as it is. All other exceptions go to EkException.ThrowException.
            If (ex.InnerException IsNot Nothing AndAlso ex.InnerException.Message.ToLower = "account locked") Then
                Throw ex
            End If
            Jallavik.Cms.EkException.ThrowException(ex)
        Finally
            lic_ = Nothing
        End Try
        ' Reached only if ThrowException returns without throwing. MyHash is then still the empty
        ' Hashtable, because the data-layer call never completed.
        Return (MyHash)
    End Function

    ''' <summary>
    ''' With a non-blank domain, the user must first pass Active Directory authentication. A blank
    ''' ADs path, a failed authentication or any exception returns an empty UserData without
    ''' consulting the data layer. A blank domain goes straight to the data layer.
    ''' </summary>
    Public Function ValidateUser(username As String, password As String, domain As String) As UserData
        Dim responseFromDomain As UserData = New UserData()
        If Not String.IsNullOrWhiteSpace(domain) Then
            Try
                Dim adsPath As String = EkConstants.CreateADsPathFromDomain(domain)
                If (String.IsNullOrWhiteSpace(adsPath)) Then
                    Return responseFromDomain
                End If

                Dim domainUser As New EkADUser(m_RequestInfo)
                If Not domainUser.Authenticate(username, password, adsPath, "") Then
                    Return responseFromDomain
                End If
            Catch ex As Exception
                Return responseFromDomain
            End Try
        End If

        ' The same domain string is passed on to the data-layer validation after Active Directory
        ' has accepted the credentials.
        responseFromDomain = New DataIO.EkUserRW(m_RequestInfo).ValidateUser(username, password, domain)
        Return responseFromDomain
    End Function

    ''' <summary>
    ''' Copies the keys produced by pUserPreferences into typed properties. Collection.Item throws
    ''' ArgumentException for a missing key, so the collection must contain all nine keys, including
    ''' folderpath.
    ''' </summary>
    Public Function GetUserPreferencesFromCollection(ByVal prefCollection As Collection) As UserPreferenceData
        Dim returnValue As UserPreferenceData

        returnValue = New UserPreferenceData()
        returnValue.Template = prefCollection.Item("template")
        returnValue.FolderId = prefCollection.Item("folderid")
        returnValue.Width = prefCollection.Item("width")
        returnValue.Height = prefCollection.Item("height")
        returnValue.FolderPath = prefCollection.Item("folderpath")
        returnValue.DisplayBorders = prefCollection.Item("dispborders")
        returnValue.DisplayTitleText = prefCollection.Item("disptitletext")
        returnValue.ForceSetting = prefCollection.Item("forcesetting")
        returnValue.PageSize = prefCollection.Item("pagesize")
        Return returnValue
    End Function

    ''' <summary>
    ''' cPref must hold "DefaultPreferences" and "USerPreferences". String keys in a VB Collection
    ''' ignore letter case.
    ''' </summary>
    Private Function pUserPreferences(ByVal cPref As Collection) As Collection
        Dim path As String = ""
        Dim defaultP As New Collection
        Dim userP As New Collection
        Dim outP As New Collection
        Dim folderId As Long
        Dim bPreferenceFound As Boolean = False

        Try
            defaultP = cPref.Item("DefaultPreferences")
            userP = cPref.Item("USerPreferences")
            ' A forced default (forcesetting = 1) makes the defaults win outright, whatever the
            ' user has saved.
            If defaultP.Item("forcesetting") = 1 Then
                pUserPreferences = defaultP
                bPreferenceFound = True
            End If

            ' User preferences are used only when they exist and nothing is forced. Missing keys
            ' are then filled from the defaults. Only width and height are also replaced when
            ' present but empty. For example, a user collection with width "" and no height ends
            ' up holding both default values.
            If userP.Count > 0 And Not (bPreferenceFound) Then
                If Not EkFunctions.DoesKeyExist(userP, "width") Then
                    'not there
                    userP.Add(defaultP.Item("width"), "width")
                Else
                    If userP.Item("width") = "" Then
                        'exists but empty
                        userP.Remove("width")
                        userP.Add(defaultP.Item("width"), "width")
                    End If
                End If
                'if no height in user preference or defined but empty
                If Not EkFunctions.DoesKeyExist(userP, "height") Then
                    'not there
                    userP.Add(defaultP.Item("height"), "height")
                Else
                    If userP.Item("height") = "" Then
                        'exists but empty
                        userP.Remove("height")
                        userP.Add(defaultP.Item("height"), "height")
                    End If
                End If
                'if no template in user preferences
                If Not EkFunctions.DoesKeyExist(userP, "template") Then
                    'not there
                    userP.Add(defaultP.Item("template"), "template")
                End If

                'if no folderid in user preference
                If Not EkFunctions.DoesKeyExist(userP, "folderid") Then
                    'not there
                    userP.Add(defaultP.Item("folderid"), "folderid")
                End If

                If Not EkFunctions.DoesKeyExist(userP, "dispborders") Then
                    'not there
                    userP.Add(defaultP.Item("dispborders"), "dispborders")
                End If

                If Not EkFunctions.DoesKeyExist(userP, "disptitletext") Then
                    'not there
                    userP.Add(defaultP.Item("disptitletext"), "disptitletext")
                End If
                If Not EkFunctions.DoesKeyExist(userP, "pagesize") Then
                    'not there
                    userP.Add(defaultP.Item("pagesize"), "pagesize")
                End If

                ' Added unconditionally, so userP must not already contain forcesetting, because
                ' Collection.Add throws on a duplicate key. The collections taken from cPref are
                ' modified in place, so the caller's cPref sees the added keys.
                userP.Add(defaultP.Item("forcesetting"), "forcesetting")
                outP = userP
            Else
                outP = defaultP
            End If

            ' Any non-empty folderid, including "0", triggers a folder path lookup. Otherwise the
            ' path stays empty.
            If outP.Item("folderid") <> "" Then
                Dim content As New Jallavik.Cms.Content.EkContent(m_RequestInfo)
                folderId = outP.Item("folderid")
                path = content.GetFolderPath(folderId)
            End If
            ' folderpath is always added, empty when there is no folder. outP may be the defaults
            ' collection itself, which must not already have this key.
            outP.Add(path, "folderpath")
            Return (outP)
        Catch ex As Exception
            Jallavik.Cms.EkException.ThrowException(ex)
        Finally
            ' Clearing the locals does not affect the collection already handed to the Return
            ' statement.
            userP = Nothing
            defaultP = Nothing
            outP = Nothing
        End Try
        ' Reached only if ThrowException returns without throwing, in which case an empty
        ' Collection is returned.
        Return (New Collection)
    End Function

    ''' <summary>
    ''' This function is used to log the user into the CMS system.
    ''' </summary>
    ''' <param name="username">The username credential</param>
    ''' <param name="Password">The password credential</param>
    ''' <param name="ServerName">The servername of the current website</param>
    ''' <param name="Domain">The domain this user exists in, default empty string</param>
    ''' <param name="Protocol">http or https</param>
    ''' <param name="autologin">
    ''' When the autologin parameter is enabled, the logic will automatically add the user to the User Profile DB if it doesn't
    ''' already exist, and update the user record if it does.
    ''' </param>
    ''' <param name="AutoAddType">
    ''' <pre>
    '''0 - AUTOADD_DISABLED
    '''1 - AUTOADD_SPECIFIC_GROUPS
    '''2 - AUTOADD_ANY_GROUP
    '''</pre>
    ''' </param>
    ''' <remarks>AUTOADD_DISABLED(0) - Auto Add Membership Disabled. The user will not be automatically added saved. There will be an error.</remarks>
    ''' <remarks>AUTOADD_SPECIFIC_GROUPS(1) - Auto Add Membership from Specific Groups. The user is added only if they belong to the defined groups.</remarks>
    ''' <remarks>AUTOADD_ANY_GROUP(2) - Auto Add Membership from Any Group. The user is added if they belong to any group.</remarks>
    Public Function logInUser(ByVal username As String, ByVal Password As String, ByVal ServerName As String, Optional ByVal Domain As String = "", Optional ByVal Protocol As String = "", Optional ByVal autologin As Boolean = False, Optional ByVal AutoAddType As Jallavik.Cms.Common.EkEnumeration.AutoAddUserTypes = 0) As Hashtable
        ' Forwards every argument unchanged to logIn and adds False as the last argument.
        Return logIn(username, Password, ServerName, Domain, Protocol, autologin, AutoAddType, False)
    End Function

#End Region

#End Region

End Class
