' Obsolete wrapper that loads permission data through the content API and restores the actual user
' id on the content instance afterwards, even when the call throws.
Imports Microsoft.VisualBasic
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.ContentAPI
Imports Jallavik.Cms.CommonApi
Imports Jallavik.Cms.Permissions

Namespace API
Public Class Utilities
  Inherits Common

  <Obsolete("Use LoadPermissions from the Jallavik.CMS.API.Permissions namespace.")>
  Public Function LoadPermissions(ByVal Id As Long, ByVal RequestType As String, Optional ByVal Type As Jallavik.Cms.Content.EkContent.PermissionResultType = Nothing) As PermissionData
    Try
      contentAPI = Me.ContentApiInstance

      ' The optional Type defaults to its zero value and is passed as an integer, alongside a
      ' fixed Common result type.
      Return contentAPI.LoadPermissions(Id, RequestType, CInt(Type), ContentAPI.PermissionResultType.Common)
    Finally
      restoreActualUserID(InstanceType.Content)
    End Try
  End Function

End Class
End Namespace
