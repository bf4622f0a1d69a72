Imports System.Configuration
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Xunit

''' <summary>Helper A's jobs of 004: the date selector, CommonApi's helpers and the providers.</summary>
Public Class CommonApiTests

    Private Shared Function Request() As EkRequestInformation
        Dim ri As New EkRequestInformation()
        ri.SetConnectionStringSettings(New ConnectionStringSettings("Jallavik.DbConnection", "Data Source=nohost.invalid;Connect Timeout=1", "System.Data.SqlClient"))
        ri.SitePath = "/site/"
        ri.UserCulture = 1033
        Return ri
    End Function

    <Fact>
    Public Sub DateSelectorRoundsMinutesToTheNearestIncrement()
        Dim selector As New EkDTSelector(Request())
        Assert.Equal(New DateTime(2020, 5, 1, 10, 5, 30), selector.RoundMinutes(New DateTime(2020, 5, 1, 10, 7, 30), 5))
        Assert.Equal(New DateTime(2020, 5, 1, 10, 10, 0), selector.RoundMinutes(New DateTime(2020, 5, 1, 10, 8, 0), 5))
        Assert.Equal(New DateTime(2020, 5, 1, 11, 0, 0), selector.RoundMinutes(New DateTime(2020, 5, 1, 10, 58, 0), 5))
        Dim refused As Exception = Assert.ThrowsAny(Of Exception)(Function() selector.RoundMinutes(DateTime.Now, 60))
        Assert.StartsWith("[EkDtSelector->pRoundMinutes]", refused.Message)
    End Sub

End Class
