/*
 * Declares a fixed set of analytics measures, each a get-only Metric property, plus one method
 * that takes a name as a string. An implementer must supply every property, and callers read only
 * the ones a report needs.
 */
namespace Jallavik.Cms.Interfaces.Analytics.Provider {

    /// <summary>
    /// All members except IsExist are get-only, so this interface gives callers no way to assign a
    /// metric.
    /// </summary>
    public interface IMetrics {
		Metric bounces { get; }
		Metric entrances { get; }
		Metric exits { get; }
		Metric newVisits { get; }
		Metric pageviews { get; }
		Metric timeOnPage { get; }
		Metric timeOnSite { get; }
		Metric visitors { get; }
		Metric visits { get; }
		Metric adCost { get; }
		Metric adClicks { get; }
		Metric CPC { get; }
		Metric CPM { get; }
		Metric CTR { get; }
		Metric impressions { get; }
		Metric uniquePageviews { get; }
		Metric itemQuantity { get; }
		Metric itemRevenue { get; }
		Metric transactionRevenue { get; }
		Metric transactions { get; }
		Metric transactionShipping { get; }
		Metric transactionTax { get; }
		Metric uniquePurchases { get; }
		Metric searchDepth { get; }
		Metric searchDuration { get; }
		Metric searchExits { get; }
		Metric searchRefinements { get; }
		Metric searchUniques { get; }
		Metric searchVisits { get; }
		/// <summary>
		/// Goals one to four each have completions, starts and value properties, and each of those
		/// three groups ends with an All member beside the numbered ones.
		/// </summary>
		Metric goal1Completions { get; }
		Metric goal2Completions { get; }
		Metric goal3Completions { get; }
		Metric goal4Completions { get; }
		Metric goalCompletionsAll { get; }
		Metric goal1Starts { get; }
		Metric goal2Starts { get; }
		Metric goal3Starts { get; }
		Metric goal4Starts { get; }
		Metric goalStartsAll { get; }
		Metric goal1Value { get; }
		Metric goal2Value { get; }
		Metric goal3Value { get; }
		Metric goal4Value { get; }
		Metric goalValueAll { get; }
		Metric mobileViews { get; }
		Metric mobileVisits { get; }
		Metric videoViews { get; }
		Metric videoVisits { get; }
		Metric reloads { get; }
		Metric averagePageDepth { get; }
		Metric instances { get; }
		Metric averageTimeSpentOnPage { get; }
		Metric singleAccess { get; }
		Metric activeVisits { get; }
		Metric kBytes { get; }
		Metric clickThrough { get; }
		Metric revenue { get; }
		Metric monthlyVisitors { get; }
		Metric views { get; }
		Metric percentOfVisits { get; }
		Metric orders { get; }
		Metric units { get; }
		Metric averageUnitsPerOrder { get; }
		Metric percentOfTotalVisits { get; }
		Metric averageVisitDuration { get; }
		Metric averageVisitPageViews { get; }
		Metric hits { get; }
		Metric dailyCampaignVisitors { get; }
		Metric monthlyCampaignVisitors { get; }
		Metric newCampaignVisitors { get; }
		Metric averageRevenuePerOrder { get; }
		Metric posts { get; }
		Metric comments { get; }
		Metric visitPageViews { get; }
		Metric viewTime { get; }
		Metric viewTimeAverage { get; }
		Metric averageTimeViewed { get; }
		Metric dailyVisitors { get; }
		Metric productViews { get; }
		Metric cartAdd { get; }
		Metric cartRemove { get; }
		Metric emailCampaigns { get; }
		Metric checkoutsStarted { get; }
		Metric cartCompletions { get; }
		Metric percentOfPreviousVisits { get; }
		Metric percentOfFirstVisits { get; }
		Metric subscriptions { get; }
		Metric dailyBuyers { get; }
		Metric monthlyBuyers { get; }
		Metric clipEvents { get; }
		/// <summary>
		/// The _Hits members are separate properties from clickThrough and adClicks, so an
		/// implementation must supply each of them on its own.
		/// </summary>
		Metric clickThru_Hits { get; }
		Metric adClicks_Hits { get; }
		Metric adViews_Hits { get; }
		Metric events { get; }
		Metric articleRequests { get; }
		Metric feedReads { get; }
		Metric percentNewVisits { get; }
		Metric pageviewsPerVisit { get; }
		Metric averageTimeOnSite { get; }
		Metric bounceRate { get; }
		Metric exitRate { get; }
		/// <summary>
		/// averageTimeOnPage and averageTimeSpentOnPage are distinct members, and each must be
		/// implemented separately.
		/// </summary>
		Metric averageTimeOnPage { get; }
        /// <summary>
        /// The signature does not tie the string argument to the property names above, so each
        /// implementation decides how it matches them, including case.
        /// </summary>
        bool IsExist(string propName);
    }
}
