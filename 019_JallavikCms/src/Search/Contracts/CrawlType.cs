namespace Jallavik.Cms.Search.Contracts
{
    using System.Runtime.Serialization;

    /// <summary>
    /// What a crawl request covers; sent with the crawl requests to the search service.
    /// </summary>
    [DataContract]
    public enum CrawlType
    {
        [EnumMember]
        Content,

        [EnumMember]
        ContentData,

        [EnumMember]
        Metadata,

        [EnumMember]
        Tags,

        [EnumMember]
        User,

        [EnumMember]
        CommunityGroups,

        [EnumMember]
        CommunityMembers
    }
}
