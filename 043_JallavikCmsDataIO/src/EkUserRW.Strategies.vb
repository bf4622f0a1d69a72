Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Extensibility

''' <summary>
''' Hands the user readers' events to the user and community-group strategies (ObjectFactory's
''' "User" and "CommunityGroup" lists, loaded once per EkUserRW). A strategy may cancel a Before
''' event: CheckCancelAction then throws before the action runs.
''' </summary>
Partial Public Class EkUserRW

    ''' <summary>
    ''' On first read, fetches the "User" strategies from ObjectFactory and caches them in
    ''' _strategyList. Every user hook below iterates this property, so list order is the order in
    ''' which strategies run. If the factory returns Nothing, the fetch is simply repeated on the
    ''' next read.
    ''' </summary>
    Protected ReadOnly Property StrategyList() As List(Of UserStrategy)
        Get
            If _strategyList Is Nothing Then
                _strategyList = ObjectFactory.GetStrategyList(Of UserStrategy)("User")
            End If
            Return _strategyList
        End Get
    End Property

    ''' <summary>
    ''' Same lazy fetch as StrategyList, for the "CommunityGroup" list. Only the two community-group
    ''' After hooks at the end read it.
    ''' </summary>
    Protected ReadOnly Property CommunityGroupStrategyList() As List(Of CommunityGroupStrategy)
        Get
            If _communityGroupStrategyList Is Nothing Then
                _communityGroupStrategyList = ObjectFactory.GetStrategyList(Of CommunityGroupStrategy)("CommunityGroup")
            End If
            Return _communityGroupStrategyList
        End Get
    End Property

    ''' <summary>
    ''' Each strategy gets its own CmsEventArgs, so one strategy's cancel state never reaches the
    ''' next. CheckCancelAction runs right after each handler, so a cancel ends the loop and later
    ''' strategies never see the event.
    ''' </summary>
    Protected Sub OnBeforeAddUser(ByVal data As UserData)
        For Each strategy As UserStrategy In StrategyList
            Dim args As New CmsEventArgs(data.Id, m_RequestInfo)
            strategy.OnBeforeAddUser(data, args)
            ' GetCurrentMethod().Name passes this method's own name, "OnBeforeAddUser". Renaming
            ' the method changes the name CheckCancelAction receives.
            strategy.CheckCancelAction(System.Reflection.MethodBase.GetCurrentMethod().Name, args)
        Next
    End Sub

    ''' <summary>
    ''' After hooks make no cancel check, so every strategy is called unless one throws. An
    ''' exception still ends the loop and skips the rest.
    ''' </summary>
    Protected Sub OnAfterAddUser(ByVal data As UserData)
        For Each strategy As UserStrategy In StrategyList
            strategy.OnAfterAddUser(data, New CmsEventArgs(data.Id, m_RequestInfo))
        Next
    End Sub

    ''' <summary>
    ''' Same per-strategy cancel check as OnBeforeAddUser. Handlers may change data before the
    ''' caller uses it.
    ''' </summary>
    Protected Sub OnBeforeUpdateUser(ByVal data As UserData)
        For Each strategy As UserStrategy In StrategyList
            Dim args As New CmsEventArgs(data.Id, m_RequestInfo)
            strategy.OnBeforeUpdateUser(data, args)
            strategy.CheckCancelAction(System.Reflection.MethodBase.GetCurrentMethod().Name, args)
        Next
    End Sub

    Protected Sub OnAfterUpdateUser(ByVal data As UserData)
        For Each strategy As UserStrategy In StrategyList
            strategy.OnAfterUpdateUser(data, New CmsEventArgs(data.Id, m_RequestInfo))
        Next
    End Sub

    ''' <summary>
    ''' Delete events carry only the id, which is passed to the strategy and also keys the event
    ''' args.
    ''' </summary>
    Protected Sub OnBeforeDeleteUser(ByVal id As Long)
        For Each strategy As UserStrategy In StrategyList
            Dim args As New CmsEventArgs(id, m_RequestInfo)
            strategy.OnBeforeDeleteUser(id, args)
            strategy.CheckCancelAction(System.Reflection.MethodBase.GetCurrentMethod().Name, args)
        Next
    End Sub

    Protected Sub OnAfterDeleteUser(ByVal id As Long)
        For Each strategy As UserStrategy In StrategyList
            strategy.OnAfterDeleteUser(id, New CmsEventArgs(id, m_RequestInfo))
        Next
    End Sub

    ''' <summary>
    ''' Group events key the args by userId, not groupId. The groupId reaches strategies only as a
    ''' separate argument.
    ''' </summary>
    Protected Sub OnBeforeUserAddInGroup(ByVal userId As Long, ByVal groupId As Long)
        For Each strategy As UserStrategy In StrategyList
            Dim args As New CmsEventArgs(userId, m_RequestInfo)
            strategy.OnBeforeUserAddInGroup(userId, groupId, args)
            strategy.CheckCancelAction(System.Reflection.MethodBase.GetCurrentMethod().Name, args)
        Next
    End Sub

    Protected Sub OnAfterUserAddInGroup(ByVal userId As Long, ByVal groupId As Long)
        For Each strategy As UserStrategy In StrategyList
            strategy.OnAfterUserAddInGroup(userId, groupId, New CmsEventArgs(userId, m_RequestInfo))
        Next
    End Sub

    ''' <summary>
    ''' GetCurrentMethod().Name passes "OnBeforeUserDeleteFromGroup" to CheckCancelAction.
    ''' </summary>
    Protected Sub OnBeforeUserDeleteFromGroup(ByVal userId As Long, ByVal groupId As Long)
        For Each strategy As UserStrategy In StrategyList
            Dim args As New CmsEventArgs(userId, m_RequestInfo)
            strategy.OnBeforeUserDeleteFromGroup(userId, groupId, args)
            strategy.CheckCancelAction(System.Reflection.MethodBase.GetCurrentMethod().Name, args)
        Next
    End Sub

    ''' <summary>Raises the strategies' OnAfterUserDeleteFromGroup.</summary>
    Protected Sub OnAftereUserDeleteFromGroup(ByVal userId As Long, ByVal groupId As Long)
        ' Runs every strategy's OnAfterUserDeleteFromGroup, with no cancel check.
        For Each strategy As UserStrategy In StrategyList
            strategy.OnAfterUserDeleteFromGroup(userId, groupId, New CmsEventArgs(userId, m_RequestInfo))
        Next
    End Sub

    ''' <summary>
    ''' Takes the group id first and the user id second. The event args are keyed by
    ''' communityGroupId, unlike the user hooks above.
    ''' </summary>
    Protected Sub OnAfterAddUserToCommunityGroup(ByVal communityGroupId As Long, ByVal userId As Long)
        For Each strategy As CommunityGroupStrategy In CommunityGroupStrategyList
            strategy.OnAfterUserAdd(communityGroupId, userId, New CmsEventArgs(communityGroupId, m_RequestInfo))
        Next
    End Sub

    ''' <summary>
    ''' Mirrors OnAfterAddUserToCommunityGroup for removal. The args are also keyed by
    ''' communityGroupId.
    ''' </summary>
    Protected Sub OnAfterDeleteUserFromCommunityGroup(ByVal communityGroupId As Long, ByVal userId As Long)
        For Each strategy As CommunityGroupStrategy In CommunityGroupStrategyList
            strategy.OnAfterUserDelete(communityGroupId, userId, New CmsEventArgs(communityGroupId, m_RequestInfo))
        Next
    End Sub

End Class
