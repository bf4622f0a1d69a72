Imports Jallavik.Cms
Imports Jallavik.Cms.DataIO
Imports Xunit

Public Class ContentRWTests

    Private Shared Function Site(ByVal production As String, ByVal staging As String) As FolderDomainData
        Dim data As New FolderDomainData()
        data.Name = production
        data.DomainProduction = production
        data.DomainStaging = staging
        Return data
    End Function

    <Fact>
    Public Sub StagingPreviewsPointProductionLinksAtTheStagingHost()
        Dim sites As New List(Of FolderDomainData) From {Site("www.example.org", "staging.example.org"), Site("shop.example.org", "")}
        Dim html As String = "<a href=""http://WWW.example.org/about.aspx"">About</a> <a href=""https://shop.example.org/"">Shop</a> <a href=""http://www.example.org.evil.test/"">x</a>"
        Dim teaser As String = "<img src=""//www.example.org"" />"
        EkContentRW.ReplaceLinks(html, teaser, sites)
        Assert.Contains("http://staging.example.org/about.aspx", html)
        ' A site without a staging host keeps its links, and a longer host that only starts
        ' with the production name is not touched.
        Assert.Contains("https://shop.example.org/", html)
        Assert.Contains("http://www.example.org.evil.test/", html)
        Assert.Equal("<img src=""//staging.example.org"" />", teaser)
    End Sub

End Class
