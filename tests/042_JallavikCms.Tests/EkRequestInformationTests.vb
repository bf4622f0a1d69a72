Imports Jallavik.Cms.Common
Imports Xunit

''' <summary>
''' Checks that Clone gives a separate object with the same values, including a connection string
''' changed after its settings were first read.
''' </summary>
Public Class EkRequestInformationTests

    <Fact>
    Public Sub CloneCopiesValuesAndSeparatesNestedSettings()
        Dim original As New EkRequestInformation
        original.UserId = 42
        original.SitePath = "/site/"
        original.CommerceSettings.CurrencyId = 840
        ' Clone returns Object, so the copy is cast back before its members can be read.
        Dim copy As EkRequestInformation = CType(original.Clone(), EkRequestInformation)
        Assert.NotSame(original, copy)
        Assert.Equal(42L, copy.UserId)
        Assert.Equal("/site/", copy.SitePath)
        Assert.Equal(840, copy.CommerceSettings.CurrencyId)
        ' A distinct CommerceSettings object is why setting the copy's currency to 978 below
        ' leaves the original at 840.
        Assert.NotSame(original.CommerceSettings, copy.CommerceSettings)
        copy.CommerceSettings.CurrencyId = 978
        Assert.Equal(840, original.CommerceSettings.CurrencyId)
    End Sub

    <Fact>
    Public Sub CloneKeepsTheConnectionStringSetAfterSettingsWereRead()
        Dim original As New EkRequestInformation
        original.ConnectionString = "Data Source=first;Initial Catalog=site"
        ' The settings are read here, before the second assignment, so the copy must show the
        ' later "second" value rather than the one in place at that first read.
        Assert.Equal("Data Source=first;Initial Catalog=site", original.ConnectionStringSettings.ConnectionString)
        original.ConnectionString = "Data Source=second;Initial Catalog=site"
        Dim copy As EkRequestInformation = CType(original.Clone(), EkRequestInformation)
        Assert.Equal("Data Source=second;Initial Catalog=site", copy.ConnectionString)
    End Sub

End Class
