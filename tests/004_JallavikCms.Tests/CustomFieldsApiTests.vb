Imports Jallavik.Cms
Imports Xunit

''' <summary>CustomFieldsApi's search result list, built from the result items it is handed.</summary>
Public Class CustomFieldsApiTests

    <Fact>
    Public Sub ASearchResultsTeaserKeepsItsTagsWhileItsTextSpacesBecomeNonBreaking()
        ApiSite.NewApi()
        Dim result As New Collection
        result.Add(1, "ContentType")
        result.Add(42L, "ContentId")
        result.Add("News", "Title")
        result.Add("<p class=""lead"">Two words</p>", "ContentTeaser")
        Dim results As New Collection
        results.Add(result)

        ' The empty second argument is passed as is. The result links the item's title, and the
        ' teaser goes into the page.
        Dim html As String = New CustomFieldsApi().FormatSearchResults(results, "")

        Assert.Contains(">News</a>", html)
        ' Only the spaces in the teaser's text become &nbsp;. The space inside the p tag stays, so
        ' the markup survives.
        Assert.Contains("<p class=""lead"">Two&nbsp;words</p>", html)
    End Sub

End Class
