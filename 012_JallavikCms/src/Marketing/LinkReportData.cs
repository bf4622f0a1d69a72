namespace Jallavik.Cms.Marketing
{
    using System;

    /// <summary>
    /// Data stucture holding report values
    /// </summary>
    [Serializable]
	public class LinkReportData : SummaryReportData
	{
        /// <summary>
        /// Gets or sets the unique clicks
        /// </summary>
        public int UniqueClicks { get; set; }
	}
}
