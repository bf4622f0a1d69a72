/*
 * Holds one page of segment listings: the SegmentItem entries plus the paging counts and the links
 * around them.
 */
using System.Collections;
using System.Collections.Generic;

namespace Jallavik.Cms.ThirdParty.Google.OAuth2
{
    public class SegmentsData
    {
        /// <summary>
        /// Items stays null until assigned, so code must check it before iterating. ItemsPerPage,
        /// StartIndex and TotalResults start at 0 rather than null, and the strings start empty.
        /// </summary>
        public SegmentsData()
        {
            Items = null;
            ItemsPerPage = 0;
            Kind = string.Empty;
            NextLink = string.Empty;
            PreviousLink = string.Empty;
            StartIndex = 0;
            TotalResults = 0;
            Username = string.Empty;
            ETag = string.Empty;
        }
        public IList<SegmentItem> Items { get; set; }
        public long? ItemsPerPage { get; set; }
        public string Kind { get; set; }
        public string NextLink { get; set; }
        public string PreviousLink { get; set; }
        public long? StartIndex { get; set; }
        public long? TotalResults { get; set; }
        public string Username { get; set; }
        public string ETag { get; set; }
    }
}
