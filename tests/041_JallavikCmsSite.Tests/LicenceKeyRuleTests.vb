Imports System.Configuration
Imports System.Reflection
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO
Imports Jallavik.Cms.Site
Imports Xunit

''' <summary>
''' GetCorrectInfo checks the digit rule of the key the site settings hold. The settings are
''' served from EkSiteRW's shared table (filled here), so no database is reached.
''' </summary>
<Collection("site settings")>
Public Class LicenceKeyRuleTests

    Private Shared Function SiteWithKey(ByVal key As String) As EkSite
        Dim settings As New Hashtable()
        settings("LicKey") = key
        settings("AsynchStaging") = False
        GetType(EkSiteRW).GetField("m_Shared_SiteVariables", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, settings)
        Dim ri As New EkRequestInformation()
        ri.SetConnectionStringSettings(New ConnectionStringSettings("Jallavik.DbConnection", "Data Source=nohost.invalid;Connect Timeout=1", "System.Data.SqlClient"))
        Return New EkSite(ri)
    End Function

    <Fact>
    Public Sub KeyThatBreaksTheDigitRuleIsRefusedButLocalRequestsNeedNoRule()
        Assert.False(SiteWithKey("(cms44)?1--2--4--1").GetCorrectInfo("www.example.org"))
        Assert.True(SiteWithKey("(cms44)?1--2--4--1").GetCorrectInfo("localhost"))
        Assert.True(SiteWithKey("(cms44)?1--2--4--1").GetCorrectInfo("127.0.0.1"))
    End Sub

End Class
