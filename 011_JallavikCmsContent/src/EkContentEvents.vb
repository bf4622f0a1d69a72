Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Extensibility
Imports Jallavik.Cms.Localization

''' <summary>
''' The extensibility events EkContent raises: each hands the data to every strategy that
''' ObjectFactory.GetStrategyList loads for the object (built in, or configured in the
''' objectFactory section), with the request information in the event arguments.
''' </summary>
Partial Public Class EkContent

    ''' <summary>
    ''' Both fields stay Nothing until Strategies first fills them, and the other strategy lists
    ''' used below are cached the same way.
    ''' </summary>
    Private _contentStrategyList As List(Of ContentStrategy)
    Private _folderStrategyList As List(Of FolderStrategy)

    ''' <summary>
    ''' Because cache is passed ByRef, the loaded list is stored straight into the caller's field.
    ''' Later calls on the same EkContent reuse it without asking ObjectFactory again. If
    ''' GetStrategyList returns Nothing, the field stays Nothing and the next call asks again.
    ''' </summary>
    Private Function Strategies(Of T As Class)(ByRef cache As List(Of T), ByVal objectName As String) As List(Of T)
        If cache Is Nothing Then
            cache = ObjectFactory.GetStrategyList(Of T)(objectName)
        End If
        Return cache
    End Function

    ''' <summary>
    ''' A fresh argument object is built for every strategy call. It pairs the given id with this
    ''' instance's m_RequestInfo, so every strategy sees the same request.
    ''' </summary>
    Private Function EventArgs(ByVal id As Long) As CmsEventArgs
        Return New CmsEventArgs(id, m_RequestInfo)
    End Function

#Region "Menus"
    ''' <summary>
    ''' The strategies are loaded under the object name "Menu". Every handler below calls them in
    ''' list order with no error handling, so an exception from one strategy skips the strategies
    ''' after it and reaches the caller.
    ''' </summary>
    Private Function MenuStrategies() As List(Of MenuStrategy)
        Return Strategies(_menuStrategyList, "Menu")
    End Function
    Private Sub OnBeforeAddMenu(ByVal data As Organization.MenuData)
        ' For add and update events, the event arguments take their id from the data object passed
        ' in.
        For Each s In MenuStrategies() : s.OnBeforeAddMenu(data, EventArgs(data.Id)) : Next
    End Sub
    Private Sub OnAfterAddMenu(ByVal data As Organization.MenuData)
        For Each s In MenuStrategies() : s.OnAfterAddMenu(data, EventArgs(data.Id)) : Next
    End Sub
    Private Sub OnBeforeAddSubMenu(ByVal data As Organization.SubMenuData)
        For Each s In MenuStrategies() : s.OnBeforeAddSubMenu(data, EventArgs(data.Id)) : Next
    End Sub
    Private Sub OnAfterAddSubMenu(ByVal data As Organization.SubMenuData)
        For Each s In MenuStrategies() : s.OnAfterAddSubMenu(data, EventArgs(data.Id)) : Next
    End Sub
    Private Sub OnBeforeUpdateMenu(ByVal data As Organization.MenuData)
        For Each s In MenuStrategies() : s.OnBeforeUpdateMenu(data, EventArgs(data.Id)) : Next
    End Sub
    Private Sub OnAfterUpdateMenu(ByVal data As Organization.MenuData)
        For Each s In MenuStrategies() : s.OnAfterUpdateMenu(data, EventArgs(data.Id)) : Next
    End Sub
    Private Sub OnBeforeUpdateSubMenu(ByVal data As Organization.SubMenuData)
        For Each s In MenuStrategies() : s.OnBeforeUpdateSubMenu(data, EventArgs(data.Id)) : Next
    End Sub
    Private Sub OnAfterUpdateSubMenu(ByVal data As Organization.SubMenuData)
        For Each s In MenuStrategies() : s.OnAfterUpdateSubMenu(data, EventArgs(data.Id)) : Next
    End Sub
    ''' <summary>
    ''' Delete events carry only the id, which is used both as the strategy argument and as the
    ''' event id.
    ''' </summary>
    Private Sub OnBeforeDeleteMenu(ByVal id As Long)
        For Each s In MenuStrategies() : s.OnBeforeDeleteMenu(id, EventArgs(id)) : Next
    End Sub
    Private Sub OnAfterDeleteMenu(ByVal id As Long)
        For Each s In MenuStrategies() : s.OnAfterDeleteMenu(id, EventArgs(id)) : Next
    End Sub
    Private Sub OnBeforeDeleteSubMenu(ByVal id As Long)
        For Each s In MenuStrategies() : s.OnBeforeDeleteSubMenu(id, EventArgs(id)) : Next
    End Sub
    Private Sub OnAfterDeleteSubMenu(ByVal id As Long)
        For Each s In MenuStrategies() : s.OnAfterDeleteSubMenu(id, EventArgs(id)) : Next
    End Sub
    ''' <summary>
    ''' Menu items use the same "Menu" strategy list as menus and submenus.
    ''' </summary>
    Private Sub OnBeforeAddMenuItem(ByVal data As Organization.MenuItemData)
        For Each s In MenuStrategies() : s.OnBeforeAddMenuItem(data, EventArgs(data.Id)) : Next
    End Sub
    Private Sub OnAfterAddMenuItem(ByVal data As Organization.MenuItemData)
        For Each s In MenuStrategies() : s.OnAfterAddMenuItem(data, EventArgs(data.Id)) : Next
    End Sub
    Private Sub OnBeforeUpdateMenuItem(ByVal data As Organization.MenuItemData)
        For Each s In MenuStrategies() : s.OnBeforeUpdateMenuItem(data, EventArgs(data.Id)) : Next
    End Sub
    Private Sub OnAfterUpdateMenuItem(ByVal data As Organization.MenuItemData)
        For Each s In MenuStrategies() : s.OnAfterUpdateMenuItem(data, EventArgs(data.Id)) : Next
    End Sub
    Private Sub OnBeforeDeleteMenuItem(ByVal id As Long)
        For Each s In MenuStrategies() : s.OnBeforeDeleteMenuItem(id, EventArgs(id)) : Next
    End Sub
    Private Sub OnAfterDeleteMenuItem(ByVal id As Long)
        For Each s In MenuStrategies() : s.OnAfterDeleteMenuItem(id, EventArgs(id)) : Next
    End Sub
