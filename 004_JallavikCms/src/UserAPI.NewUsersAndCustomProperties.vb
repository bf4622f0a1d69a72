Imports System.Collections.Specialized
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO

''' <summary>
''' UserAPI members that the API facade (src/API/User/User.vb) calls and no file declares: adding a
''' membership user, the blank user with the site's custom properties, the users and groups that may
''' own a task, and the custom properties of the user form (EditUserCustomProperties) read back and
''' ordered.
''' </summary>
Partial Public Class UserAPI

    ''' <summary>Adds the user as a membership user; the user as stored (an empty one when no id came back).</summary>
    Public Function AddNewUser(ByVal user As UserData) As UserData
        Dim param As Collection = EkUserRef.ConvertUserdataToCol(user)
        EkUserRef.AddMemberShipUserV4(param)
        Return StoredUser(param)
    End Function

    ''' <summary>The same, with the activation mail sent or not (when the site asks users to activate their account).</summary>
    Public Function AddNewUser(ByVal user As UserData, ByVal sendActivationEmail As Boolean) As UserData
        Dim param As Collection = EkUserRef.ConvertUserdataToCol(user)
        EkUserRef.AddMemberShipUserV4(param, sendActivationEmail)
        Return StoredUser(param)
    End Function

    Private Function StoredUser(ByVal param As Collection) As UserData
        If EkFunctions.DoesKeyExist(param, "UserID") Then Return GetUserById(CLng(param("UserID")), False, False)
        Return New UserData
    End Function

    ''' <summary>A new user whose custom properties are the site's, without values.</summary>
    Public Function CreateBlankUserObject() As UserData
        Dim user As UserData = Nothing
        CreateBlankUserObject(user)
        Return user
    End Function

    ''' <summary>Gives the user (a new one when Nothing) the site's custom properties, without values.</summary>
    Public Sub CreateBlankUserObject(ByRef user As UserData)
        If user Is Nothing Then user = New UserData
        user.AttributeList = GetAllCustomProperties()
    End Sub

    ''' <summary>The site's user custom properties, in their order, as attributes without values.</summary>
    Public Function GetAllCustomProperties() As CustomAttribute()
        Dim properties As UserCustomPropertyData() = EkUserRef.GetAllCustomProperty("")
        If properties Is Nothing Then Return New CustomAttribute() {}
        Return properties.Select(Function(p) New CustomAttribute With {.Id = p.ID, .Name = p.Name, .IsRequired = p.Required, .Language = p.ContentLanguage, .ValueType = CType(p.PropertyValueType, EkEnumeration.CustomAttributeValueTypes), .Value = ""}).ToArray()
    End Function

    ''' <summary>
    ''' The users and groups that may own a task on the content (GetUsersForTask), as
    ''' GetAllUsersAndUserGroupsByFolderId gives a folder's: UserData keyed "user_&lt;id&gt;" and
    ''' UserGroupData keyed "usergroup_&lt;id&gt;".
    ''' </summary>
    Public Function GetUsersAndUserGroupsForTask(ByVal CallerID As Long, ByVal ContentID As Long) As SortedList
        Dim result As New SortedList
        For Each owner As UserGroupData In If(GetUsersForTask(CallerID, ContentID), New UserGroupData() {})
            If owner.UserId > 0 Then
                result("user_" & owner.UserId) = New UserData With {.Id = owner.UserId, .Username = owner.UserName, .DisplayUserName = owner.DisplayUserName, .Domain = owner.Domain, .Email = owner.Email, .FirstName = owner.FirstName, .LastName = owner.LastName, .IsMemberShip = owner.IsMemberShipUser}
            ElseIf owner.Id > 0 Then
                result("usergroup_" & owner.Id) = New UserGroupData With {.Id = owner.Id, .GroupName = owner.GroupName, .GroupDisplayName = owner.GroupDisplayName, .Domain = owner.GroupDomain, .GroupPath = owner.GroupPath, .IsMemberShipGroup = owner.IsMemberShipGroup}
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' The custom property values posted by the user form: for each field __ekListOfCustomProperties
    ''' names ("__&lt;id&gt;"), a Collection (Id, type, Language, value, DataID) per value, as the data
    ''' layer stores a user's "UserCustomProperty"; a multiple-value field gives one per value.
    ''' </summary>
    Public Function ReadCustomProperties(ByVal form As NameValueCollection) As Collection
        Dim result As New Collection
        For Each field As String In If(form("__ekListOfCustomProperties"), "").Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
            Dim id As Long = CLng(Val(If(form(field & "_id"), field.Substring(2))))
            Dim type As Integer = CInt(Val(form(field & "_type")))
            Dim values As String() = If(form.GetValues(field), New String() {""})
            For index As Integer = 0 To values.Length - 1
                Dim item As New Collection
                item.Add(id, "Id")
                item.Add(type, "type")
                item.Add(ContentLanguage, "Language")
                item.Add(values(index), "value")
                item.Add(index + 1, "DataID")
                result.Add(item)
            Next
        Next
        Return result
    End Function

    ''' <summary>Stores the order of the custom properties (their ids, comma-separated).</summary>
    Public Function UpdateCustomPropertiesItemOrder(ByVal ItemOrder As String) As Boolean
        Return New EkUserRW(RequestInformationRef).UpdateCustomPropertiesItemOrder(ItemOrder)
    End Function

End Class
