namespace Jallavik.Cms.Analytics
{
    using System;

    /// <summary>What a page needs to load an analytics provider's tracking code.</summary>
    [Serializable]
    public class BeaconData
    {
        public BeaconData(Type providerType, string userAccount, string trackingCodePath)
        {
            this.ProviderType = providerType;
            this.UserAccount = userAccount;
            this.TrackingCodePath = trackingCodePath;
        }

        /// <summary>The provider class the data is for.</summary>
        public Type ProviderType { get; private set; }

        /// <summary>The site's account at the provider.</summary>
        public string UserAccount { get; private set; }

        /// <summary>The path of the tracking script.</summary>
        public string TrackingCodePath { get; private set; }
    }

    /// <summary>The dates of two versions of an item whose analytics are compared.</summary>
    [Serializable]
    public class VersionCompare
    {
        public VersionCompare() { }

        public VersionCompare(string title, DateTime baseStart, DateTime baseEnd, DateTime compareStart, DateTime compareEnd)
        {
            this.Title = title;
            this.BaseStart = baseStart;
            this.BaseEnd = baseEnd;
            this.CompareStart = compareStart;
            this.CompareEnd = compareEnd;
        }

        public string Title { get; set; }

        /// <summary>When the base version was live: from.</summary>
        public DateTime BaseStart { get; set; }

        /// <summary>When the base version was live: until.</summary>
        public DateTime BaseEnd { get; set; }

        /// <summary>When the compared version was live: from.</summary>
        public DateTime CompareStart { get; set; }

        /// <summary>When the compared version was live: until.</summary>
        public DateTime CompareEnd { get; set; }
    }
}

namespace Jallavik.Cms.Analytics.Provider
{
    using System;
    using System.Data;

    /// <summary>A provider's report as it answered, before it is turned into report items.</summary>
    [Serializable]
    public class AnalyticsRawData
    {
        public string Title { get; set; }

        /// <summary>The provider's answer as it came (such as JSON).</summary>
        public string RawResponse { get; set; }

        /// <summary>The answer as tables.</summary>
        public DataSet ResponseDataSet { get; set; }

        /// <summary>Whether the rows hold sub-rows to drill down into.</summary>
        public bool HasDrillDownData { get; set; }
    }
}

namespace Jallavik.Cms.Analytics.Reporting
{
    using System;
    using System.Collections.Generic;

    /// <summary>The base of analytics report data: the report's items and its summary figure.</summary>
    [Serializable]
    public abstract class ReportBaseData
    {
        protected ReportBaseData()
        {
            this.Items = new List<ReportItem>();
        }

        /// <summary>Every item of the report, in the order they were added.</summary>
        public List<ReportItem> Items { get; set; }

        /// <summary>The report's summary figure (such as a total, a ratio or a percentage).</summary>
        public double Total { get; set; }

        /// <summary>Adds an item to the report.</summary>
        public virtual void Add(ReportItem reportItem)
        {
            this.Items.Add(reportItem);
        }

        /// <summary>Whether the report holds items.</summary>
        public virtual bool HasChildren()
        {
            return this.Items.Count > 0;
        }
    }
}