#End Region

#Region "Taxonomy"
    ''' <summary>
    ''' The taxonomy strategy methods have generic names (OnBeforeAdd, OnAfterAdd and so on), so the
    ''' taxonomy-specific names exist only on these handlers.
    ''' </summary>
    Private Function TaxonomyStrategies() As List(Of TaxonomyStrategy)
        Return Strategies(_taxonomyStrategyList, "Taxonomy")
    End Function
    Private Sub OnBeforeAddTaxonomy(ByVal data As TaxonomyData)
        For Each s In TaxonomyStrategies() : s.OnBeforeAdd(data, EventArgs(data.Id)) : Next
    End Sub
    Private Sub OnAfterAddTaxonomy(ByVal data As TaxonomyData)
        For Each s In TaxonomyStrategies() : s.OnAfterAdd(data, EventArgs(data.Id)) : Next
    End Sub
    Private Sub OnBeforeUpdateTaxonomy(ByVal data As TaxonomyData)
        For Each s In TaxonomyStrategies() : s.OnBeforeUpdate(data, EventArgs(data.Id)) : Next
    End Sub
    Private Sub OnAfterUpdateTaxonomy(ByVal data As TaxonomyData)
        For Each s In TaxonomyStrategies() : s.OnAfterUpdate(data, EventArgs(data.Id)) : Next
    End Sub
    ''' <summary>
    ''' The language id goes to the strategy, but the event arguments carry only the taxonomy id.
    ''' </summary>
    Private Sub OnBeforeDeleteTaxonomy(ByVal id As Long, ByVal languageId As Integer)
        For Each s In TaxonomyStrategies() : s.OnBeforeDelete(id, languageId, EventArgs(id)) : Next
    End Sub
    Private Sub OnAfterDeleteTaxonomy(ByVal id As Long, ByVal languageId As Integer)
        For Each s In TaxonomyStrategies() : s.OnAfterDelete(id, languageId, EventArgs(id)) : Next
    End Sub
    Private Sub OnBeforeCopyTaxonomy(ByVal sourceId As Long, ByVal destinationId As Long, ByVal languageId As Integer, ByVal deleteSource As Boolean)
        ' Before a copy, the event id is the source. After the copy, it is the new id. For
        ' example, copying taxonomy 5 under 9 and getting 12 gives an event id of 5 before and 12
        ' after.
        For Each s In TaxonomyStrategies() : s.OnBeforeCopy(sourceId, destinationId, languageId, deleteSource, EventArgs(sourceId)) : Next
    End Sub
    Private Sub OnAfterCopyTaxonomy(ByVal sourceId As Long, ByVal newId As Long, ByVal languageId As Integer, ByVal deleteSource As Boolean)
        For Each s In TaxonomyStrategies() : s.OnAfterCopy(sourceId, newId, languageId, deleteSource, EventArgs(newId)) : Next
    End Sub
    ''' <summary>
    ''' This is overloaded on the request type: TaxonomyRequest and TaxonomySyncRequest each reach
    ''' the strategy overload for that type. Both use request.TaxonomyId as the event id.
    ''' </summary>
    Private Sub OnBeforeAssignTaxonomyItem(ByVal request As TaxonomyRequest)
        For Each s In TaxonomyStrategies() : s.OnBeforeAssignItem(request, EventArgs(request.TaxonomyId)) : Next
    End Sub
    Private Sub OnAfterAssignTaxonomyItem(ByVal request As TaxonomyRequest)
        For Each s In TaxonomyStrategies() : s.OnAfterAssignItem(request, EventArgs(request.TaxonomyId)) : Next
    End Sub
    Private Sub OnBeforeAssignTaxonomyItem(ByVal request As TaxonomySyncRequest)
        For Each s In TaxonomyStrategies() : s.OnBeforeAssignItem(request, EventArgs(request.TaxonomyId)) : Next
    End Sub
    Private Sub OnAfterAssignTaxonomyItem(ByVal request As TaxonomySyncRequest)
        For Each s In TaxonomyStrategies() : s.OnAfterAssignItem(request, EventArgs(request.TaxonomyId)) : Next
    End Sub
    Private Sub OnBeforeRemoveTaxonomyItem(ByVal request As TaxonomyRequest)
        For Each s In TaxonomyStrategies() : s.OnBeforeRemoveItem(request, EventArgs(request.TaxonomyId)) : Next
    End Sub
    Private Sub OnAfterRemoveTaxonomyItem(ByVal request As TaxonomyRequest)
        For Each s In TaxonomyStrategies() : s.OnAfterRemoveItem(request, EventArgs(request.TaxonomyId)) : Next
    End Sub
    Private Sub OnBeforeRemoveTaxonomyItem(ByVal request As TaxonomySyncRequest)
        For Each s In TaxonomyStrategies() : s.OnBeforeRemoveItem(request, EventArgs(request.TaxonomyId)) : Next
    End Sub
    Private Sub OnAfterRemoveTaxonomyItem(ByVal request As TaxonomySyncRequest)
        For Each s In TaxonomyStrategies() : s.OnAfterRemoveItem(request, EventArgs(request.TaxonomyId)) : Next
    End Sub
#End Region

#Region "Roles, users, content, folders"
    ''' <summary>
    ''' The strategies are loaded under the object name "Role" and cached in _rolesStrategyList.
    ''' </summary>
    Private Function RoleStrategies() As List(Of RoleStrategy)
        Return Strategies(_rolesStrategyList, "Role")
    End Function
    Private Sub OnBeforeAddOrUpdateRoleMember(ByVal roleId As Long, ByVal data As RoleMemberData)
        ' The role id is both passed to the strategy and used as the event id, whatever member
        ' data describes.
        For Each s In RoleStrategies() : s.OnBeforeAddOrUpdateRoleMember(roleId, data, EventArgs(roleId)) : Next
    End Sub
    Private Sub OnAfterAddOrUpdateRoleMember(ByVal roleId As Long, ByVal data As RoleMemberData)
        For Each s In RoleStrategies() : s.OnAfterAddOrUpdateRoleMember(roleId, data, EventArgs(roleId)) : Next
    End Sub
    Private Sub OnBeforeDropRoleMember(ByVal roleId As Long, ByVal data As RoleMemberData)
        For Each s In RoleStrategies() : s.OnBeforeDropRoleMember(roleId, data, EventArgs(roleId)) : Next
    End Sub
    Private Sub OnAfterDropRoleMember(ByVal roleId As Long, ByVal data As RoleMemberData)
        For Each s In RoleStrategies() : s.OnAfterDropRoleMember(roleId, data, EventArgs(roleId)) : Next
    End Sub
    Private Sub OnBeforeAddCustomRolePermission(ByVal roleName As String)
        ' Custom role permissions are identified only by name, so the event arguments carry id 0.
        For Each s In RoleStrategies() : s.OnBeforeAddCustomRolePermission(roleName, EventArgs(0)) : Next
    End Sub
    Private Sub OnAfterAddCustomRolePermission(ByVal roleName As String)
        For Each s In RoleStrategies() : s.OnAfterAddCustomRolePermission(roleName, EventArgs(0)) : Next
    End Sub
    Private Sub OnBeforeDeleteCustomRolePermission(ByVal roleName As String)
        For Each s In RoleStrategies() : s.OnBeforeDeleteCustomRolePermission(roleName, EventArgs(0)) : Next
    End Sub
    Private Sub OnAfterDeleteCustomRolePermission(ByVal roleName As String)
        For Each s In RoleStrategies() : s.OnAfterDeleteCustomRolePermission(roleName, EventArgs(0)) : Next
    End Sub

    ''' <summary>A friend (colleague) bookmark was added for the user.</summary>
    Private Sub OnAfterFriendAdd(ByVal userId As Long, ByVal friendId As Long)
        ' The user strategies are fetched through Strategies directly, under "User", and the event
        ' id is the user adding the colleague.
        For Each s In Strategies(_userStrategyList, "User") : s.OnAfterAddColleague(userId, friendId, EventArgs(userId)) : Next
    End Sub

    Private Function ContentStrategies() As List(Of ContentStrategy)
        Return Strategies(_contentStrategyList, "Content")
    End Function
    Private Sub OnBeforeCopyContent(ByVal contentId As Long, ByVal newId As Long)
        For Each s In ContentStrategies() : s.OnBeforeCopyContent(contentId, newId, EventArgs(contentId)) : Next
    End Sub
    Private Sub OnAfterCopyContent(ByVal contentId As Long, ByVal newId As Long, ByVal languageId As Integer)
        ' As with taxonomy copies, the event id here is the new content id, while the before event
        ' used the source id. The language id is not forwarded to the strategies.
        For Each s In ContentStrategies() : s.OnAfterCopyContent(contentId, newId, EventArgs(newId)) : Next
    End Sub
    Private Sub OnBeforeContentArchive(ByVal data As ContentData)
        ' Archive events take their id from data.Id.
        For Each s In ContentStrategies() : s.OnBeforeContentArchive(data, EventArgs(data.Id)) : Next
    End Sub
    Private Sub OnAfterContentArchive(ByVal data As ContentData)
        For Each s In ContentStrategies() : s.OnAfterContentArchive(data, EventArgs(data.Id)) : Next
    End Sub

    ''' <summary>Hands the folder as stored now to the folder strategies.</summary>
    Private Sub OnAfterUpdateFolder(ByVal folderId As Long)
        ' The folder is read back from storage before the strategies run, so they receive the
        ' saved state rather than what the caller sent. This read happens even when no folder
        ' strategies are configured.
        Dim folder As FolderData = New EkContentRW(m_RequestInfo).ReadFolder(folderId)
        For Each s In Strategies(_folderStrategyList, "Folder") : s.OnAfterUpdateFolder(folder, EventArgs(folderId)) : Next
    End Sub
