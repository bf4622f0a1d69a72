/*
 * Serializable settings for a search server and content source, exchanged through data contract
 * serialization.
 */
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common
{
    [DataContract]
    public class SearchSettings
    {
        /// <summary>
        /// IsRequired members must be present in incoming data or deserialization fails, while
        /// UniqueId and SiteId may be absent and keep their defaults.
        /// </summary>
        [DataMember(IsRequired = true)]
        public string SearchServerDomain { get; set; }

        [DataMember(IsRequired = true)]
        public string SearchServerUsername { get; set; }

        [DataMember(IsRequired = true)]
        public string SearchServerPassword { get; set; }

        [DataMember(IsRequired = true)]
        public string SearchServer { get; set; }

        [DataMember(IsRequired = true)]
        public string ContentSourceName { get; set; }

        [DataMember(IsRequired = true)]
        public long Interval { get; set; }

        [DataMember]
        public string UniqueId { get; set; }

        [DataMember]
        public int SiteId { get; set; }

        [DataMember(IsRequired = true)]
        public string SearchServerAdminService { get; set; }
    }
}
