/*
 * Translates the CMS's provider-neutral metric names into the metric strings used by this Google
 * provider, by implementing IMetrics with one read-only property per metric. Each getter returns a
 * string literal that is implicitly converted to Metric. A caller asks for a neutral name such as
 * visits and receives the provider's own name, here "sessions". Metrics with no provider
 * counterpart return a Metric converted from a null string instead of throwing. The class holds no
 * state, so its properties can be read in any order. IsExist uses reflection to report whether a
 * name is declared as a property at all, not whether it maps to a non-null value.
 */
namespace Jallavik.Cms.Analytics.Providers.Google
{
    /// <summary>
    /// Google definitions for http://code.google.com/apis/analytics/docs/gdata/gdataReferenceDimensionsMetrics.html
    /// Naming convention follows Jallavik values, not Google. 
    /// </summary>
    public class GoogleMetrics : Jallavik.Cms.Interfaces.Analytics.Provider.IMetrics
    {

        #region IMetrics Members

        /// <summary>
        /// Where the neutral and provider names match, the literal is still the provider's name and
        /// only happens to equal the property name, so renaming the property must not change the
        /// string.
        /// </summary>
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric bounces { get { return "bounces"; } }
        
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric entrances { get { return "entrances"; } }


        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric exits { get { return "exits"; } }
        /// <summary>
        /// First of several renames: the neutral name newVisits is answered with "newUsers", so
        /// code that sends the property name instead of its value would send a different string.
        /// </summary>
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric newVisits { get { return "newUsers"; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric pageviews { get { return "pageviews"; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric timeOnPage { get { return "timeOnPage"; } }
        /// <summary>
        /// timeOnSite maps to "sessionDuration", not to a string with "time" or "site" in it.
        /// </summary>
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric timeOnSite { get { return "sessionDuration"; } }
        /// <summary>
        /// visitors maps to "users" and visits on the next line maps to "sessions". The neutral
        /// visit and visitor terms therefore differ from the provider strings here, and again for
        /// searchVisits and for the rates further down.
        /// </summary>
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric visitors { get { return "users"; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric visits { get { return "sessions"; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric adCost { get { return "adCost"; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric adClicks { get { return "adClicks"; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric CPC { get { return "CPC"; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric CPM { get { return "CPM"; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric CTR { get { return "CTR"; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric impressions { get { return "impressions"; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric uniquePageviews { get { return "uniquePageviews"; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric itemQuantity { get { return "itemQuantity"; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric itemRevenue { get { return "itemRevenue"; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric transactionRevenue { get { return "transactionRevenue"; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric transactions { get { return "transactions"; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric transactionShipping { get { return "transactionShipping"; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric transactionTax { get { return "transactionTax"; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric uniquePurchases { get { return "uniquePurchases"; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric searchDepth { get { return "searchDepth"; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric searchDuration { get { return "searchDuration"; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric searchExits { get { return "searchExits"; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric searchRefinements { get { return "searchRefinements"; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric searchUniques { get { return "searchUniques"; } }
        /// <summary>
        /// searchVisits follows the same visit-to-session rename as visits, becoming
        /// "searchSessions".
        /// </summary>
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric searchVisits { get { return "searchSessions"; } }
        /// <summary>
        /// Only goals 1 to 4 have named properties, plus the All totals for completions, starts and
        /// value. A fifth goal has no property here, so IsExist("goal5Completions") returns false.
        /// </summary>
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric goal1Completions { get { return "goal1Completions"; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric goal2Completions { get { return "goal2Completions"; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric goal3Completions { get { return "goal3Completions"; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric goal4Completions { get { return "goal4Completions"; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric goalCompletionsAll { get { return "goalCompletionsAll"; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric goal1Starts { get { return "goal1Starts"; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric goal2Starts { get { return "goal2Starts"; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric goal3Starts { get { return "goal3Starts"; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric goal4Starts { get { return "goal4Starts"; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric goalStartsAll { get { return "goalStartsAll"; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric goal1Value { get { return "goal1Value"; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric goal2Value { get { return "goal2Value"; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric goal3Value { get { return "goal3Value"; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric goal4Value { get { return "goal4Value"; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric goalValueAll { get { return "goalValueAll"; } }
        /// <summary>
        /// From here through feedReads, every getter returns null cast to string. The cast sends
        /// the null through the same implicit string-to-Metric conversion as the literals above, so
        /// the caller receives whatever that conversion yields for null. IsExist still returns true
        /// for these names, so a caller has to inspect the returned value to tell them apart from
        /// mapped metrics.
        /// </summary>
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric mobileViews { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric mobileVisits { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric videoViews { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric videoVisits { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric reloads { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric averagePageDepth { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric instances { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric averageTimeSpentOnPage { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric singleAccess { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric activeVisits { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric kBytes { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric clickThrough { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric revenue { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric monthlyVisitors { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric views { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric percentOfVisits { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric orders { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric units { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric averageUnitsPerOrder { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric percentOfTotalVisits { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric averageVisitDuration { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric averageVisitPageViews { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric hits { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric dailyCampaignVisitors { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric monthlyCampaignVisitors { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric newCampaignVisitors { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric averageRevenuePerOrder { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric posts { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric comments { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric visitPageViews { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric viewTime { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric viewTimeAverage { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric averageTimeViewed { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric dailyVisitors { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric productViews { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric cartAdd { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric cartRemove { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric emailCampaigns { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric checkoutsStarted { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric cartCompletions { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric percentOfPreviousVisits { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric percentOfFirstVisits { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric subscriptions { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric dailyBuyers { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric monthlyBuyers { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric clipEvents { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric clickThru_Hits { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric adClicks_Hits { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric adViews_Hits { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric events { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric articleRequests { get { return (string)null; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric feedReads { get { return (string)null; } }
        /// <summary>
        /// The ratio and average metrics resume real mappings. percentNewVisits becomes
        /// "percentNewSessions" and pageviewsPerVisit becomes "pageviewsPerSession", following the
        /// same visit-to-session rename.
        /// </summary>
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric percentNewVisits { get { return "percentNewSessions"; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric pageviewsPerVisit { get { return "pageviewsPerSession" ; } }
        /// <summary>
        /// averageTimeOnSite is both renamed and shortened, to "avgSessionDuration". The similarly
        /// named averageVisitDuration above returns null, so choosing between the two decides
        /// whether a real metric comes back.
        /// </summary>
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric averageTimeOnSite { get { return "avgSessionDuration"; } }
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric bounceRate { get { return "bounceRate"; } }
        /// <summary>
        /// exitRate and bounceRate keep the same string as the property name, while their base
        /// counts exits and bounces are mapped separately above.
        /// </summary>
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric exitRate { get { return "exitRate" ; } }
        /// <summary>
        /// averageTimeOnPage maps to "avgTimeOnPage", whereas the near-identical
        /// averageTimeSpentOnPage above returns null. Picking the wrong neutral name yields the
        /// null-based value rather than this mapping.
        /// </summary>
        public Jallavik.Cms.Interfaces.Analytics.Provider.Metric averageTimeOnPage { get { return "avgTimeOnPage"; } }
        
        /// <summary>
        /// Looks up a public property with exactly this name on the runtime type, using the default
        /// search over public instance and static members, which is case-sensitive. For example,
        /// "CPC" is found but "cpc" is not. A null propName makes GetProperty throw
        /// ArgumentNullException rather than return false. IsExist is a method, not a property, so
        /// IsExist("IsExist") returns false.
        /// </summary>
        public bool IsExist(string propName)
        {
            // Because the lookup uses GetType() rather than the declared class, properties added
            // by a subclass are found as well.
            if (this.GetType().GetProperty(propName) == null)
                return false;

            // This is reached for any declared property, including those whose getter returns
            // null. True therefore means the name belongs to the property set, not that the
            // provider has a metric for it.
            return true;
        }
        #endregion
    }
}
