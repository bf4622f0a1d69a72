Imports System.Collections
Imports System.Data.OleDb
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO
Imports System.Web
Imports Jallavik.Cms
Imports Jallavik.Cms.Framework.User
Imports Jallavik.Cms.Extensibility

Imports SiteCms = Jallavik.Cms.Site
Imports ContentCms = Jallavik.Cms.Content
Imports JallavikCmsException = Jallavik.Cms.EkException

Partial Public Class EkUser
    Implements Jallavik.Cms.DataIO.IPermission
#Region "Members"
#Region " Properties"

#Region "Userdata loading properties"

#End Region

#Region "Validation"

    Private ReadOnly Property PasswordValidator() As Commerce.IPasswordValidation
        Get
            If (_iPasswordValidation Is Nothing) Then
                _iPasswordValidation = ObjectFactory.GetPasswordValidation()
            End If
            Return _iPasswordValidation
        End Get
    End Property
#End Region

#Region "User Service"

    Private ReadOnly Property IUserService() As IUser
        Get
            If (_iUserservice Is Nothing) Then
                _iUserservice = ObjectFactory.GetUser()
            End If
            Return _iUserservice
        End Get
    End Property
#End Region

#Region "Strategy lists"

#End Region

#End Region
#End Region

#Region "User private routines"

    ''' <summary>
    ''' Order matters: ",DC=" is replaced first so that only the leading "DC=" is left to strip. For
    ''' example, "DC=corp,DC=local" becomes "corp.local". Stripping "DC=" first would leave
    ''' "corp,local".
    ''' </summary>
    Private Function ConvertDomaintoDNSFormat(ByVal domainDCFormat As String) As String
        Return Replace(Replace(domainDCFormat, ",DC=", "."), "DC=", "")
    End Function

    ''' <summary>
    ''' Builds a UserData from a stored user hashtable. An empty table returns a blank UserData with
    ''' no preference object set.
    ''' </summary>
    Public Function ConvertHashTableToUserData(ByVal userHashTable As Hashtable, ByVal userName As String) As UserData
        Dim udata As New UserData
        Dim udataPref As New UserPreferenceData
        Dim userPref As Collection
        If (userHashTable.Count > 0) Then
            udata.Id = userHashTable.Item("UserID")
            udata.LoginIdentification = userHashTable.Item("LoginNumber")
            udata.Username = userName
            udata.DisplayName = userHashTable.Item("DisplayName")
            udata.LanguageId = userHashTable.Item("Language")
            udata.LastLoginDate = userHashTable.Item("LastLoginDate")
            udata.LastPasswordChangeDate = userHashTable.Item("LastPasswordChangeDate")
            udata.DisplayUserName = userHashTable.Item("UserName")
            udata.AuthenticationToken = userHashTable.Item("AuthenticationToken")
            udata.AuthenticationTokenExpires = userHashTable.Item("AuthenticationTokenExpires")
            ' EditorOptions is the only key checked for presence. A missing EditorOptions key
            ' becomes an empty string, not Nothing.
            If userHashTable.ContainsKey("EditorOptions") Then
                udata.EditorOption = userHashTable.Item("EditorOptions")
            Else
                udata.EditorOption = ""
            End If
            ' Only a stored value of 1 marks a membership user. Any other value gives False.
            udata.IsMemberShip = IIf(userHashTable.Item("IsMembership") = 1, True, False)
            ' When the table has entries, Preferences must hold a Collection keyed by these
            ' lowercase names.
            userPref = userHashTable.Item("Preferences")
            udataPref.Template = userPref("template")
            udataPref.FolderId = userPref("folderid")
            udataPref.Width = userPref("width")
            udataPref.Height = userPref("height")
            udataPref.FolderPath = userPref("folderpath")
            udataPref.DisplayBorders = userPref("dispborders")
            udataPref.DisplayTitleText = userPref("disptitletext")
            udataPref.PageSize = userPref("pagesize")
            udata.UserPreference = udataPref
        End If
        Return udata
    End Function

#End Region

#Region "User Api Wraper routines"

#Region "Add and Update user"

#Region "Add"

    '''<summary>
    '''The Add method creates a new Jallavik user. Typically, an API developer uses the UserData class to
    '''populate a number of properties, such as user name, password, display name, etc. The UserData
    '''class is passed to the Add method, which saves all relevant values to the database. The Add routine
    '''sets the user's Id to the ID number assigned to the new user.
    '''</summary>
    '''<param name="user">user data object, returns the userId</param>
    '''<remarks>
    '''The following example shows how to define a new user and add the user to the CMS:
    '''<code lang="vbscript">
    '''   Dim userObject, userData
    '''   Set userObject = cms.GetObject("User")
    '''   userData = userObject.CreateData()
    '''   userData.Username = "User1"
    '''   userData.Password = "password"                    'required
    '''   userData.DisplayName = "Cascade"
    '''   userData.FirstName = "Cascade"
    '''   userData.LastName = "User"
    '''   userData.Title = "Tester"
    '''   userData.Email = "casuser@yourcompany.com"
    '''   userData.Street1 = "123 Any Street"
    '''   userData.City = "AnyTown"
    '''   userData.State = "CA"
    '''   userData.ZipCode = "92682"
    '''   userData.Country = "USA"
    '''   Call userObject.Add(userData)
    '''</code>
    '''</remarks>
    Public Sub Add(ByRef user As Jallavik.Cms.UserData)
        Dim ucoll As Collection
        ucoll = ConvertUserdataToCol(user)
        ' This overload always passes user type 1000. The typed overload below takes the type from
        ' the caller.
        AddUserByUserTypeV4(Me.m_iCallerId, 1000, ucoll)
        ' The add call writes the new id into the collection under "UserID", and it is copied back
        ' to the caller's object.
        user.Id = CLng(ucoll.Item("UserID"))
    End Sub

    '''<summary>
    '''The Add method creates a new Jallavik user of specified type. Typically, an API developer uses the UserData class to
    '''populate a number of properties, such as user name, password, display name, etc. The UserData
    '''class is passed to the Add method, which saves all relevant values to the database. The Add routine
    '''sets the user's Id to the ID number assigned to the new user.
    '''</summary>
    '''<param name="user">user data object, returns the userId</param>
    '''<remarks>
    '''The following example shows how to define a new user and add the user to the CMS:
    '''<code lang="vbscript">
    '''   Dim userObject, userData
    '''   Set userObject = cms.GetObject("User")
    '''   userData = userObject.CreateData()
    '''   userData.Username = "User1"
    '''   userData.Password = "password"                    'required
    '''   userData.DisplayName = "Cascade"
    '''   userData.FirstName = "Cascade"
    '''   userData.LastName = "User"
    '''   userData.Title = "Tester"
    '''   userData.Email = "casuser@yourcompany.com"
    '''   userData.Street1 = "123 Any Street"
    '''   userData.City = "AnyTown"
    '''   userData.State = "CA"
    '''   userData.ZipCode = "92682"
    '''   userData.Country = "USA"
    '''   Call userObject.Add(userData)
    '''</code>
    '''</remarks>
    Public Sub Add(ByRef user As Jallavik.Cms.UserData, ByVal userType As Long)
        Dim ucoll As Collection
        ucoll = ConvertUserdataToCol(user)
        ' The type is narrowed with CInt, so a value outside the Int32 range throws
        ' OverflowException before anything is saved.
        AddUserByUserTypeV4(Me.m_iCallerId, CInt(userType), ucoll)
        user.Id = CLng(ucoll.Item("UserID"))
        ' AuthGuid is set to an empty string when the add returns no "UserGUID" entry.
        user.AuthGuid = If(ucoll.Contains("UserGUID"), ucoll.Item("UserGUID"), "")
    End Sub
#End Region

#Region "Update"

    '''<summary>
    ''' Updates a user
    '''</summary>
    '''<param name="user">user data object, has to contain an id or a username</param>
    '''<remarks>
    ''' Members can only update their own profiles.
    ''' Administrators and Moderators can update other profiles.
    '''</remarks>
    '''<exception cref="Exception">throws exceptions: permission denied, user not logged in, communication error.</exception>
    Public Sub Update(ByRef user As Jallavik.Cms.UserData)
        Dim ucoll As Collection
        ucoll = ConvertUserdataToCol(user)
        ' The id is added under the "UserID" key so that the permission check and pUpdateUser both
        ' read the target user from the collection.
        ucoll.Add(user.Id, "UserID", , )

        'If the user type is Member, but the user also has the role "Member Administrator", allow them to update the user
        Dim isMemberAdmin As Boolean
        ' Any one of the admin or role checks grants the right to update other users. The result
        ' is also passed to pUpdateUser.
        isMemberAdmin = Me.IsAllowed(Me.m_iCallerId, 0, "users", "IsAdmin", 0) OrElse
                            Me.IsARoleMember_UserAdmin() OrElse
                            Me.IsARoleMember_MemberAdmin() OrElse
                            Me.IsARoleMember_MemberAdmin()
        ' A caller without those rights may update only their own record, and only while logged
        ' in. Otherwise nothing is written and the permission message is thrown.
        If (isMemberAdmin = False) AndAlso ((Me.m_iCallerId <> CLng(ucoll.Item("UserID"))) OrElse (Not Me.IsAllowed(Me.m_iCallerId, 0, "users", "IsLoggedIn", 0))) Then
            Throw New Exception(MessageHelper.GetMessage("com: user does not have permission"))
        Else
            pUpdateUser(Me.m_iCallerId, ucoll, isMemberAdmin)
        End If
    End Sub

