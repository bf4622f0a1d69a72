Imports System.Collections.Generic
Imports Jallavik.Cms.Common

Namespace LicenseManager

    ''' <summary>
    ''' Answers whether the site's licence key grants a feature. The key is the one the site
    ''' settings hold; it is read once per connection and kept until Reset. A feature is granted
    ''' only for a key that EkLicenses has verified; with no key, or one that can't be verified,
    ''' every feature stays locked.
    ''' </summary>
    Public NotInheritable Class LicenseManager

        Private Shared ReadOnly m_Keys As New Dictionary(Of String, String)
        Private Shared ReadOnly m_Lock As New Object

        Private Sub New()
        End Sub

        Public Shared Function IsFeatureEnable(ByVal RequestInfo As EkRequestInformation, ByVal LicenseFeature As Feature, Optional ByVal RunTime As Boolean = True) As Boolean
            Dim license As Jallavik.Cms.License.EkLicenses = SiteLicenses(RequestInfo)
            If license Is Nothing Then
                Return False
            End If
            license.ServerName = RequestInfo.HostUrl
            license.VarStatus = (New EkServerlicense()).CMSGetStatus()
            Return license.ValidLic AndAlso license.ValidLicDomain
        End Function

        ''' <summary>The key read through an eIntranet product: only a verified key can say so.</summary>
        Public Shared Function IsEIntranetKey(ByVal RequestInfo As EkRequestInformation) As Boolean
            Dim license As Jallavik.Cms.License.EkLicenses = SiteLicenses(RequestInfo)
            Return license IsNot Nothing AndAlso license.ValidLicWithModifier("E")
        End Function

        ''' <summary>The key the site settings hold, or Nothing when they hold none.</summary>
        Private Shared Function SiteLicenses(ByVal RequestInfo As EkRequestInformation) As Jallavik.Cms.License.EkLicenses
            Dim key As String = GetKey(RequestInfo)
            If String.IsNullOrEmpty(key) Then
                Return Nothing
            End If
            Dim license As New Jallavik.Cms.License.EkLicenses
            license.SetLicenses(key, "", "")
            Return license
        End Function

        ''' <summary>The site runs as eIntranet only under a key that is verified as one.</summary>
        Public Shared Function IsEIntranetSite(ByVal RequestInfo As EkRequestInformation) As Boolean
            Return IsEIntranetKey(RequestInfo)
        End Function

        ''' <summary>Drops what is kept for this site, so the next check reads the settings again.</summary>
        Public Shared Sub Reset(ByVal RequestInfo As EkRequestInformation)
            SyncLock m_Lock
                m_Keys.Remove(CacheKey(RequestInfo))
            End SyncLock
        End Sub

        ''' <summary>The licensed site count comes from the same settings: it is read again as well.</summary>
        Public Shared Sub ResetSiteCount(ByVal RequestInfo As EkRequestInformation)
            Reset(RequestInfo)
        End Sub

        Private Shared Function CacheKey(ByVal RequestInfo As EkRequestInformation) As String
            Return If(RequestInfo.ConnectionString, "")
        End Function

        Private Shared Function GetKey(ByVal RequestInfo As EkRequestInformation) As String
            If RequestInfo Is Nothing OrElse String.IsNullOrEmpty(RequestInfo.ConnectionString) Then
                Return ""
            End If
            Dim id As String = CacheKey(RequestInfo)
            SyncLock m_Lock
                If m_Keys.ContainsKey(id) Then
                    Return m_Keys(id)
                End If
            End SyncLock
            Dim key As String
            Try
                key = EkLicenseDataService.GetLicenseKey(RequestInfo)
            Catch ex As Exception
                ' A settings table that can't be read grants nothing.
                Return ""
            End Try
            SyncLock m_Lock
                m_Keys(id) = key
            End SyncLock
            Return key
        End Function

    End Class

End Namespace
