// Service reference to the search server's statistics publisher (a JSON web service that records
// which result a visitor chose), completed as the proxy generator writes it, with the operation and
// members callers use.
namespace Jallavik.Cms.Search.Proxies.MSSearchStatsPublisherService
{
    using System;
    using System.Collections.Generic;
    using System.Runtime.Serialization;
    using System.ServiceModel;
    using System.ServiceModel.Web;

    /// <summary>
    /// The Name and Namespace on each contract here set the names in the payload, so a C# type can
    /// be renamed without touching the wire format, but changing these strings breaks agreement
    /// with the service.
    /// </summary>
    [DataContract(Name = "SearchType", Namespace = "http://schemas.datacontract.org/2004/07/MSSearchStatsPublisher")]
    public enum SearchType
    {
        [EnumMember]
        Web = 0,

        [EnumMember]
        Site = 1,
    }

    [DataContract(Name = "ResultItemType", Namespace = "http://schemas.datacontract.org/2004/07/MSSearchStatsPublisher")]
    public enum ResultItemType
    {
        /// <summary>
        /// Tags each SearchResultItem, both the chosen ResultItem and every entry of
        /// UnselectedResultItems.
        /// </summary>
        [EnumMember]
        SearchResult = 0,

        [EnumMember]
        SuggestedResult = 1,
    }

    [DataContract(Name = "CultureInfo", Namespace = "http://schemas.datacontract.org/2004/07/MSSearchStatsPublisher")]
    public partial class CultureInfo
    {
        /// <summary>
        /// This CultureInfo is the service's own contract and not System.Globalization.CultureInfo;
        /// inside this namespace the bare name resolves to this type.
        /// </summary>
        [DataMember]
        public int LanguageId { get; set; }

        [DataMember]
        public string Culture { get; set; }
    }

    [DataContract(Name = "SearchQueryInfo", Namespace = "http://schemas.datacontract.org/2004/07/MSSearchStatsPublisher")]
    public partial class SearchQueryInfo
    {
        [DataMember]
        public string QueryId { get; set; }

        [DataMember]
        public string QueryText { get; set; }

        [DataMember]
        public string ExactPhrase { get; set; }

        [DataMember]
        public string WithAllWords { get; set; }

        [DataMember]
        public string WithAnyWord { get; set; }

        [DataMember]
        public string WithoutWords { get; set; }

        /// <summary>
        /// Offsets and sizes are long, as are the page and hit counts below, so int values from a
        /// caller widen into them without a cast.
        /// </summary>
        [DataMember]
        public long RequestedResultOffset { get; set; }

        [DataMember]
        public long RequestedResultSetSize { get; set; }

        /// <summary>
        /// The property has the same name as its enum type; C# still resolves SearchType.Web here
        /// to the enum member.
        /// </summary>
        [DataMember]
        public SearchType SearchType { get; set; }

        [DataMember]
        public string SessionId { get; set; }
    }

    [DataContract(Name = "PageInfo", Namespace = "http://schemas.datacontract.org/2004/07/MSSearchStatsPublisher")]
    public partial class PageInfo
    {
        [DataMember]
        public long CurrentPageIndex { get; set; }

        [DataMember]
        public long PageSize { get; set; }

        [DataMember]
        public long NumberOfPages { get; set; }

        [DataMember]
        public long PageStartOffset { get; set; }
    }

    [DataContract(Name = "SearchResultInfo", Namespace = "http://schemas.datacontract.org/2004/07/MSSearchStatsPublisher")]
    public partial class SearchResultInfo
    {
        [DataMember]
        public long SuggestedResultCount { get; set; }

        [DataMember]
        public long TotalHits { get; set; }

        /// <summary>
        /// Paging figures are nested in their own contract and are not flat fields of the result
        /// info.
        /// </summary>
        [DataMember]
        public PageInfo ResultsPageInfo { get; set; }
    }

    [DataContract(Name = "SearchResultItem", Namespace = "http://schemas.datacontract.org/2004/07/MSSearchStatsPublisher")]
    public partial class SearchResultItem
    {
        [DataMember]
        public string Id { get; set; }

        [DataMember]
        public string SiteId { get; set; }

        [DataMember]
        public string Title { get; set; }

        [DataMember]
        public string Url { get; set; }

        [DataMember]
        public string RelativeUrl { get; set; }

        [DataMember]
        public long Rank { get; set; }

        /// <summary>
        /// Each result item carries its own culture, apart from the CultureInfo of the statistics
        /// as a whole.
        /// </summary>
        [DataMember]
        public CultureInfo CultureInfo { get; set; }

        [DataMember]
        public ResultItemType ResultItemType { get; set; }
    }

    [DataContract(Name = "SearchUserInfo", Namespace = "http://schemas.datacontract.org/2004/07/MSSearchStatsPublisher")]
    public partial class SearchUserInfo
    {
        [DataMember]
        public long Id { get; set; }

        [DataMember]
        public string UserName { get; set; }
    }

    [DataContract(Name = "ContentSource", Namespace = "http://schemas.datacontract.org/2004/07/MSSearchStatsPublisher")]
    public partial class ContentSource
    {
        [DataMember]
        public string Name { get; set; }
    }

    [DataContract(Name = "SearchStatistics", Namespace = "http://schemas.datacontract.org/2004/07/MSSearchStatsPublisher")]
    public partial class SearchStatistics
    {
        /// <summary>
        /// Groups the query, the result figures, the chosen item, the other items, the user and the
        /// content source into one message, which Publish sends as a single argument.
        /// </summary>
        [DataMember]
        public CultureInfo CultureInfo { get; set; }

        [DataMember]
        public SearchQueryInfo QueryInfo { get; set; }

        [DataMember]
        public SearchResultInfo ResultInfo { get; set; }

        [DataMember]
        public SearchResultItem ResultItem { get; set; }

        /// <summary>
        /// Uses the same item contract as ResultItem, so each entry carries its own rank, culture
        /// and item type.
        /// </summary>
        [DataMember]
        public List<SearchResultItem> UnselectedResultItems { get; set; }

        [DataMember]
        public SearchUserInfo UserWhoSelected { get; set; }

        [DataMember]
        public ContentSource ContentSourceData { get; set; }

        /// <summary>
        /// The DateTime's Kind goes into the serialized value (UTC, local with an offset, or
        /// unspecified), so setting it from DateTime.UtcNow or DateTime.Now changes what the
        /// service receives.
        /// </summary>
        [DataMember]
        public DateTime TimeOfSelection { get; set; }

        [DataMember]
        public string SelectionSourceUrl { get; set; }
    }

    [DataContract(Name = "PublishStatus", Namespace = "http://schemas.datacontract.org/2004/07/MSSearchStatsPublisher")]
    public partial class PublishStatus
    {
        /// <summary>
        /// Status and Code are returned by the service as they are; nothing here interprets them.
        /// </summary>
        [DataMember]
        public string Status { get; set; }

        [DataMember]
        public int Code { get; set; }
    }

    /// <summary>
    /// The client endpoint in configuration must name this string as its contract for a proxy built
    /// from configuration to find it.
    /// </summary>
    [ServiceContract(ConfigurationName = "MSSearchStatsPublisherService.ISearchStatsPublisher")]
    public interface ISearchStatsPublisher
    {
        /// <summary>
        /// Sent as an HTTP POST to the endpoint address followed by Publish; with the default bare
        /// body style, the SearchStatistics object is the whole request body and is not wrapped.
        /// </summary>
        [OperationContract]
        [WebInvoke(Method = "POST", UriTemplate = "Publish")]
        PublishStatus Publish(SearchStatistics statistics);
    }
}
