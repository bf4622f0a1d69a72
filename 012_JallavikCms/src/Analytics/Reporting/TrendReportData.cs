namespace Jallavik.Cms.Analytics.Reporting
{
    using Newtonsoft.Json;
    using System;
    using System.Collections.Generic;

    /// <summary>
    /// Defines the format of trend report data returned by an analytics provider.
    /// </summary>
    public class TrendReportData
    {
        /// <summary>
        /// Constructs a report trend data object
        /// </summary>
        public TrendReportData()
        {
            // Dates and Main start as empty lists, so a new report holds no points until they are
            // filled.
            this.Dates = new List<DateTime>();
            this.Main = new List<DataPoint>();
        }

        /// <summary>
        /// Gets or sets the type of report.
        /// </summary>
        public virtual ReportType ReportName
        {
            get;
            set;
        }

        /// <summary>
        /// Gets the report dates.
        /// </summary>
        public virtual List<DateTime> Dates
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets the report values.
        /// </summary>
        [Obsolete("IA deprecated. Please use Main IMetric data")]
        public virtual List<double> Values
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets or sets the data points of the main metric; unlike Dates this list can be replaced.
        /// </summary>
        public virtual List<DataPoint> Main
        {
            get;
            set;
        }
    }
}
