using System;
using System.ServiceModel;


namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// One version of a catalog entry with its status, author and dates.
    /// </summary>
    [Serializable]
    public class EntryVersionData : IEntryVersion
    {
        /// <summary>
        /// The version id.
        /// </summary>
        public long VersionId { get; set; }

        /// <summary>
        /// The version status. For example, Checked-in or Approved.
        /// </summary>
        public string Status { get; set; }
        /// <summary>
        /// The date the entry was last changed.
        /// </summary>
        public DateTime Date { get; set; }

        /// <summary>
        /// The CatalogEntryData object (or EntryData).
        /// </summary>
        public EntryData Entry { get; set; }
        /// <summary>
        /// The userId of the user who made the version change.
        /// </summary>
        public long UserId { get; set; }
        /// <summary>
        /// The comment entered for this version.
        /// </summary>
        public string Comment { get; set; }
        /// <summary>
        /// The date the entry goes live.
        /// </summary>
        public DateTime GoLive { get; set; }
        /// <summary>
        /// The date the entry expires.
        /// </summary>
        public DateTime EndDate { get; set; }

        /// <summary>
        /// Constructor for EntryVersionData
        /// </summary>
        public EntryVersionData()
        {
        }

        /// <summary>
        /// Only Entry is set. The other values keep their defaults, for example DateTime.MinValue
        /// for the dates.
        /// </summary>
        public EntryVersionData(EntryData entry)
        {
            Entry = entry;
        }
    }
}
