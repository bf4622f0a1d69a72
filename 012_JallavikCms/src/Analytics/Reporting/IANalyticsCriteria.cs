namespace Jallavik.Cms.Analytics.Reporting
{
    /// <summary>
    /// Defines the criteria for a report definition
    /// </summary>
    public interface IAnalyticsCriteria
    {
        /// <summary>
        /// Get or sets the path to the content for report data.
        /// </summary>
        string ContentPath
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets a number indicating the top number of metrics from the report.
        /// </summary>
        int Top
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the field the report rows are sorted by.
        /// </summary>
        AnalyticsSortableField SortField
        {
            get;
            set;
        }
    }
}
