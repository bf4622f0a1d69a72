/*
 * Maps the generic metric names declared by IMetrics onto the metric names used on the WebTrends
 * side, so callers can ask for a metric by its provider-neutral name. Each property returns a
 * string that is implicitly converted to Metric. Unsupported metrics return a null string rather
 * than a name. IsExist lets callers check, by property name and through reflection, whether a
 * metric name is declared on this class before reading it.
 */
using System.Reflection;
using Jallavik.Cms.Interfaces.Analytics.Provider;

namespace Jallavik.Cms.Analytics.Providers.WebTrends
{
    /// <summary>
    /// WebTrends implementation of <see cref="Interfaces.Analytics.Provider.IMetrics"/>
    /// </summary>
    public class WebTrendsMetrics : IMetrics
    {
        /// <summary>
        /// The cast to string sends the null through Metric's conversion from string, the same path
        /// as the named metrics; a null name here means the metric has no WebTrends counterpart.
        /// </summary>
        public Metric bounces { get { return (string)null; } }
        public Metric entrances { get { return (string)null; } }
        public Metric exits { get { return (string)null; } }
        public Metric newVisits { get { return (string)null; } }
        /// <summary>
        /// Supported metrics return the WebTrends metric name, which often differs in case or
        /// wording from the property name, so callers must use the returned value and not the
        /// property name when matching report data.
        /// </summary>
        public Metric pageviews { get { return "PageViews"; } }
        public Metric timeOnPage { get { return (string)null; } }
        /// <summary>
        /// timeOnSite and averageVisitDuration map to two different names, "VisitDurationMinutes"
        /// and "AverageVisitDurationMinutes", so the two properties do not read the same value.
        /// </summary>
        public Metric timeOnSite { get { return "VisitDurationMinutes"; } }
        public Metric visitors { get { return "Visitors"; } }
        public Metric visits { get { return "Visits"; } }
        public Metric adCost { get { return (string)null; } }
        public Metric adClicks { get { return (string)null; } }
        public Metric CPC { get { return (string)null; } }
        public Metric CPM { get { return (string)null; } }
        public Metric CTR { get { return (string)null; } }
        public Metric impressions { get { return (string)null; } }
        public Metric uniquePageviews { get { return (string)null; } }
        public Metric itemQuantity { get { return (string)null; } }
        public Metric itemRevenue { get { return (string)null; } }
        public Metric transactionRevenue { get { return (string)null; } }
        public Metric transactions { get { return (string)null; } }
        public Metric transactionShipping { get { return (string)null; } }
        public Metric transactionTax { get { return (string)null; } }
        public Metric uniquePurchases { get { return (string)null; } }
        public Metric searchDepth { get { return (string)null; } }
        public Metric searchDuration { get { return (string)null; } }
        public Metric searchExits { get { return (string)null; } }
        public Metric searchRefinements { get { return (string)null; } }
        public Metric searchUniques { get { return (string)null; } }
        public Metric searchVisits { get { return (string)null; } }
        public Metric goal1Completions { get { return (string)null; } }
        public Metric goal2Completions { get { return (string)null; } }
        public Metric goal3Completions { get { return (string)null; } }
        public Metric goal4Completions { get { return (string)null; } }
        public Metric goalCompletionsAll { get { return (string)null; } }
        public Metric goal1Starts { get { return (string)null; } }
        public Metric goal2Starts { get { return (string)null; } }
        public Metric goal3Starts { get { return (string)null; } }
        public Metric goal4Starts { get { return (string)null; } }
        public Metric goalStartsAll { get { return (string)null; } }
        public Metric goal1Value { get { return (string)null; } }
        public Metric goal2Value { get { return (string)null; } }
        public Metric goal3Value { get { return (string)null; } }
        public Metric goal4Value { get { return (string)null; } }
        public Metric goalValueAll { get { return (string)null; } }
        public Metric percentNewVisits { get { return (string)null; } }
        public Metric pageviewsPerVisit { get { return (string)null; } }
        public Metric averageTimeOnSite { get { return (string)null; } }
        public Metric bounceRate { get { return (string)null; } }
        public Metric exitRate { get { return (string)null; } }
        public Metric averageTimeOnPage { get { return (string)null; } }
        public Metric mobileViews { get { return (string)null; } }
        public Metric mobileVisits { get { return (string)null; } }
        public Metric videoViews { get { return (string)null; } }
        public Metric videoVisits { get { return (string)null; } }
        public Metric reloads { get { return (string)null; } }
        public Metric averagePageDepth { get { return (string)null; } }
        public Metric instances { get { return (string)null; } }
        public Metric averageTimeSpentOnPage { get { return (string)null; } }
        public Metric singleAccess { get { return (string)null; } }
        /// <summary>
        /// From here on, every property returns a non-null name.
        /// </summary>
        public Metric activeVisits { get { return "ActiveVisits"; } }
        public Metric kBytes { get { return "Kbytes"; } }
        public Metric clickThrough { get { return "Clickthroughs"; } }
        public Metric revenue { get { return "Revenue"; } }
        public Metric monthlyVisitors { get { return "MonthlyVisitors"; } }
        public Metric views { get { return "Views"; } }
        /// <summary>
        /// The returned name drops the "percent" wording, so "ofVisits" must be used as is when
        /// looking up this metric, not rebuilt from the property name.
        /// </summary>
        public Metric percentOfVisits { get { return "ofVisits"; } }
        public Metric orders { get { return "Orders"; } }
        public Metric units { get { return "Units"; } }
        public Metric averageUnitsPerOrder { get { return "AverageUnitsperOrder"; } }
        /// <summary>
        /// "ofAllVisits" is a different name from the "ofVisits" returned by percentOfVisits, so
        /// the two properties stay distinct even though their names are alike.
        /// </summary>
        public Metric percentOfTotalVisits { get { return "ofAllVisits"; } }
        public Metric averageVisitDuration { get { return "AverageVisitDurationMinutes"; } }
        public Metric averageVisitPageViews { get { return "AverageVisitPageViews"; } }
        public Metric hits { get { return "Hits"; } }
        public Metric dailyCampaignVisitors { get { return "DailyCampaignVisitors"; } }
        public Metric monthlyCampaignVisitors { get { return "MonthlyCampaignVisitors"; } }
        public Metric newCampaignVisitors { get { return "NewCampaignVisitors"; } }
        public Metric averageRevenuePerOrder { get { return "AverageRevenueperOrder"; } }
        public Metric posts { get { return "Posts"; } }
        public Metric comments { get { return "Comments"; } }
        public Metric visitPageViews { get { return "VisitPageViews"; } }
        public Metric viewTime { get { return "ViewTime"; } }
        public Metric viewTimeAverage { get { return "ViewTimeAverage"; } }
        public Metric averageTimeViewed { get { return "AverageTimeViewed"; } }
        public Metric dailyVisitors { get { return "DailyVisitors"; } }
        public Metric productViews { get { return "ProductViews"; } }
        public Metric cartAdd { get { return "CartAdd"; } }
        public Metric cartRemove { get { return "CartRemove"; } }
        public Metric emailCampaigns { get { return "EmailCampaigns"; } }
        public Metric checkoutsStarted { get { return "CheckoutsStarted"; } }
        public Metric cartCompletions { get { return "CartCompletions"; } }
        public Metric percentOfPreviousVisits { get { return "ofPreviousStep"; } }
        /// <summary>
        /// The property name and the returned name share no wording, so the returned value must be
        /// used to find this metric, not the property name.
        /// </summary>
        public Metric percentOfFirstVisits { get { return "ScenarioConversionRate"; } }
        public Metric subscriptions { get { return "Subscriptions"; } }
        public Metric dailyBuyers { get { return "DailyBuyers"; } }
        public Metric monthlyBuyers { get { return "MonthlyBuyers"; } }
        public Metric clipEvents { get { return "ClipEvents"; } }
        /// <summary>
        /// Despite the "_Hits" suffix, this returns a rate name, "ClickthroughRate", not a hit
        /// count; the next two "_Hits" properties return counts of onsite ad clickthroughs and
        /// impressions.
        /// </summary>
        public Metric clickThru_Hits { get { return "ClickthroughRate"; } }
        public Metric adClicks_Hits { get { return "OnsiteAdClickthroughs"; } }
        public Metric adViews_Hits { get { return "OnsiteAdImpressions"; } }
        public Metric events { get { return "Events"; } } 
        public Metric articleRequests { get { return "ArticleRequests"; } }
        public Metric feedReads { get { return "FeedReads"; } }

        /// <summary>
        /// Test if a metric is in the dimensional report DTO;
        /// </summary>
        /// <param name="propName">property name</param>
        /// <returns>true when this class has, false otherwise</returns>
        public bool IsExist(string propName)
        {
            // GetProperty looks up a public property by exact, case-sensitive name on the runtime
            // type, so "PageViews" is not found while "pageviews" is; a null propName makes
            // GetProperty throw ArgumentNullException instead of returning false.
            if (this.GetType().GetProperty(propName) == null)
            {
                // No property with that name exists, so the metric is unknown to this class.
                return false;
            }
            else
            {
                // True only means the property is declared; it does not mean the metric is
                // supported, since a property such as bounces exists but returns a null name.
                return true;
            }
        }
    }
}
