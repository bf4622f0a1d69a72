Imports System.Collections.Generic

Partial Public Class EkUserRW

    ''' <summary>
    ''' The users (authors and members) of the group, as GetAllUsersV4_0 gives them, in the order
    ''' OrderBy names (username, firstname, lastname or name).
    ''' </summary>
    Public Function GetUsersByGroupv2_0(ByVal GroupId As Long, ByVal OrderBy As String) As Collection
        Return GetAllUsersV4_0("users.user_id IN (SELECT user_id FROM user_to_group_tbl WHERE usergroup_id = @usergroup_id)", OrderBy, EkEnumeration.UserTypes.BothGroupTypes, 0,
                               New Dictionary(Of String, String) From {{"@usergroup_id", CStr(GroupId)}})
    End Function

End Class
