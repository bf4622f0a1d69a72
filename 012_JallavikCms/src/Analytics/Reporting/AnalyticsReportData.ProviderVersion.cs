namespace Jallavik.Cms.Analytics.Reporting
{
    using System.Collections.Generic;

    /// <summary>
    /// Defines the format of report data returned by an analytics provider.
    /// </summary>
    public class AnalyticsReportData
    {
        /// <summary>
        /// Values starts as an empty list and has a private setter, so callers always add to this
        /// list and never replace it.
        /// </summary>
        public AnalyticsReportData()
        {
            this.Values = new List<double>();
        }

        /// <summary>
        /// Gets or sets the type of report.
        /// </summary>
        public virtual string ReportType
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the report's name.
        /// </summary>
        public virtual string Name
        {
            get;
            set;
        }

        /// <summary>
        /// Gets a description of the report.
        /// </summary>
        public virtual string Description
        {
            get;
            set;
        }

        /// <summary>
        /// The unique ID value assigned by the provider
        /// </summary>
        public virtual int ID { get; set; }

        /// <summary>
        /// The longer description of this data, if available
        /// </summary>
        public virtual string LongDescription { get; set; }

        /// <summary>
        /// The SiteCatalyst ID of this data, if available
        /// </summary>
        public virtual string SiteCatalystId { get; set; }

        /// <summary>
        /// Gets the report values.
        /// </summary>
        public virtual List<double> Values
        {
            get;
            private set;
        }
    }
}
