' Exposes asset-management operations by passing each call on to the content API object. Every
' method follows the same two steps. First it stores ContentApiInstance in the inherited
' contentAPI field and calls through that field. Then, in a Finally block, it calls
' restoreActualUserID with InstanceType.Content. That second step runs whether the delegated call
' returns or throws. Apart from that inherited field, nothing is kept between calls.
Imports System
Imports System.Web
Imports Jallavik.Cms.Common

Namespace API.Content
    Public Class Asset
        Inherits Jallavik.Cms.API.Common

#Region "Asset"


#Region "AssetManagement"

        Public Function GetAssetMgtConfigInfo() As AssetConfigInfo()
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.GetAssetMgtConfigInfo()
            Finally
                ' This runs even when the call above throws, and the exception still reaches the
                ' caller afterwards.
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        Public Function GetAssetMgtInfo() As AssetInfoData()
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.GetAssetMgtInfo()
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        Public Function GetAssetSupertypes() As AssetInfoData()
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.GetAssetSupertypes()
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        Public Function GetViewUrl(ByVal AssetId As String, ByVal ContentType As Integer) As String
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.GetViewUrl(AssetId, ContentType)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        Public Function GetEditSnippet(ByVal AssetId As String, ByVal ContentType As Integer) As String
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.GetEditSnippet(AssetId, ContentType)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        Public Function GetMyAssetMgtID() As String
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.GetMyAssetMgtID()
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        ''' <summary>
        ''' Both arguments are ByRef, so any value the content API assigns to the asset ID or
        ''' version string is seen by the caller.
        ''' </summary>
        Public Function MakeCopyDMSAsset(ByRef strAssetID As String, ByRef strAssetVersion As String) As Boolean
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.MakeCopyDMSAsset(strAssetID, strAssetVersion)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

        ''' <summary>
        ''' The array is passed through unchanged, and the Boolean is whatever the content API
        ''' reports.
        ''' </summary>
        Public Function SetAssetMgtConfigInfo(ByVal asset_config() As AssetConfigInfo) As Boolean
            Try
                contentAPI = ContentApiInstance
                Return contentAPI.SetAssetMgtConfigInfo(asset_config)
            Finally
                restoreActualUserID(CmsApi.InstanceType.Content)
            End Try
        End Function

#End Region

#End Region


    End Class
End Namespace