#End Region

#Region "Locales"
    Private Function LocaleStrategies() As List(Of LocaleStrategy)
        Return Strategies(_localeStrategyList, "Locale")
    End Function

    ''' <summary>The ids of the languages the site has enabled now.</summary>
    Private Function getEnabledSystemLocales() As List(Of Integer)
        Dim result As New List(Of Integer)
        ' Each active language arrives as a Collection. Its "ID" entry is converted with CInt,
        ' which throws if the entry is missing or not numeric.
        For Each language As Collection In New EkContentRW(m_RequestInfo).GetAllActiveLanguages()
            result.Add(CInt(language("ID")))
        Next
        Return result
    End Function

    Private Function getNewlyEnabledList(ByVal requested As List(Of Integer), ByVal enabled As List(Of Integer)) As List(Of Integer)
        ' This returns the ids that are requested but not enabled yet. For example, requested
        ' {1,2} and enabled {1,3} give {2}. Duplicates in requested are kept, and the order
        ' follows requested.
        Return requested.Where(Function(id) Not enabled.Contains(id)).ToList()
    End Function

    Private Function getNewlyDisabledList(ByVal requested As List(Of Integer), ByVal enabled As List(Of Integer)) As List(Of Integer)
        ' This is the mirror case: ids enabled now but absent from the request. With the same
        ' example, requested {1,2} and enabled {1,3} give {3}. Contains is a linear search, so the
        ' cost grows with the product of the list sizes.
        Return enabled.Where(Function(id) Not requested.Contains(id)).ToList()
    End Function

    ''' <summary>The locale as the strategies see it: its id (also its LCID) and the given state.</summary>
    Private Shared Function Locale(ByVal id As Integer, ByVal state As LanguageState) As LocaleData
        ' The culture name stays empty when the id is not a known culture. The
        ' CultureNotFoundException is swallowed so that the event still fires.
        Dim culture As String = ""
        Try
            culture = Globalization.CultureInfo.GetCultureInfo(id).Name
        Catch ex As Globalization.CultureNotFoundException
        End Try
        ' The id fills both id positions, and the one culture name fills every name field. The
        ' remaining fields get fixed empty or zero values, so strategies should rely only on id,
        ' culture name and state.
        Return New LocaleData(id, id, culture, culture, False, culture, culture, culture, culture, culture, "", "", 0, state)
    End Function

    ''' <summary>
    ''' Each strategy receives all of its enable events and then all of its disable events before
    ''' the next strategy gets any. The states describe the locale before the change: Defined for a
    ''' locale about to be enabled, and Active for one about to be disabled.
    ''' </summary>
    Private Sub processBeforeStrategies(ByVal enabled As List(Of Integer), ByVal disabled As List(Of Integer))
        For Each s In LocaleStrategies()
            ' A new LocaleData is built for every strategy and id pair, so no strategy shares a
            ' locale object with another.
            For Each id In enabled : s.OnBeforeEnableLocale(Locale(id, LanguageState.Defined), EventArgs(id)) : Next
            For Each id In disabled : s.OnBeforeDisableLocale(Locale(id, LanguageState.Active), EventArgs(id)) : Next
        Next
    End Sub

    ''' <summary>
    ''' The states here are the reverse of those in processBeforeStrategies: Active after enabling
    ''' and Defined after disabling. Callers pass the same two lists to both methods, taken from
    ''' getNewlyEnabledList and getNewlyDisabledList before the change is applied.
    ''' </summary>
    Private Sub processAfterStrategies(ByVal enabled As List(Of Integer), ByVal disabled As List(Of Integer))
        For Each s In LocaleStrategies()
            For Each id In enabled : s.OnAfterEnableLocale(Locale(id, LanguageState.Active), EventArgs(id)) : Next
            For Each id In disabled : s.OnAfterDisableLocale(Locale(id, LanguageState.Defined), EventArgs(id)) : Next
        Next
    End Sub
#End Region

End Class
