// Service reference to the search server helper's configuration service (content sources),
// completed as the proxy generator writes it, with the operation and members callers use.
namespace Jallavik.Cms.Search.Proxies.ConfigureSearchServerService
{
    using System;
    using System.Runtime.Serialization;
    using System.ServiceModel;

    /// <summary>
    /// Values are fixed explicitly, so reordering the members does not change the number that each
    /// one stands for.
    /// </summary>
    [DataContract(Name = "ContentSourceType", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Configuration")]
    public enum ContentSourceType
    {
        [EnumMember]
        Web = 0,

        [EnumMember]
        SharePoint = 1,

        [EnumMember]
        FileShare = 2,

        [EnumMember]
        Other = 3,
    }

    [DataContract(Name = "Catalog", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Configuration")]
    public partial class Catalog
    {
        /// <summary>
        /// The DataMember properties are what the configuration service fills in; a member it does
        /// not send keeps its default.
        /// </summary>
        [DataMember]
        public string Name { get; set; }

        /// <summary>
        /// A content source can list more than one start address, so this is an array rather than a
        /// single string.
        /// </summary>
        [DataMember]
        public string[] StartAddresses { get; set; }

        [DataMember]
        public ContentSourceType Type { get; set; }
    }

    [DataContract(Name = "SearchServiceApplication", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Configuration")]
    public partial class SearchServiceApplication
    {
        /// <summary>
        /// Describes the search server to be read; a request passes it in whole.
        /// </summary>
        [DataMember]
        public string SearchServerUrl { get; set; }

        [DataMember]
        public Guid ContentServiceApplicationId { get; set; }

        [DataMember]
        public Guid QueryServiceApplicationId { get; set; }
    }

    [DataContract(Name = "GetAllContentSourcesRequest", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Configuration")]
    public partial class GetAllContentSourcesRequest
    {
        /// <summary>
        /// Each request carries its target server in SearchServer, so the proxy keeps no server of
        /// its own between calls.
        /// </summary>
        [DataMember]
        public SearchServiceApplication SearchServer { get; set; }
    }

    [DataContract(Name = "GetAllContentSourcesResponse", Namespace = "http://schemas.datacontract.org/2004/07/Jallavik.SearchServer.Configuration")]
    public partial class GetAllContentSourcesResponse
    {
        /// <summary>
        /// Each content source arrives as a Catalog, which is the contract name the service uses
        /// for it.
        /// </summary>
        [DataMember]
        public Catalog[] ContentSources { get; set; }
    }

    /// <summary>
    /// ConfigurationName is the string that a client endpoint's contract attribute in configuration
    /// must match to be picked up for this interface.
    /// </summary>
    [ServiceContract(ConfigurationName = "ConfigureSearchServerService.IConfigureSearchServer")]
    public interface IConfigureSearchServer
    {
        /// <summary>
        /// WCF matches messages by these Action strings, so they must equal the service's own; a
        /// mismatch makes the call fail.
        /// </summary>
        [OperationContract(Action = "http://tempuri.org/IConfigureSearchServer/GetAllContentSources", ReplyAction = "http://tempuri.org/IConfigureSearchServer/GetAllContentSourcesResponse")]
        GetAllContentSourcesResponse GetAllContentSources(GetAllContentSourcesRequest request);
    }
}
