/*
 * Plain property bags for one page of report results. GoogleData holds the paging fields, column
 * headers, string rows and totals, and links to a ProfileInfoData and a QueryData; each
 * ColumnHeadersData describes one column. None of these types has behaviour: constructors only set
 * defaults, and whatever fills them decides every value.
 */
using System.Collections;
using System.Collections.Generic;

namespace Jallavik.Cms.ThirdParty.Google.OAuth2
{
    public class GoogleData
    {
        /// <summary>
        /// Strings start empty and counts start at 0 rather than null, so TotalResults.HasValue is
        /// already true on a new instance. The collections and nested objects stay null, so callers
        /// must check ColumnHeaders, Rows, ProfileInfo, Query and TotalsForAllResults before using
        /// them.
        /// </summary>
        public GoogleData()
        {
            ColumnHeaders = null;
            ContainsSampledData = false;
            Id = string.Empty;
            ItemsPerPage = 0;
            Kind = string.Empty;
            NextLink = string.Empty;
            PreviousLink = string.Empty;
            ProfileInfo = null;
            Query = null;
            Rows = null;
            SelfLink = string.Empty;
            TotalResults = 0;
            TotalsForAllResults = null;
            ETag = string.Empty;
        }

        public IList<ColumnHeadersData> ColumnHeaders { get; set; }
        public bool? ContainsSampledData { get; set; }
        public string Id { get; set; }
        public long? ItemsPerPage { get; set; }
        public string Kind { get; set; }
        public string NextLink { get; set; }
        public string PreviousLink { get; set; }
        public ProfileInfoData ProfileInfo { get; set; }
        public QueryData Query { get; set; }
        /// <summary>
        /// Each inner list is one row of cells, all kept as strings whatever the column's DataType
        /// says. Nothing here ties a cell's position to ColumnHeaders, so any pairing is kept by
        /// the code that fills both.
        /// </summary>
        public IList<IList<string>> Rows { get; set; }
        public string SelfLink { get; set; }
        public long? TotalResults { get; set; }
        /// <summary>
        /// A list of pairs rather than a dictionary, so it keeps insertion order and allows a
        /// repeated key; a lookup must scan it.
        /// </summary>
        public IList<KeyValuePair<string, string>> TotalsForAllResults { get; set; }
        public string ETag { get; set; }
    }

    public class ProfileInfoData
    {
        public ProfileInfoData()
        {
            AccountId = string.Empty;
            InternalWebPropertyId = string.Empty;
            ProfileId = string.Empty;
            ProfileName = string.Empty;
            TableId = string.Empty;
            WebPropertyId = string.Empty;
        }

        public string AccountId { get; set; }
        public string InternalWebPropertyId { get; set; }
        public string ProfileId { get; set; }
        public string ProfileName { get; set; }
        public string TableId { get; set; }
        public string WebPropertyId { get; set; }
    }

    public class ColumnHeadersData
    {
        public ColumnHeadersData()
        {
            ColumnType = string.Empty;
            DataType = string.Empty;
            Name = string.Empty;
        }

        public string ColumnType { get; set; }
        public string DataType { get; set; }
        public string Name { get; set; }
    }

    public class QueryData
    {
        public QueryData()
        {
            Dimensions = string.Empty;
            EndDate = string.Empty;
            Filters = string.Empty;
            Ids = string.Empty;
            // Metrics and Sort are lists left null, while the other strings start empty; the dates
            // stay as text here, unlike the DateTime fields on Request.
            Metrics = null;
            MaxResults = 0;
            Segment = string.Empty;
            Sort = null;
            StartDate = string.Empty;
            StartIndex = 0;
        }

        public string Dimensions { get; set; }
        public string EndDate { get; set; }
        public string Filters { get; set; }
        public string Ids { get; set; }
        public long? MaxResults { get; set; }
        public IList<string> Metrics { get; set; }
        public string Segment { get; set; }
        public IList<string> Sort { get; set; }
        public string StartDate { get; set; }
        public long? StartIndex { get; set; }
    }
}
