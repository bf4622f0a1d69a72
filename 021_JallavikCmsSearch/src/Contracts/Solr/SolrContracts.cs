namespace Jallavik.Cms.Search.Contracts.Solr
{
    using System;
    using System.Collections.Generic;
    using System.Xml.Serialization;

    /// <summary>
    /// The Solr provider's extended configuration, stored as XML with the search provider: the
    /// unique id field, the fields to highlight and the query proposition component.
    /// </summary>
    [Serializable]
    [XmlRoot("SolrExtendedConfiguration")]
    public class SolrExtendedConfiguration : ExtendedConfiguration
    {
        [XmlElement("IdField")]
        public string IdField { get; set; }

        [XmlArray("Highlighting")]
        [XmlArrayItem("Field")]
        public List<string> Highlighting { get; set; }

        [XmlElement("QueryPropositionComponent")]
        public QueryPropositionComponent QueryPropositionComponent { get; set; }

        public static SolrExtendedConfiguration FromXml(string xml)
        {
            return Deserialize<SolrExtendedConfiguration>(xml);
        }
    }

    /// <summary>
    /// The query proposition (completion) component of the Solr configuration.
    /// </summary>
    [Serializable]
    public class QueryPropositionComponent
    {
    }

    /// <summary>
    /// Asks the admin service for the state of a core; its text is the status query string.
    /// </summary>
    public class SolClusterStateRequest
    {
        public string CoreName { get; set; }

        public override string ToString()
        {
            return "core=" + Uri.EscapeDataString(this.CoreName ?? string.Empty);
        }
    }

    /// <summary>
    /// The state of the Solr cluster as the admin service reports it.
    /// </summary>
    public class SolrClusterState
    {
    }

    /// <summary>
    /// Asks the admin service for an incremental crawl of a core.
    /// </summary>
    public class SolrIncrementalCrawlRequest
    {
        public string CoreName { get; set; }

        public CrawlType CrawlType { get; set; }
    }

    /// <summary>
    /// Asks the admin service for a full crawl of a core.
    /// </summary>
    public class SolrFullCrawlRequest
    {
        public string CoreName { get; set; }

        public CrawlType CrawlType { get; set; }
    }

    /// <summary>
    /// The admin service's answer to a crawl request.
    /// </summary>
    public class SolrCrawlResponse
    {
    }
}
