''' <summary>
''' A community group's enrollment and the current user's standing in it, as 030's CalendarDal
''' asks EkContent for them before it shows a group's public calendar; both come from the
''' community group business object that the ObjectFactory gives.
''' </summary>
Partial Public Class EkContent

    ''' <summary>Whether anyone may join the group (open enrollment).</summary>
    Public Function GroupEnroll(ByVal groupId As Long) As Boolean
        Dim group As CommunityGroupData = ObjectFactory.GetCommunityGroup(m_RequestInfo).GetGroup(groupId)
        Return group IsNot Nothing AndAlso group.Enroll
    End Function

    ''' <summary>The current user's standing in the group.</summary>
    Public Function GroupAccess(ByVal groupId As Long) As EkEnumeration.GroupMemberStatus
        Return ObjectFactory.GetCommunityGroup(m_RequestInfo).GetGroupMemberStatus(groupId, m_RequestInfo.UserId)
    End Function

End Class
