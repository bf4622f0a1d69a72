Imports System.Configuration
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO
Imports Xunit

Public Class UserRWTests

    <Fact>
    Public Sub UserNameLookupReportsAnUnreachableDatabaseInsteadOfNoUser()
        Dim ri As New EkRequestInformation()
        ri.SetConnectionStringSettings(New ConnectionStringSettings("Jallavik.DbConnection", "Data Source=nohost.invalid;Connect Timeout=1", "System.Data.SqlClient"))
        Dim rw As New EkUserRW(ri)
        ' 0 means "no such user", so a name must not look free when the lookup never ran.
        Assert.ThrowsAny(Of Exception)(Function() rw.GetIdFromUserName("editor"))
    End Sub

End Class
