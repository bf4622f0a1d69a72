Imports System.Collections.Generic
Imports Microsoft.VisualBasic
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.ContentAPI
Imports Jallavik.Cms.CommonApi
Imports Jallavik.Cms.Permissions

Namespace API
''' <summary>
''' Thin wrappers over the content API. Every call runs restoreActualUserID for the content instance
''' on exit, whether it returns or throws.
''' </summary>
Public Class Permissions
  Inherits Common

  Public Function LoadPermissions(ByVal Id As Long, ByVal RequestType As String, Optional ByVal Type As PermissionResultType = PermissionResultType.Common) As PermissionData
    Try
      contentAPI = Me.ContentApiInstance

      ' The Finally block still runs after this return and after any exception from the call.
      Return contentAPI.LoadPermissions(Id, RequestType, Type)
    Finally
      restoreActualUserID(InstanceType.Content)
    End Try
  End Function

  ''' <summary>
  ''' Get Permissions for user and/or Group (calls the main version with defaults)
  ''' </summary>
  ''' <param name="id"></param>
  ''' <param name="itemType"></param>
  ''' <param name="userId"></param>
  ''' <param name="userGroupList"></param>
  ''' <returns>UserPermissionData</returns>
  Public Function GetUserPermissions(ByVal id As Long, ByVal itemType As String, ByVal userId As Long, ByVal userGroupList As String) As UserPermissionData()
    Return (GetUserPermissions(id, itemType, userId, userGroupList, PermissionUserType.All, PermissionRequestType.All))
  End Function

  ''' <summary>
  ''' Get Permissions for user and/or Group (Main Version)
  ''' </summary>
  ''' <param name="id"> id to get permission data on.</param>
  ''' <param name="itemType">Used to specify if you need permissions for a folder or content.</param>
  ''' <param name="userId">Returns only Permissions for this user.</param>
  ''' <param name="userGroupList">Comma separated list of groups.</param>
  ''' <param name="PermissionType">Specify if you just want user permissions, group, or both (All)</param>
  ''' <param name="PermissionRequest">Specify if you want explicit data, combined role information or both (All)</param>
  ''' <returns>UserPermissionData - One object for user and one for each user group</returns>
  Public Function GetUserPermissions(ByVal id As Long, ByVal itemType As String, ByVal userId As Long, ByVal userGroupList As String, _
      ByVal PermissionType As PermissionUserType, ByVal PermissionRequest As PermissionRequestType) As UserPermissionData()
    Try
      contentAPI = Me.ContentApiInstance
      Return contentAPI.GetUserPermissions(id, itemType, userId, userGroupList, PermissionType, PermissionRequest)
    Finally
      restoreActualUserID(InstanceType.Content)
    End Try
  End Function

  Public Function UpdateItemPermission(ByVal userPermData As UserPermissionData) As Boolean
    Try
      contentAPI = Me.ContentApiInstance
      Return contentAPI.UpdateItemPermission(userPermData)
    Finally
      restoreActualUserID(InstanceType.Content)
    End Try
  End Function

  ''' <summary>
  ''' Creates a permission entry, while UpdateItemPermission changes an existing one. Both pass
  ''' userPermData through unchanged.
  ''' </summary>
  Public Function AddItemPermission(ByVal userPermData As UserPermissionData) As Boolean
    Try
      contentAPI = Me.ContentApiInstance
      Return contentAPI.AddItemPermission(userPermData)
    Finally
      restoreActualUserID(InstanceType.Content)
    End Try
  End Function

  ''' <summary>
  ''' IsGroupId tells whether id names a user group or a single user.
  ''' </summary>
  Public Function DeleteItemPermission(ByVal id As Long, ByVal IsGroupId As Boolean, ByVal itemId As Long, _
    ByVal itemType As EkEnumeration.CMSObjectTypes) As Boolean
    Try
      contentAPI = Me.ContentApiInstance
      Return contentAPI.DeleteItemPermission(id, IsGroupId, itemId, itemType)
    Finally
      restoreActualUserID(InstanceType.Content)
    End Try
  End Function

  ''' <summary>
  ''' Disable inheritance of permissions for a folder.
  ''' </summary>
  ''' <param name="id">folder id to change</param>
  ''' <returns>True (Success) /False (Failed).</returns>
  Public Function DisableFolderInheritance(ByVal id As Long) As Boolean
    Dim retData As New Collection
    Try
      contentAPI = Me.ContentApiInstance
      Return contentAPI.DisableFolderInheritance(id)
    Finally
      restoreActualUserID(InstanceType.Content)
    End Try
  End Function

  ''' <summary>
  ''' Enable inheritance of permissions for a folder.
  ''' </summary>
  ''' <param name="id">folder id to change</param>
  ''' <returns>True (Success) /False (Failed).</returns>
  Public Function EnableFolderInheritance(ByVal id As Long) As Boolean
    Dim retData As New Collection
    Try
      contentAPI = Me.ContentApiInstance
      Return contentAPI.EnableFolderInheritance(id)
    Finally
      restoreActualUserID(InstanceType.Content)
    End Try
  End Function

  ''' <summary>
  ''' Disable inheritance of permissions for content.
  ''' </summary>
  ''' <param name="id">content id to change</param>
  ''' <returns>True (Success) /False (Failed).</returns>
  Public Function DisableContentInheritance(ByVal id As Long) As Boolean
    Dim retData As New Collection
    Try
      contentAPI = Me.ContentApiInstance
      Return contentAPI.DisableContentInheritance(id)
    Finally
      restoreActualUserID(InstanceType.Content)
    End Try
  End Function

  ''' <summary>
  ''' Enable inheritance of permissions for content.
  ''' </summary>
  ''' <param name="id">content id to change</param>
  ''' <returns>True (Success) /False (Failed).</returns>
  Public Function EnableContentInheritance(ByVal id As Long) As Boolean
    Dim retData As New Collection
    Try
      contentAPI = Me.ContentApiInstance
      Return contentAPI.EnableContentInheritance(id)
    Finally
      restoreActualUserID(InstanceType.Content)
    End Try
  End Function
End Class
End Namespace
