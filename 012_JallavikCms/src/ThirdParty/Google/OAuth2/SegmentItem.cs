/*
 * Holds one segment entry entirely as text, with even the Created and Updated times stored as
 * strings.
 */
using Jallavik.Cms.Common;

namespace Jallavik.Cms.ThirdParty.Google.OAuth2
{
    public class SegmentItem
    {
        /// <summary>
        /// All eight properties start as empty strings, so a new item has no null members.
        /// </summary>
        public SegmentItem()
        {
            Created = string.Empty;
            Definition = string.Empty;
            Id = string.Empty;
            Kind = string.Empty;
            Name = string.Empty;
            SegmentId = string.Empty;
            SelfLink = string.Empty;
            Updated = string.Empty;
        }
        public string Created { get; set; }
        public string Definition { get; set; }
        public string Id { get; set; }
        public string Kind { get; set; }
        public string Name { get; set; }
        public string SegmentId { get; set; }
        public string SelfLink { get; set; }
        public string Updated { get; set; }
    }
}
