Imports System.Data.SqlClient
Imports Jallavik.Cms.Common

''' <summary>
''' The metadata object types of a blog post's tags, categories, trackbacks and pingbacks (the
''' object_type of their metadata_type rows, EkEnumeration.MetaDataType's numbers).
''' </summary>
Friend Enum ObjectType
    BlogTags = EkEnumeration.MetaDataType.Tags
    BlogCategories = EkEnumeration.MetaDataType.Categories
    BlogTrackback = EkEnumeration.MetaDataType.Trackback
    BlogPingback = EkEnumeration.MetaDataType.Ping
End Enum

''' <summary>The same four blog-post metadata object types, as the blog metadata reader lists them together.</summary>
Friend Enum ObjectType_t
    BlogPost = EkEnumeration.MetaDataType.Tags
    MetadataTypeArticleBlogPost = EkEnumeration.MetaDataType.Categories
    MetadataTypeArticleBlog = EkEnumeration.MetaDataType.Trackback
    MetadataTypeArticle = EkEnumeration.MetaDataType.Ping
End Enum

''' <summary>The kinds of user the user readers filter on (users.membership_user).</summary>
Friend NotInheritable Class ContentApi
    Private Sub New()
    End Sub

    Friend Enum UserType
        User = 0
        Member = 1
    End Enum
End Class

''' <summary>How many ids GetTableMaxID hands out at once for a table.</summary>
Friend Enum MaxIDTableEnum
    MaxIDUserPermission = 1
End Enum

''' <summary>
''' The candidates for a role: every user and every user group, read through the user reader
''' whose connection it is given. The id arrays start at 1 (slot 0 stays unused), as the role
''' readers walk them.
''' </summary>
Friend Class RoleUtilities
    Private m_UserRW As EkUserRW

    Friend Sub SetUserRWObj(ByVal UserRW As EkUserRW)
        m_UserRW = UserRW
    End Sub

    Friend Function GetSelectUserIds(ByVal IncludeMembership As Boolean) As Long()
        Return ReadIds("SELECT user_id FROM users WHERE user_deleted = 0 AND (@include_membership = 1 OR membership_user = 0) ORDER BY user_id", IncludeMembership)
    End Function

    Friend Function GetSelectUserGroupIds(ByVal IncludeMembership As Boolean) As Long()
        Return ReadIds("SELECT usergroup_id FROM usergroups WHERE (@include_membership = 1 OR membership_group = 0) ORDER BY usergroup_id", IncludeMembership)
    End Function

    Private Function ReadIds(ByVal sql As String, ByVal IncludeMembership As Boolean) As Long()
        Dim ids As New List(Of Long)
        ids.Add(0)
        Using conn As New SqlConnection(m_UserRW.ConnectionString), command As New SqlCommand(sql, conn)
            command.Parameters.Add("@include_membership", SqlDbType.Int).Value = If(IncludeMembership, 1, 0)
            conn.Open()
            Using dr As SqlDataReader = command.ExecuteReader()
                While dr.Read()
                    ids.Add(CLng(dr(0)))
                End While
            End Using
        End Using
        Return ids.ToArray()
    End Function
End Class

''' <summary>Text tests the user readers make on optional settings.</summary>
Friend Module StringExtensions
    ''' <summary>True when the text is Nothing or empty.</summary>
    <System.Runtime.CompilerServices.Extension()>
    Friend Function IsValueNullOrEmpty(ByVal value As String) As Boolean
        Return String.IsNullOrEmpty(value)
    End Function
End Module

''' <summary>The kind of a menu row (menu_tbl.mnu_type): a menu of its own or a submenu under a parent.</summary>
Friend Enum MenuType
    Menu = 0
    SubMenu = 1
End Enum
