Imports Jallavik.Cms.Common
Imports Xunit

Public Class EkRequestInformationTests

    <Fact>
    Public Sub CloneCopiesValuesAndSeparatesNestedSettings()
        Dim original As New EkRequestInformation
        original.UserId = 42
        original.SitePath = "/site/"
        original.CommerceSettings.CurrencyId = 840
        Dim copy As EkRequestInformation = CType(original.Clone(), EkRequestInformation)
        Assert.NotSame(original, copy)
        Assert.Equal(42L, copy.UserId)
        Assert.Equal("/site/", copy.SitePath)
        Assert.Equal(840, copy.CommerceSettings.CurrencyId)
        Assert.NotSame(original.CommerceSettings, copy.CommerceSettings)
        copy.CommerceSettings.CurrencyId = 978
        Assert.Equal(840, original.CommerceSettings.CurrencyId)
    End Sub

End Class
