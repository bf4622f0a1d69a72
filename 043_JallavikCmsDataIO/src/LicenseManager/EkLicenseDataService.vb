Imports System.Data.SqlClient
Imports Jallavik.Cms.Common

Namespace LicenseManager

    ''' <summary>
    ''' Reads the licence key that the site settings hold (settings.lic_key, the column that
    ''' EkSiteRW.UpdateSiteVariables writes). Returns "" when the settings row holds none.
    ''' </summary>
    Public NotInheritable Class EkLicenseDataService

        Private Sub New()
        End Sub

        Public Shared Function GetLicenseKey(ByVal RequestInfo As EkRequestInformation) As String
            Using conn As New SqlConnection(RequestInfo.ConnectionString), command As New SqlCommand("SELECT lic_key FROM settings", conn)
                conn.Open()
                Return EkFunctions.ReadDbString(command.ExecuteScalar())
            End Using
        End Function

    End Class

End Namespace
