Imports Jallavik.ASM.AssetConfig
Imports Jallavik.Cms.Common

Partial Public Class EkContentRW

    ''' <summary>
    ''' The asset server's description of one document, as MakeAssetMetaDataArray builds it for a
    ''' batch: this site's client id, the plug-in type, file name, asset id, language and the
    ''' folder path of FolderID.
    ''' </summary>
    Protected Function MakeAssetMetaData(ByVal PluginType As String, ByVal FileName As String, ByVal AssetID As String, ByVal LanguageID As Integer, ByVal FolderID As Long) As AssetMetaData
        Dim data As New AssetMetaData
        data.ClientID = Me.GetMyAssetMgtID()
        data.AssetType = If(PluginType = "Multimedia", "Unknown", PluginType)
        data.AssetName = FileName
        data.AssetID = AssetID
        data.Language = CStr(LanguageID)
        data.ParentFolderPath = Me.GetFolderParentFolderIdRecursive(FolderID)
        Return data
    End Function

End Class
