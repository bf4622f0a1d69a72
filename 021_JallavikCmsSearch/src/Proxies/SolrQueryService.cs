// Service reference to the search server's Solr query service, completed as the proxy generator
// writes it, with the operation and members the Solr provider uses.
namespace Jallavik.Cms.Search.Proxies.SolrQueryService
{
    using System.Collections.Generic;
    using System.Runtime.Serialization;
    using System.ServiceModel;

    [DataContract(Name = "SortData", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Solr")]
    public partial class SortData
    {
        [DataMember]
        public string Field { get; set; }

        [DataMember]
        public bool IsAscending { get; set; }
    }

    [DataContract(Name = "SolrRequest", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Solr")]
    public partial class SolrRequest
    {
        [DataMember]
        public string UniqueId { get; set; }

        [DataMember]
        public string Query { get; set; }

        [DataMember]
        public string Keyword { get; set; }

        /// <summary>
        /// Filter and facet queries are strings in Solr's query syntax, in the forms
        /// SolrFormatter.GetFilterQuery returns, such as title:"x" or price:[10 TO 20].
        /// </summary>
        [DataMember]
        public List<string> FilterQueries { get; set; }

        [DataMember]
        public List<string> UniqueValueFacets { get; set; }

        [DataMember]
        public List<string> FacetQueries { get; set; }

        [DataMember]
        public List<SortData> SortOrder { get; set; }

        [DataMember]
        public List<string> ReturnProperties { get; set; }

        [DataMember]
        public List<string> HighlightFields { get; set; }

        /// <summary>
        /// If left unset, PageSize and StartRow are sent as 0.
        /// </summary>
        [DataMember]
        public int PageSize { get; set; }

        [DataMember]
        public int StartRow { get; set; }
    }

    [DataContract(Name = "SolrResultField", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Solr")]
    [KnownType(typeof(object[]))]
    public partial class SolrResultField
    {
        [DataMember]
        public string Name { get; set; }

        /// <summary>
        /// Value is declared as object, so the serializer writes the runtime type with it. The
        /// KnownType of object[] lets an array of values be read into it, besides the primitive
        /// types the serializer already knows.
        /// </summary>
        [DataMember]
        public object Value { get; set; }
    }

    [DataContract(Name = "SolrResult", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Solr")]
    public partial class SolrResult
    {
        /// <summary>
        /// Fields is a list of name/value pairs, so finding one field means scanning the list by
        /// Name.
        /// </summary>
        [DataMember]
        public List<SolrResultField> Fields { get; set; }
    }

    [DataContract(Name = "SolrFacet", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Solr")]
    public partial class SolrFacet
    {
        /// <summary>
        /// The serializer writes each dictionary in these types as a list of key/value entries.
        /// </summary>
        [DataMember]
        public Dictionary<string, int> Data { get; set; }
    }

    [DataContract(Name = "SolrFacets", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Solr")]
    public partial class SolrFacets
    {
        /// <summary>
        /// An outer dictionary keyed by string, whose entries each hold a SolrFacet with its own
        /// string-to-int map.
        /// </summary>
        [DataMember]
        public Dictionary<string, SolrFacet> Data { get; set; }
    }

    [DataContract(Name = "SolrHighlight", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Solr")]
    public partial class SolrHighlight
    {
        /// <summary>
        /// Two levels again: SolrHighlights maps keys to a SolrHighlight, which maps keys to lists
        /// of strings.
        /// </summary>
        [DataMember]
        public Dictionary<string, List<string>> Data { get; set; }
    }

    [DataContract(Name = "SolrHighlights", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Solr")]
    public partial class SolrHighlights
    {
        [DataMember]
        public Dictionary<string, SolrHighlight> Data { get; set; }
    }

    [DataContract(Name = "SolrSpellCheckResult", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Solr")]
    public partial class SolrSpellCheckResult
    {
        [DataMember]
        public string Query { get; set; }

        [DataMember]
        public List<string> Suggestions { get; set; }
    }

    [DataContract(Name = "SolrSpellCheckResults", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Solr")]
    public partial class SolrSpellCheckResults
    {
        /// <summary>
        /// Each entry pairs a Query string with its own Suggestions list.
        /// </summary>
        [DataMember]
        public List<SolrSpellCheckResult> SpellChecks { get; set; }
    }

    [DataContract(Name = "SolrResponse", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Solr")]
    public partial class SolrResponse
    {
        /// <summary>
        /// Since no member is marked IsRequired, Results, Highlights, Facets and
        /// SpellingSuggestions can each read back as null when the server leaves them out.
        /// </summary>
        [DataMember]
        public List<SolrResult> Results { get; set; }

        [DataMember]
        public SolrHighlights Highlights { get; set; }

        [DataMember]
        public SolrFacets Facets { get; set; }

        [DataMember]
        public SolrSpellCheckResults SpellingSuggestions { get; set; }

        [DataMember]
        public int TotalRecords { get; set; }

        [DataMember]
        public int ElapsedTime { get; set; }
    }

    /// <summary>
    /// ConfigurationName is the contract name that a client endpoint in configuration must give for
    /// this service.
    /// </summary>
    [ServiceContract(ConfigurationName = "SolrQueryService.ISolrQueryService")]
    public interface ISolrQueryService
    {
        /// <summary>
        /// The action names must match the server's contract. An error the server sends as
        /// ExceptionDetail surfaces as FaultException&lt;ExceptionDetail&gt;, with its message and
        /// type in Detail.
        /// </summary>
        [OperationContract(Action = "http://tempuri.org/ISolrQueryService/Search", ReplyAction = "http://tempuri.org/ISolrQueryService/SearchResponse")]
        [FaultContract(typeof(ExceptionDetail), Action = "http://tempuri.org/ISolrQueryService/SearchExceptionDetailFault", Name = "ExceptionDetail", Namespace = "http://schemas.datacontract.org/2004/07/System.ServiceModel")]
        SolrResponse Search(SolrRequest request);
    }

    /// <summary>
    /// Combines the contract with IClientChannel, so a
    /// ChannelFactory&lt;ISolrQueryServiceChannel&gt; returns a proxy that can be both called and
    /// closed or aborted.
    /// </summary>
    public interface ISolrQueryServiceChannel : ISolrQueryService, IClientChannel
    {
    }
}
