Imports Jallavik.Cms.Common
Imports Xunit

Public Class EkConstantsTests

    <Fact>
    Public Sub AssetContentTypesAndTheirArchives()
        ' 101 and 8 count as asset content types and 1 does not. For 1104, the second argument of
        ' IsAssetContentType decides whether archive asset types count.
        Assert.True(EkConstants.IsAssetContentType(101))
        Assert.True(EkConstants.IsAssetContentType(8))
        Assert.False(EkConstants.IsAssetContentType(1))
        Assert.True(EkConstants.IsArchiveAssetContentType(1104))
        Assert.False(EkConstants.IsArchiveAssetContentType(EkConstants.CMSContentType_DiscussionTopic))
        Assert.False(EkConstants.IsAssetContentType(1104, False))
        Assert.True(EkConstants.IsAssetContentType(1104, True))
    End Sub

    <Fact>
    Public Sub ArchiveCounterparts()
        ' The expected pairs show 1 and 2 mapping to 3 and 4 and 101 mapping to 1101, with
        ' MakeNonArchiveContentType undoing them. 3 counts as CMS content only when the second
        ' argument is left at its default.
        Assert.Equal(3L, EkConstants.MakeArchiveContentType(1))
        Assert.Equal(4L, EkConstants.MakeArchiveContentType(2))
        Assert.Equal(1101L, EkConstants.MakeArchiveContentType(101))
        Assert.Equal(101L, EkConstants.MakeNonArchiveContentType(1101))
        Assert.Equal(1L, EkConstants.MakeNonArchiveContentType(3))
        Assert.True(EkConstants.IsCmsContentType(3))
        Assert.False(EkConstants.IsCmsContentType(3, False))
    End Sub

End Class
