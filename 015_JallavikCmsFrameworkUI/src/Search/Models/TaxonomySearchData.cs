/*
 * XML-serializable taxonomy tree node: each node holds a name, a path and child nodes of the same
 * type, to any depth.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Serialization;

namespace Jallavik.Cms.Framework.UI.Search.Models
{
    /// <summary>
    /// This class represents a taxonomy category and its child categories
    /// </summary>
    [Serializable]
    [XmlRoot("TaxonomySearchData")]
    public class TaxonomySearchData
    {
        public TaxonomySearchData()
        {
            TaxonomyItems = new List<TaxonomySearchData>();
        }

        [XmlElement("Name")]
        public string Name { get; set; }

        [XmlElement("Path")]
        public string Path { get; set; }


        /// <summary>
        /// XmlElement on a list writes each child inline as a TaxonomySearchData element, with no
        /// wrapping list element.
        /// </summary>
        [XmlElement("TaxonomySearchData")]
        public List<TaxonomySearchData> TaxonomyItems { get; set; }

    }
}
