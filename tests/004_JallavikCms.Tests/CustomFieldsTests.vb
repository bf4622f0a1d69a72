Imports System.Collections.Specialized
Imports Jallavik.Cms
Imports Jallavik.Cms.Common
Imports Jallavik.Cms.Common.EkEnumeration
Imports Xunit

''' <summary>CustomFields' search form readers.</summary>
Public Class CustomFieldsTests

    <Fact>
    Public Sub DateCriterionWithOnlyAnUpperDateRunsFromTheEarliestDate()
        ApiSite.NewApi()
        ' Form keys take the form ecmcustom, the field id, then a suffix. The field's datatype
        ' says date, the low value is empty and only the high value is filled in.
        Dim form As New NameValueCollection From {{"ecmcustom_12_datatype", "date"}, {"ecmcustom_12_MetaDataLowValue", ""}, {"ecmcustom_12_MetaDataHighValue", "2020-05-01"}}
        Dim custom() As SearchItemCustom = Nothing
        Dim asset() As SearchItemCustom = Nothing
        CustomFields.GetSearchProperties(form, custom, asset)
        ' An empty lower date still gives a Between search, with DateTime.MinValue as its lower
        ' bound.
        Assert.Equal(SearchTypesMinMax.Between, custom(0).SearchType_MinMax)
        Assert.Equal(DateTime.MinValue, custom(0).SearchDateMin)
        Assert.Equal(New DateTime(2020, 5, 1), custom(0).SearchDateMax)
    End Sub

    <Fact>
    Public Sub TeaserSearchSetsItsOwnTypeAndKeepsTheTitleLogic()
        ApiSite.NewApi()
        Dim form As New NameValueCollection From {{"ecmTitleLogic", "exactphrase"}, {"ecmTitle", "summer news"}, {"ecmCMSTeaser", "beach"}}
        ' Title logic exactphrase applies to the title only.
        Dim request As SearchAssetRequest = CustomFields.Populate_AssetRequestObjectFromForm(form)
        Assert.Equal(SearchTypesCompare.Exact, request.Title_SearchType)
        ' The teaser gets Or as its own search type, instead of taking the title's logic.
        Assert.Equal(SearchTypesCompare.Or, request.Teaser_SearchType)
    End Sub

End Class
