Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO.LicenseManager
Imports Jallavik.Cms.License
Imports Xunit

Public Class LicenseTests

    <Fact>
    Public Sub LicenseManagerRefusesEveryFeatureWithoutAKey()
        Dim ri As New EkRequestInformation()
        ri.HostUrl = "localhost"
        For Each f As Feature In [Enum].GetValues(GetType(Feature))
            Assert.False(LicenseManager.LicenseManager.IsFeatureEnable(ri, f), f.ToString())
            Assert.False(LicenseManager.LicenseManager.IsFeatureEnable(ri, f, False), f.ToString())
        Next
        Assert.False(LicenseManager.LicenseManager.IsEIntranetKey(ri))
        Assert.False(LicenseManager.LicenseManager.IsEIntranetSite(ri))
    End Sub

    <Fact>
    Public Sub AKeyThatCannotBeVerifiedGrantsNothing()
        Dim license As New EkLicenses()
        license.SetLicenses("(cms44)?1-2-3-1", "", "")
        license.ServerName = "www.example.org"
        license.VarStatus = (New Jallavik.Cms.DataIO.EkServerlicense()).CMSGetStatus()
        Assert.False(license.ValidLic)
        Assert.False(license.ValidLicDomain)
        Assert.False(license.ValidADLic)
        Assert.False(license.ValidMemberShipEditLic)
        Assert.False(license.ValidLicWithModifier("I"))
        Assert.False(license.IsKeyCurrent())
        ' -1 is what the seat checks read as an altered key; they then allow the 10 trial seats.
        Assert.Equal(-1, license.GetMaxUsers())
        ' With no key there is no seat limit to check (0).
        license.SetLicenses("", "", "")
        Assert.Equal(0, license.GetMaxUsers())
    End Sub

    <Fact>
    Public Sub ServerEncryptStringRoundTrips()
        Dim server As New Jallavik.Cms.DataIO.EkServerlicense()
        Dim secret As String = server.EncryptString(True, "smtp-password")
        Assert.NotEqual("smtp-password", secret)
        Assert.Equal("smtp-password", server.EncryptString(False, secret))
        Assert.Equal("", server.EncryptString(False, "not base64!"))
    End Sub

End Class