#End Region

#End Region

#Region " Delete"
    ''' <summary>
    ''' Delete: Removes a user from an Jallavik CMS. The Jallavik CMS Administrator's id cannot be passed
    ''' to this method, not even by an Administrator.
    ''' </summary>
    ''' <param name="Id"></param>
    ''' <example>
    ''' The Delete method takes the user ID as a parameter:<br />
    ''' [VB]<br />
    '''     cmsObject.Delete (LongID)<br />
    ''' [C#]<br />
    '''     cmsObject.Delete(longID);<br />
    ''' </example>
    Public Sub Delete(ByVal Id As Long)
        Me.DeleteUserByIDv2_0(Id)
    End Sub


#End Region

#Region "Extensibility"

    ''' <summary>
    ''' Loaded from ObjectFactory on first use and then kept for the life of this EkUser instance.
    ''' </summary>
    Protected ReadOnly Property StrategyList() As List(Of UserStrategy)
        Get
            If _strategyList Is Nothing Then
                _strategyList = ObjectFactory.GetStrategyList(Of UserStrategy)("User")
            End If
            Return _strategyList
        End Get
    End Property

    Protected Sub OnBeforeLogin(ByVal currentUser As Jallavik.Cms.UserData)
        ' Each strategy gets its own CmsEventArgs, so values set by one strategy do not reach the
        ' next.
        For Each strategy As UserStrategy In StrategyList
            Dim args As New CmsEventArgs(currentUser.Id, m_RequestInfo)
            strategy.OnBeforeLogin(currentUser, args)
            ' The cancel check runs after each strategy, before the next one is called.
            ' GetCurrentMethod().Name passes "OnBeforeLogin", so renaming this method changes the
            ' action name that strategies see.
            strategy.CheckCancelAction(System.Reflection.MethodBase.GetCurrentMethod().Name, args)
        Next
    End Sub

    Protected Sub OnAfterLogin(ByVal currentUser As Jallavik.Cms.UserData)
        ' After-hooks make no cancel check, because the action has already happened.
        For Each strategy As UserStrategy In StrategyList
            Dim args As New CmsEventArgs(currentUser.Id, m_RequestInfo)
            strategy.OnAfterLogin(currentUser, args)
        Next
    End Sub

    Protected Sub OnBeforeLogout(ByVal currentUser As Jallavik.Cms.UserData)
        For Each strategy As UserStrategy In StrategyList
            Dim args As New CmsEventArgs(currentUser.Id, m_RequestInfo)
            strategy.OnBeforeLogout(currentUser, args)
            ' The method name passed here is "OnBeforeLogout", taken from this method's own name.
            strategy.CheckCancelAction(System.Reflection.MethodBase.GetCurrentMethod().Name, args)
        Next
    End Sub

    Protected Sub OnAfterLogout(ByVal currentUser As Jallavik.Cms.UserData)
        For Each strategy As UserStrategy In StrategyList
            Dim args As New CmsEventArgs(currentUser.Id, m_RequestInfo)
            strategy.OnAfterLogout(currentUser, args)
        Next
    End Sub

    Protected ReadOnly Property UserGroupStrategyList() As List(Of UserGroupStrategy)
        Get
            If _userGroupStrategyList Is Nothing Then
                _userGroupStrategyList = ObjectFactory.GetStrategyList(Of UserGroupStrategy)("UserGroup")
            End If
            Return _userGroupStrategyList
        End Get
    End Property

    Protected Sub OnAfterDeleteUserGroup(ByVal id As Long)
        For Each strategy As UserGroupStrategy In UserGroupStrategyList
            Dim args As New CmsEventArgs(id, m_RequestInfo)
            strategy.OnAfterDeleteUserGroup(id, args)
        Next
    End Sub

    Protected Sub OnAfterUpdateUserGroup(ByVal groupData As Jallavik.Cms.UserGroupData)
        For Each strategy As UserGroupStrategy In UserGroupStrategyList
            Dim args As New CmsEventArgs(groupData.Id, m_RequestInfo)
            strategy.OnAfterUpdateUserGroup(groupData, args)
        Next
    End Sub

    Protected Sub OnAfterAddUserGroup(ByVal userGroupColl As Collection)
        Dim groupData As New Jallavik.Cms.UserGroupData
        ' The group collection is converted to UserGroupData once, before the loop. Every strategy
        ' receives the same object.
        groupData = UserRw.ConvertUserGroupData(userGroupColl)
        For Each strategy As UserGroupStrategy In UserGroupStrategyList
            Dim args As New CmsEventArgs(groupData.Id, m_RequestInfo)
            strategy.OnAfterAddUserGroup(groupData, args)
        Next
    End Sub

    Protected ReadOnly Property UserCustomPropertyStrategyList() As List(Of UserCustomPropertyStrategy)
        Get
            If _userCustomPropertyStrategyList Is Nothing Then
                _userCustomPropertyStrategyList = ObjectFactory.GetStrategyList(Of UserCustomPropertyStrategy)("UserCustomProperty")
            End If
            Return _userCustomPropertyStrategyList
        End Get
    End Property

    Protected Sub OnBeforeDeleteUserCustomProperty(ByVal id As Long)
        For Each strategy As UserCustomPropertyStrategy In UserCustomPropertyStrategyList
            Dim args As New CmsEventArgs(id, m_RequestInfo)
            strategy.OnBeforeDeleteUserCustomProperty(id, args)
            ' A cancel from any strategy is checked before the property is deleted and before
            ' later strategies run.
            strategy.CheckCancelAction(System.Reflection.MethodBase.GetCurrentMethod().Name, args)
        Next
    End Sub

    Protected Sub OnAfterDeleteUserCustomProperty(ByVal id As Long)
        For Each strategy As UserCustomPropertyStrategy In UserCustomPropertyStrategyList
            Dim args As New CmsEventArgs(id, m_RequestInfo)
            strategy.OnAfterDeleteUserCustomProperty(id, args)
        Next
    End Sub

    Protected Sub OnBeforeUpdateUserCustomProperty(ByVal propertyData As Jallavik.Cms.UserCustomPropertyData)
        For Each strategy As UserCustomPropertyStrategy In UserCustomPropertyStrategyList
            Dim args As New CmsEventArgs(propertyData.Id, m_RequestInfo)
            strategy.OnBeforeUpdateUserCustomProperty(propertyData, args)
            ' As with delete, the cancel check follows each strategy, using this method's name as
            ' the action.
            strategy.CheckCancelAction(System.Reflection.MethodBase.GetCurrentMethod().Name, args)
        Next
    End Sub

    Protected Sub OnAfterUpdateUserCustomProperty(ByVal propertyData As Jallavik.Cms.UserCustomPropertyData)
        For Each strategy As UserCustomPropertyStrategy In UserCustomPropertyStrategyList
            Dim args As New CmsEventArgs(propertyData.Id, m_RequestInfo)
            strategy.OnAfterUpdateUserCustomProperty(propertyData, args)
        Next
    End Sub

    Protected Sub OnBeforeAddUserCustomProperty(ByVal propertyData As Jallavik.Cms.UserCustomPropertyData)
        For Each strategy As UserCustomPropertyStrategy In UserCustomPropertyStrategyList
            Dim args As New CmsEventArgs(propertyData.Id, m_RequestInfo)
            strategy.OnBeforeAddUserCustomProperty(propertyData, args)
            strategy.CheckCancelAction(System.Reflection.MethodBase.GetCurrentMethod().Name, args)
        Next
    End Sub

    Protected Sub OnAfterAddUserCustomProperty(ByVal propertyData As Jallavik.Cms.UserCustomPropertyData)
        For Each strategy As UserCustomPropertyStrategy In UserCustomPropertyStrategyList
            Dim args As New CmsEventArgs(propertyData.Id, m_RequestInfo)
            strategy.OnAfterAddUserCustomProperty(propertyData, args)
        Next
    End Sub

#End Region

#Region "Roles and subscriptions"

    Public Function GetUserRolesById(ByVal p_Id As Long, ByVal p_UserType As Integer, ByVal p_Pagesize As Integer, ByVal p_CurrentPage As Integer) As Dictionary(Of String, String)
        Dim roles As Dictionary(Of String, String)
        Dim dataRw As New EkUserRW(m_RequestInfo)
        Try
            roles = dataRw.GetUserRoles(p_Id, p_UserType, p_Pagesize, p_CurrentPage)
        Catch ex As Exception
            ' Callers see only a base Exception. Its message has the method tag appended, and the
            ' original exception type is not kept.
            Throw New Exception(ex.Message & "[UserApi->GetUserRolesById]")
        End Try
        Return roles
    End Function

    Public Function GetAllSubscriptionUserListBySubscriptionID(ByRef userRequest As Jallavik.Cms.UserRequestData) As Jallavik.Cms.UserData()
        Dim users As Jallavik.Cms.UserData() = Nothing
        Try
            users = New EkUserRW(m_RequestInfo).GetAllSubscriptionUserListBySubscriptionID(userRequest)
        Catch ex As Exception
            EkException.ThrowException(ex)
        Finally
            ' When the read yields Nothing, an empty array is returned instead, so callers never
            ' receive Nothing.
            If IsNothing(users) Then
                users = New Jallavik.Cms.UserData() {}
            End If
            GetAllSubscriptionUserListBySubscriptionID = users
        End Try
    End Function

#End Region

#End Region

End Class
