using System;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// class for filtering crawl results
    /// </summary>
    [Serializable]
    public class CrawlFilter
    {
        /// <summary>
        /// Property to determine if html content is crawled
        /// </summary>
        public bool IncludeHtmlContent { get; set; }

        /// <summary>
        /// Property to determine if documents are crawled
        /// </summary>
        public bool IncludeDocuments { get; set; }

        /// <summary>
        /// Property to determine if forums are crawled
        /// (Enterprise CMS service pack only)
        /// </summary>
        public bool IncludeForums { get; set; }

        /// <summary>
        /// Property to determine if products are crawled
        /// (Enterprise CMS service pack only)
        /// </summary>
        public bool IncludeProducts { get; set; }

        /// <summary>
        /// Property to determine if community members are crawled
        /// (Jallavik Community server only)
        /// </summary>
        public bool IncludeCommunityMembers { get; set; }

        /// <summary>
        /// Property to determine if community content pages are crawled
        /// (Jallavik Community server only)
        /// </summary>
        public bool IncludeCommunityContent { get; set; }
    }
}
