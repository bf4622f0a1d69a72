using System.Collections.Generic;
using System.Linq;
using Jallavik.Cms.Search;
using Jallavik.Cms.Search.Compatibility;
using SearchForType = Jallavik.Cms.WebSearch.SearchData.SearchForType;

namespace Jallavik.Cms.Framework.UI.Services
{
    /// <summary>
    /// The product search of the product search views: a search of the catalogs' products, a page
    /// at a time (013's ProductSearch, line 856: legacy request data of the commerce search type
    /// through 031's SearchConverter to the site's search manager), whose products, paging and
    /// facets go into the model. No text finds nothing, as ProductSearch searches only for text.
    /// </summary>
    public class ProductSearchService : IProductSearchService
    {
        public void BasicSearch(ProductSearchModel model, PageInfo pageInfo)
        {
            Search(model, pageInfo, SearchRequests.Text(model.QueryText, model.AdvancedQueryText));
        }

        public void AdvancedSearch(ProductSearchModel model, PageInfo pageInfo)
        {
            Search(model, pageInfo, SearchRequests.AdvancedText(model.WithAllWords, model.WithoutWords, model.WithAnyWord, model.ExactPhrase, model.AdvancedQueryText));
        }

        private static void Search(ProductSearchModel model, PageInfo pageInfo, string text)
        {
            model.Results = new List<ProductSearchResultData>();
            if (text.Length == 0)
            {
                SearchRequests.Clear(model, pageInfo);
                return;
            }

            var request = SearchRequests.Request(text, pageInfo, model.OrderBy, SearchForType.ECom);
            SearchResponseData response = SearchRequests.Run(new SearchConverter().Convert(request), model, pageInfo);
            model.ElapsedTime = response.ElapsedTime;
            model.Results = response.Results.Select(result => new ProductSearchResultData
            {
                ProductID = SearchRequests.NumberOf(result, SearchContentProperty.Id),
                Title = SearchRequests.TextOf(result, SearchECommerceProperty.Title),
                SKU = SearchRequests.TextOf(result, SearchECommerceProperty.SkuNumber),
                CatalogNumber = SearchRequests.NumberOf(result, SearchECommerceProperty.CatalogNumber),
                Summary = SearchRequests.TextOf(result, SearchECommerceProperty.HighlightedSummary),
                Description = SearchRequests.TextOf(result, SearchECommerceProperty.Description),
                ListPrice = SearchRequests.DecimalOf(result, SearchECommerceProperty.ListPrice),
                SalePrice = SearchRequests.DecimalOf(result, SearchECommerceProperty.SalePrice),
                ImageUrl = SearchRequests.TextOf(result, SearchECommerceProperty.ImageUrl),
                Url = SearchRequests.TextOf(result, SearchECommerceProperty.QuickLink)
            }).ToList();
        }
    }
}
