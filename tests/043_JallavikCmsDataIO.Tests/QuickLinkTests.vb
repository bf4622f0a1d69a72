Imports Jallavik.Cms.Common
Imports Jallavik.Cms.DataIO
Imports Xunit

Public Class QuickLinkTests

    ''' <summary>
    ''' Every link shares content id 42, site path /site/ and work area /site/workarea/, so only the
    ''' type and the stored link vary.
    ''' </summary>
    Private Shared Function Link(ByVal contentType As EkEnumeration.CMSContentType, ByVal stored As String) As QuickLinkData
        Dim data As New QuickLinkData()
        data.ContentId = 42
        data.ContentType = contentType
        data.Link = stored
        data.SitePath = "/site/"
        data.ApplicationPath = "/site/workarea/"
        data.Host = "www.example.org"
        Return data
    End Function

    <Fact>
    Public Sub QuicklinksGoThroughLinkItOrIntoTheAssetFolders()
        ' Content and form links go to LinkIt.aspx under the application path, with LinkIdentifier
        ' "id" for content and "ekfrm" for forms.
        Assert.Equal("/site/workarea/LinkIt.aspx?ItemID=42&LinkIdentifier=id", QuickLinkRW.BuildQuicklink(Link(EkEnumeration.CMSContentType.Content, "")))
        Assert.Equal("/site/workarea/LinkIt.aspx?ItemID=42&LinkIdentifier=ekfrm", QuickLinkRW.BuildQuicklink(Link(EkEnumeration.CMSContentType.Forms, "")))

        ' Unaliased asset links point into the asset folders.
        Dim privateAsset As QuickLinkData = Link(CType(101, EkEnumeration.CMSContentType), "doc.pdf")
        ' IsPrivate picks the folder: True prefixes "privateassets/", False "assets/", and
        ' BuildQuicklink writes the result back into Link.
        privateAsset.IsPrivate = True
        QuickLinkRW.BuildQuicklink(privateAsset)
        Assert.Equal("privateassets/doc.pdf", privateAsset.Link)

        Dim publicAsset As QuickLinkData = Link(CType(101, EkEnumeration.CMSContentType), "doc.pdf")
        QuickLinkRW.BuildQuicklink(publicAsset)
        Assert.Equal("assets/doc.pdf", publicAsset.Link)

        ' A stored downloadasset.aspx link comes back under the application path, while Link
        ' itself stays as stored.
        Dim download As QuickLinkData = Link(CType(101, EkEnumeration.CMSContentType), "downloadasset.aspx?id=42")
        Assert.Equal("/site/workarea/downloadasset.aspx?id=42", QuickLinkRW.BuildQuicklink(download))
        Assert.Equal("downloadasset.aspx?id=42", download.Link)
    End Sub

End Class
