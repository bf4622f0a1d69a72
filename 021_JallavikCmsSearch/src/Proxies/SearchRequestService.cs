// Service reference to the search server helper's request service (crawl requests, state, document
// promotion), completed as the proxy generator writes it, with the operations and members callers use.
namespace Jallavik.Cms.Search.Proxies.SearchRequestService
{
    using System.Collections.Generic;
    using System.Runtime.Serialization;
    using System.ServiceModel;

    [DataContract(Name = "ServerState", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Helper")]
    public partial class ServerState
    {
        /// <summary>
        /// This is the only member read from the server's state. Elements of the reply that have no
        /// matching member here are skipped when it is read.
        /// </summary>
        [DataMember]
        public string ContentSourceName { get; set; }
    }

    [DataContract(Name = "SearchRequest", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Helper")]
    [KnownType(typeof(GetStateRequest))]
    [KnownType(typeof(StartIncrementalCrawlRequest))]
    [KnownType(typeof(StartFullCrawlRequest))]
    [KnownType(typeof(AddDocumentPromotionRequest))]
    public partial class SearchRequest
    {
        /// <summary>
        /// Every request subtype inherits DatabaseServer and DatabaseName and writes them before
        /// its own members. The KnownType list names all four subtypes, so a value typed as
        /// SearchRequest may hold any of them.
        /// </summary>
        [DataMember]
        public string DatabaseServer { get; set; }

        [DataMember]
        public string DatabaseName { get; set; }
    }

    [DataContract(Name = "GetStateRequest", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Helper")]
    public partial class GetStateRequest : SearchRequest
    {
    }

    [DataContract(Name = "GetStateResponse", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Helper")]
    public partial class GetStateResponse
    {
        [DataMember]
        public ServerState State { get; set; }
    }

    [DataContract(Name = "StartIncrementalCrawlRequest", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Helper")]
    public partial class StartIncrementalCrawlRequest : SearchRequest
    {
        /// <summary>
        /// Only the incremental crawl request has this flag; if left unset it is sent as false.
        /// </summary>
        [DataMember]
        public bool Delayed { get; set; }
    }

    [DataContract(Name = "StartFullCrawlRequest", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Helper")]
    public partial class StartFullCrawlRequest : SearchRequest
    {
    }

    [DataContract(Name = "PromotedContent", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Helper")]
    public partial class PromotedContent
    {
        [DataMember]
        public string Id { get; set; }

        [DataMember]
        public string Url { get; set; }
    }

    [DataContract(Name = "Promotion", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Helper")]
    public partial class Promotion
    {
        [DataMember]
        public string Id { get; set; }

        [DataMember]
        public string Name { get; set; }

        [DataMember]
        public int Boost { get; set; }

        /// <summary>
        /// A list the server leaves out reads back as null, not as an empty list; the same holds
        /// for the other List members in this file.
        /// </summary>
        [DataMember]
        public List<PromotedContent> PromotedContent { get; set; }
    }

    [DataContract(Name = "KeywordProfile", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Helper")]
    public partial class KeywordProfile
    {
        [DataMember]
        public string Term { get; set; }

        [DataMember]
        public List<Promotion> Promotions { get; set; }
    }

    [DataContract(Name = "UserProfile", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Helper")]
    public partial class UserProfile
    {
        [DataMember]
        public string Id { get; set; }

        [DataMember]
        public string Name { get; set; }
    }

    [DataContract(Name = "SearchProfile", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Helper")]
    public partial class SearchProfile
    {
        [DataMember]
        public string Id { get; set; }

        [DataMember]
        public string Name { get; set; }

        /// <summary>
        /// Promotions appear both directly on the profile and under each KeywordProfile, and each
        /// promotion holds its promoted documents by Id and Url.
        /// </summary>
        [DataMember]
        public List<UserProfile> UserProfiles { get; set; }

        [DataMember]
        public List<KeywordProfile> KeywordProfiles { get; set; }

        [DataMember]
        public List<Promotion> Promotions { get; set; }
    }

    [DataContract(Name = "AddDocumentPromotionRequest", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Helper")]
    public partial class AddDocumentPromotionRequest : SearchRequest
    {
        /// <summary>
        /// The whole profile, with every nested list, is sent in this one request.
        /// </summary>
        [DataMember]
        public SearchProfile Profile { get; set; }
    }

    /// <summary>
    /// ConfigurationName is the contract name that a client endpoint in configuration must give to
    /// serve this contract.
    /// </summary>
    [ServiceContract(ConfigurationName = "SearchRequestService.ISearchRequestService")]
    public interface ISearchRequestService
    {
        /// <summary>
        /// No operation here declares a FaultContract, so a server error reaches the caller as a
        /// FaultException with no typed detail.
        /// </summary>
        [OperationContract(Action = "http://tempuri.org/ISearchRequestService/GetState", ReplyAction = "http://tempuri.org/ISearchRequestService/GetStateResponse")]
        GetStateResponse GetState(GetStateRequest request);

        /// <summary>
        /// Returns void but is not one-way, so the caller waits for the empty reply and sees any
        /// failure. The same holds for the two operations below.
        /// </summary>
        [OperationContract(Action = "http://tempuri.org/ISearchRequestService/StartIncrementalCrawl", ReplyAction = "http://tempuri.org/ISearchRequestService/StartIncrementalCrawlResponse")]
        void StartIncrementalCrawl(StartIncrementalCrawlRequest request);

        [OperationContract(Action = "http://tempuri.org/ISearchRequestService/StartFullCrawl", ReplyAction = "http://tempuri.org/ISearchRequestService/StartFullCrawlResponse")]
        void StartFullCrawl(StartFullCrawlRequest request);

        [OperationContract(Action = "http://tempuri.org/ISearchRequestService/AddDocumentPromotion", ReplyAction = "http://tempuri.org/ISearchRequestService/AddDocumentPromotionResponse")]
        void AddDocumentPromotion(AddDocumentPromotionRequest request);
    }
}
