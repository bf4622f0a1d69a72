// Service reference to the search server's query service (keyword, FQL and full-text SQL queries),
// completed as the proxy generator writes it, with the operations and members the providers use.
namespace Jallavik.Cms.Search.Proxies.QueryService
{
    using System.Data;
    using System.Runtime.Serialization;
    using System.ServiceModel;

    [DataContract(Name = "PagingInfo", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Query")]
    public partial class PagingInfo
    {
        /// <summary>
        /// Each [DataMember] property is written under its own name, and with no Order set the
        /// serializer sorts members alphabetically. Renaming one changes the XML the server
        /// expects, and the value stops binding.
        /// </summary>
        [DataMember]
        public int StartRow { get; set; }

        [DataMember]
        public int RecordsPerPage { get; set; }
    }

    /// <summary>
    /// When an enum carries [DataContract], only its [EnumMember] members can be sent, and each
    /// travels by name rather than by number. Renaming a member therefore breaks the exchange just
    /// as renaming a property does.
    /// </summary>
    [DataContract(Name = "SortDirection", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Query")]
    public enum SortDirection
    {
        [EnumMember]
        Ascending = 0,

        [EnumMember]
        Descending = 1,
    }

    [DataContract(Name = "SortOrder", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Query")]
    public partial class SortOrder
    {
        [DataMember]
        public string PropertyName { get; set; }

        [DataMember]
        public SortDirection Direction { get; set; }
    }

    [DataContract(Name = "RankContext", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Query")]
    public partial class RankContext
    {
        [DataMember]
        public string ID { get; set; }
    }

    [DataContract(Name = "QueryServiceInfo", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Query")]
    public partial class QueryServiceInfo
    {
        [DataMember]
        public string ApplicationName { get; set; }
    }

    /// <summary>
    /// SimilarType on KeywordQueryRequest takes one of these four names and is sent alongside
    /// SimilarTo.
    /// </summary>
    [DataContract(Name = "SimilarityType", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Query")]
    public enum SimilarityType
    {
        [EnumMember]
        None = 0,

        [EnumMember]
        VectorOnly = 1,

        [EnumMember]
        VectorWithQuery = 2,

        [EnumMember]
        QueryOnly = 3,
    }

    /// <summary>
    /// The long and short spellings (String and Str, Integer and Int) are distinct members, and
    /// each is sent under its own name. EWQueryRefinement and EWFacetBucket both carry one as
    /// ValType.
    /// </summary>
    [DataContract(Name = "EWValueType", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Query")]
    public enum EWValueType
    {
        [EnumMember]
        String = 0,

        [EnumMember]
        Integer = 1,

        [EnumMember]
        Double = 2,

        [EnumMember]
        DateTime = 3,

        [EnumMember]
        Float = 4,

        [EnumMember]
        FILETIME = 5,

        [EnumMember]
        Str = 6,

        [EnumMember]
        Int = 7,

        [EnumMember]
        Dec = 8,

        [EnumMember]
        Timestamp = 9,

        [EnumMember]
        Date = 10,
    }

    [DataContract(Name = "EWQueryRefinement", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Query")]
    public partial class EWQueryRefinement
    {
        [DataMember]
        public string FacetName { get; set; }

        [DataMember]
        public string RefinementID { get; set; }

        [DataMember]
        public EWValueType ValType { get; set; }

        /// <summary>
        /// The interval bounds are strings whatever ValType is, so numbers and dates must be
        /// formatted as text before they are set.
        /// </summary>
        [DataMember]
        public bool IsRange { get; set; }

        [DataMember]
        public string LowerInterval { get; set; }

        [DataMember]
        public string UpperInterval { get; set; }
    }

    [DataContract(Name = "EWFacetBucket", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Query")]
    public partial class EWFacetBucket
    {
        [DataMember]
        public string ID { get; set; }

        [DataMember]
        public EWValueType ValType { get; set; }

        [DataMember]
        public string LowerInterval { get; set; }

        [DataMember]
        public string UpperInterval { get; set; }

        [DataMember]
        public long ItemCount { get; set; }
    }

    [DataContract(Name = "EWFacet", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Query")]
    public partial class EWFacet
    {
        [DataMember]
        public string Name { get; set; }

        /// <summary>
        /// No member is marked IsRequired, so an element the server leaves out reads back as null
        /// or the default value. Check BucketList and the other arrays for null before enumerating
        /// them.
        /// </summary>
        [DataMember]
        public EWFacetBucket[] BucketList { get; set; }
    }

    [DataContract(Name = "KeywordQueryRequest", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Query")]
    public partial class KeywordQueryRequest
    {
        /// <summary>
        /// Sent by KeywordQuery. Unset reference members go as nil elements, and unset bools and
        /// ints go as false and 0.
        /// </summary>
        [DataMember]
        public string QueryText { get; set; }

        [DataMember]
        public PagingInfo PagingInfo { get; set; }

        [DataMember]
        public string[] ReturnProperties { get; set; }

        [DataMember]
        public SortOrder[] SortOrders { get; set; }

        [DataMember]
        public RankContext CustomRankContext { get; set; }

        [DataMember]
        public bool EnableStemming { get; set; }

        [DataMember]
        public bool ImplicitAnd { get; set; }

        [DataMember]
        public int Locale { get; set; }

        [DataMember]
        public QueryServiceInfo Service { get; set; }

        [DataMember]
        public SimilarityType SimilarType { get; set; }

        [DataMember]
        public string SimilarTo { get; set; }

        [DataMember]
        public bool EnableQueryRefinements { get; set; }

        [DataMember]
        public EWQueryRefinement[] QueryRefiners { get; set; }
    }

    [DataContract(Name = "FullTextQueryRequest", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Query")]
    public partial class FullTextQueryRequest
    {
        /// <summary>
        /// Unlike KeywordQueryRequest, this request has no members for return properties, sort
        /// orders, refiners or a service, so none of those can be passed separately here.
        /// </summary>
        [DataMember]
        public string QueryText { get; set; }

        [DataMember]
        public PagingInfo PagingInfo { get; set; }

        [DataMember]
        public bool EnableStemming { get; set; }

        [DataMember]
        public bool ImplicitAnd { get; set; }

        [DataMember]
        public int Locale { get; set; }
    }

    [DataContract(Name = "QueryResponse", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Query")]
    [KnownType(typeof(KeywordQueryResponse))]
    [KnownType(typeof(FullTextQueryResponse))]
    public partial class QueryResponse
    {
        /// <summary>
        /// The KnownType attributes let a value declared as QueryResponse be read as either
        /// subtype. Base members are written before a subtype's own, so Facets follows the five
        /// members here.
        /// </summary>
        [DataMember]
        public int ElapsedTime { get; set; }

        [DataMember]
        public int TotalRows { get; set; }

        /// <summary>
        /// The DataTable travels with its own schema, so its columns are whatever the server built
        /// rather than a fixed set.
        /// </summary>
        [DataMember]
        public DataTable RelevantResults { get; set; }

        [DataMember]
        public string SpellingSuggestion { get; set; }

        [DataMember]
        public string[] Terms { get; set; }
    }

    [DataContract(Name = "KeywordQueryResponse", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Query")]
    public partial class KeywordQueryResponse : QueryResponse
    {
        [DataMember]
        public EWFacet[] Facets { get; set; }
    }

    [DataContract(Name = "FullTextQueryResponse", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Query")]
    public partial class FullTextQueryResponse : QueryResponse
    {
    }

    /// <summary>
    /// ConfigurationName is the contract name that a client endpoint in configuration must give for
    /// QueryServiceClient to find it.
    /// </summary>
    [ServiceContract(ConfigurationName = "QueryService.IQueryService")]
    public interface IQueryService
    {
        /// <summary>
        /// Action and ReplyAction must match the server's contract exactly, or the message reaches
        /// no operation. The FaultContract makes a server error sent as ExceptionDetail surface as
        /// FaultException&lt;ExceptionDetail&gt;, with its message and type in Detail.
        /// </summary>
        [OperationContract(Action = "http://tempuri.org/IQueryService/KeywordQuery", ReplyAction = "http://tempuri.org/IQueryService/KeywordQueryResponse")]
        [FaultContract(typeof(ExceptionDetail), Action = "http://tempuri.org/IQueryService/KeywordQueryExceptionDetailFault", Name = "ExceptionDetail", Namespace = "http://schemas.datacontract.org/2004/07/System.ServiceModel")]
        KeywordQueryResponse KeywordQuery(KeywordQueryRequest request);

        [OperationContract(Action = "http://tempuri.org/IQueryService/FullTextQuery", ReplyAction = "http://tempuri.org/IQueryService/FullTextQueryResponse")]
        [FaultContract(typeof(ExceptionDetail), Action = "http://tempuri.org/IQueryService/FullTextQueryExceptionDetailFault", Name = "ExceptionDetail", Namespace = "http://schemas.datacontract.org/2004/07/System.ServiceModel")]
        FullTextQueryResponse FullTextQuery(FullTextQueryRequest request);
    }

    /// <summary>
    /// Joins the contract with IClientChannel, so a ChannelFactory&lt;IQueryServiceChannel&gt;
    /// returns a proxy that can be called as well as opened, closed or aborted.
    /// </summary>
    public interface IQueryServiceChannel : IQueryService, IClientChannel
    {
    }

    public partial class QueryServiceClient : ClientBase<IQueryService>, IQueryService
    {
        /// <summary>
        /// Takes its binding and address from the client endpoint configured for
        /// QueryService.IQueryService. If there is no such endpoint, or there are several,
        /// construction throws InvalidOperationException.
        /// </summary>
        public QueryServiceClient()
        {
        }

        /// <summary>
        /// After a communication error the channel is faulted and can only be aborted, so a caller
        /// creates a new client rather than calling this one again.
        /// </summary>
        public KeywordQueryResponse KeywordQuery(KeywordQueryRequest request)
        {
            // The channel is created on first use and opened by the call if it is not yet open. A
            // declared fault arrives as FaultException<ExceptionDetail>, transport trouble as
            // CommunicationException, and an expired timeout as TimeoutException.
            return base.Channel.KeywordQuery(request);
        }

        public FullTextQueryResponse FullTextQuery(FullTextQueryRequest request)
        {
            return base.Channel.FullTextQuery(request);
        }
    }
}
