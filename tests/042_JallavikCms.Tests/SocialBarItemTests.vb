Imports Xunit

Public Class SocialBarItemTests

    <Fact>
    Public Sub AQuoteInThePageTitleCannotEndTheClickScriptString()
        ' The title's apostrophe would close the single-quoted script string; after
        ' FormatNavAttributes the {1} slot holds it percent-encoded as %27, with the space as %20.
        Dim item As New SocialBarItem("Share", "Share", "share.gif", "share?t={1}", "window.open('share?t={1}'); return false;", "http://www.example.org/a.aspx", "Tom's page")
        item.FormatNavAttributes()
        Assert.Equal("window.open('share?t=Tom%27s%20page'); return false;", item.NavOnClick)
    End Sub

End Class
