/*
 * Serializable record for one product search hit: title, SKU, numeric product and catalog ids,
 * summary and description, list and sale prices, and image and page URLs.
 */
using System;
using Jallavik.Cms.Framework.UI;

namespace Jallavik.Cms.Framework.UI
{
    [Serializable]
    public class ProductSearchResultData
    {
        public string Title { get; set; }
        public string SKU { get; set; }
        public long ProductID { get; set; }
        public long CatalogNumber { get; set; }
        public string Summary { get; set; }
        public double ListPrice { get; set; }
        public double SalePrice { get; set; }
        public string ImageUrl { get; set; }
        public string Url { get; set; }
        public string Description { get; set; }
    }
}
