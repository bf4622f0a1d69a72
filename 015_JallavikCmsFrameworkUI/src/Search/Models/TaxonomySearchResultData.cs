using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Jallavik.Cms.Framework.UI.Search.Models
{
    /// <summary>
    /// This class represents the taxonomy categories of a search result
    /// </summary>
    [Serializable]
    [XmlRoot("TaxonomySearchResultData")]
    public class TaxonomySearchResultData
    {
        public TaxonomySearchResultData()
        {
            TaxonomyCategories = new List<TaxonomySearchData>();
        }

        /// <summary>
        /// Each category serializes as a TaxonomySearchData element directly under the root.
        /// </summary>
        [XmlElement("TaxonomySearchData")]
        public List<TaxonomySearchData> TaxonomyCategories { get; set; }
    }
}
