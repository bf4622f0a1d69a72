/*
 * Maps each metric named by the IMetrics contract to a provider-specific metric identifier, so
 * code written against IMetrics can ask for visits or pageviews and get the string this provider's
 * reports use. Each property is a fixed getter that returns either a string literal or a null
 * string, and Metric's implicit conversion from string turns it into the result. Most metrics have
 * no identifier here and yield the null-string form. IsExist uses reflection over these same
 * properties to say whether a metric name belongs to the runtime type, not whether that metric has
 * an identifier. No fields are held, so every answer comes from constants and the getters may be
 * called in any order.
 */
using System.Reflection;
using Jallavik.Cms.Interfaces.Analytics.Provider;

namespace Jallavik.Cms.Analytics.Providers.SiteCatalyst
{
    /// <summary>
    /// A metric counts as supported only where its getter returns a non-null literal, so adding
    /// support means replacing a (string)null with the provider's identifier. Renaming a property
    /// changes what IsExist accepts, because that method looks properties up by name.
    /// </summary>
    public class OmnitureMetrics : IMetrics
    {
        #region IMetrics Members

        public Metric bounces
        {
            // The cast gives the null the static type string, so it passes through Metric's
            // conversion from string instead of being a bare null of type Metric. What callers
            // receive for an unsupported metric is whatever that conversion makes of a null input.
            get { return (string)null; }
        }

        public Metric entrances
        {
            // The identifier differs from the property name: asking for entrances yields
            // "entries". Callers must pass the returned value to the provider, never the property
            // name.
            get { return "entries"; }
        }

        public Metric exits
        {
            get { return "exits"; }
        }

        public Metric newVisits
        {
            get { return (string)null; }
        }

        public Metric pageviews
        {
            // Differs from the property name only in case ("pageViews" against pageviews), so a
            // case-sensitive consumer cannot use the property name in its place.
            get { return "pageViews"; }
        }

        public Metric timeOnPage
        {
            // Only averageTimeSpentOnPage, further down, carries a time-on-page identifier; this
            // property and timeOnSite yield the null form.
            get { return (string)null; }
        }

        public Metric timeOnSite
        {
            get { return (string)null; }
        }

        public Metric visitors
        {
            // Here and in visits the identifier is spelled exactly like the property.
            get { return "visitors"; }
        }

        public Metric visits
        {
            get { return "visits"; }
        }

        public Metric adCost
        {
            get
            {
                // From adCost through goalValueAll, every getter returns the null string, so none
                // of these metrics resolves to an identifier.
                return (string)null;
            }
        }

        public Metric adClicks
        {
            get
            {
                return (string)null;
            }
        }

        public Metric CPC
        {
            get
            {
                return (string)null;
            }
        }

        public Metric CPM
        {
            get
            {
                return (string)null;
            }
        }

        public Metric CTR
        {
            get
            {
                return (string)null;
            }
        }

        public Metric impressions
        {
            get
            {
                return (string)null;
            }
        }

        public Metric uniquePageviews
        {
            get
            {
                return (string)null;
            }
        }

        public Metric itemQuantity
        {
            get
            {
                return (string)null;
            }
        }

        public Metric itemRevenue
        {
            get
            {
                return (string)null;
            }
        }

        public Metric transactionRevenue
        {
            get
            {
                return (string)null;
            }
        }

        public Metric transactions
        {
            get
            {
                return (string)null;
            }
        }

        public Metric transactionShipping
        {
            get
            {
                return (string)null;
            }
        }

        public Metric transactionTax
        {
            get
            {
                return (string)null;
            }
        }

        public Metric uniquePurchases
        {
            get
            {
                return (string)null;
            }
        }

        public Metric searchDepth
        {
            get
            {
                return (string)null;
            }
        }

        public Metric searchDuration
        {
            get
            {
                return (string)null;
            }
        }

        public Metric searchExits
        {
            get
            {
                return (string)null;
            }
        }

        public Metric searchRefinements
        {
            get
            {
                return (string)null;
            }
        }

        public Metric searchUniques
        {
            get
            {
                return (string)null;
            }
        }

        public Metric searchVisits
        {
            get
            {
                return (string)null;
            }
        }

        public Metric goal1Completions
        {
            get
            {
                return (string)null;
            }
        }

        public Metric goal2Completions
        {
            get
            {
                return (string)null;
            }
        }

        public Metric goal3Completions
        {
            get
            {
                return (string)null;
            }
        }

        public Metric goal4Completions
        {
            get
            {
                return (string)null;
            }
        }

        public Metric goalCompletionsAll
        {
            get
            {
                return (string)null;
            }
        }

        public Metric goal1Starts
        {
            get
            {
                return (string)null;
            }
        }

        public Metric goal2Starts
        {
            get
            {
                return (string)null;
            }
        }

        public Metric goal3Starts
        {
            get
            {
                return (string)null;
            }
        }

        public Metric goal4Starts
        {
            get
            {
                return (string)null;
            }
        }

        public Metric goalStartsAll
        {
            get
            {
                return (string)null;
            }
        }

        public Metric goal1Value
        {
            get
            {
                return (string)null;
            }
        }

        public Metric goal2Value
        {
            get
            {
                return (string)null;
            }
        }

        public Metric goal3Value
        {
            get
            {
                return (string)null;
            }
        }

        public Metric goal4Value
        {
            get
            {
                return (string)null;
            }
        }

        public Metric goalValueAll
        {
            get
            {
                return (string)null;
            }
        }

        public Metric mobileViews
        {
            get
            {
                // From mobileViews through singleAccess, every getter returns a literal spelled
                // exactly like its property name. This run and the few entries near the top are
                // where most of the non-null identifiers sit.
                return "mobileViews";
            }
        }

        public Metric mobileVisits
        {
            get
            {
                return "mobileVisits";
            }
        }

        public Metric videoViews
        {
            get
            {
                return "videoViews";
            }
        }

        public Metric videoVisits
        {
            get
            {
                return "videoVisits";
            }
        }

        public Metric reloads
        {
            get
            {
                return "reloads";
            }
        }

        public Metric averagePageDepth
        {
            get
            {
                return "averagePageDepth";
            }
        }

        public Metric instances
        {
            get
            {
                return "instances";
            }
        }

        public Metric averageTimeSpentOnPage
        {
            get
            {
                // A non-null identifier, unlike averageTimeOnPage at the end of the class. A
                // caller wanting a time-on-page figure from this provider has to ask for this
                // property to get something other than the null form.
                return "averageTimeSpentOnPage";
            }
        }

        public Metric singleAccess
        {
            get
            {
                return "singleAccess";
            }
        }

        public Metric activeVisits
        {
            get
            {
                // From activeVisits to the end, getters return the null string again, except for
                // dailyVisitors.
                return (string)null;
            }
        }

        public Metric kBytes
        {
            get
            {
                return (string)null;
            }
        }

        public Metric clickThrough
        {
            get
            {
                return (string)null;
            }
        }

        public Metric revenue
        {
            get
            {
                return (string)null;
            }
        }

        public Metric monthlyVisitors
        {
            get
            {
                return (string)null;
            }
        }

        public Metric views
        {
            get
            {
                return (string)null;
            }
        }

        public Metric percentOfVisits
        {
            get
            {
                return (string)null;
            }
        }

        public Metric orders
        {
            get
            {
                return (string)null;
            }
        }

        public Metric units
        {
            get
            {
                return (string)null;
            }
        }

        public Metric averageUnitsPerOrder
        {
            get
            {
                return (string)null;
            }
        }

        public Metric percentOfTotalVisits
        {
            get
            {
                return (string)null;
            }
        }

        public Metric averageVisitDuration
        {
            get
            {
                return (string)null;
            }
        }

        public Metric averageVisitPageViews
        {
            get
            {
                return (string)null;
            }
        }

        public Metric hits
        {
            get
            {
                return (string)null;
            }
        }

        public Metric dailyCampaignVisitors
        {
            get
            {
                return (string)null;
            }
        }

        public Metric monthlyCampaignVisitors
        {
            get
            {
                return (string)null;
            }
        }

        public Metric newCampaignVisitors
        {
            get
            {
                return (string)null;
            }
        }

        public Metric averageRevenuePerOrder
        {
            get
            {
                return (string)null;
            }
        }

        public Metric posts
        {
            get
            {
                return (string)null;
            }
        }

        public Metric comments
        {
            get
            {
                return (string)null;
            }
        }

        public Metric visitPageViews
        {
            get
            {
                return (string)null;
            }
        }

        public Metric viewTime
        {
            get
            {
                return (string)null;
            }
        }

        public Metric viewTimeAverage
        {
            get
            {
                return (string)null;
            }
        }

        public Metric averageTimeViewed
        {
            get
            {
                return (string)null;
            }
        }

        public Metric dailyVisitors
        {
            get
            {
                // The words are in reverse order compared with the property: dailyVisitors yields
                // "visitorsDaily". Matching on property names would therefore miss it.
                return "visitorsDaily";
            }
        }

        public Metric productViews
        {
            get
            {
                // After dailyVisitors, the null run resumes and continues through
                // averageTimeOnPage.
                return (string)null;
            }
        }

        public Metric cartAdd
        {
            get
            {
                return (string)null;
            }
        }

        public Metric cartRemove
        {
            get
            {
                return (string)null;
            }
        }

        public Metric emailCampaigns
        {
            get
            {
                return (string)null;
            }
        }

        public Metric checkoutsStarted
        {
            get
            {
                return (string)null;
            }
        }

        public Metric cartCompletions
        {
            get
            {
                return (string)null;
            }
        }

        public Metric percentOfPreviousVisits
        {
            get
            {
                return (string)null;
            }
        }

        public Metric percentOfFirstVisits
        {
            get
            {
                return (string)null;
            }
        }

        public Metric subscriptions
        {
            get
            {
                return (string)null;
            }
        }

        public Metric dailyBuyers
        {
            get
            {
                return (string)null;
            }
        }

        public Metric monthlyBuyers
        {
            get
            {
                return (string)null;
            }
        }

        public Metric clipEvents
        {
            get
            {
                return (string)null;
            }
        }

        public Metric clickThru_Hits
        {
            get
            {
                return (string)null;
            }
        }

        public Metric adClicks_Hits
        {
            get
            {
                return (string)null;
            }
        }

        public Metric adViews_Hits
        {
            get
            {
                return (string)null;
            }
        }

        public Metric events
        {
            get
            {
                return (string)null;
            }
        }

        public Metric articleRequests
        {
            get
            {
                return (string)null;
            }
        }

        public Metric feedReads
        {
            get
            {
                return (string)null;
            }
        }

        public Metric percentNewVisits
        {
            get
            {
                return (string)null;
            }
        }

        /// <summary>
        /// Derived ratios such as pageviewsPerVisit, bounceRate and exitRate have no identifier
        /// here. A caller needing them has to compute them from the supported base metrics, such as
        /// pageviews and visits.
        /// </summary>
        public Metric pageviewsPerVisit
        {
            get
            {
                return (string)null;
            }
        }

        public Metric averageTimeOnSite
        {
            get
            {
                return (string)null;
            }
        }

        public Metric bounceRate
        {
            get
            {
                return (string)null;
            }
        }

        public Metric exitRate
        {
            get
            {
                return (string)null;
            }
        }

        public Metric averageTimeOnPage
        {
            get
            {
                // The last metric also yields the null form, so the null-versus-literal check must
                // be made per property. Position in the class does not tell you which ones are
                // supported.
                return (string)null;
            }
        }

        /// <summary>
        /// Type.GetProperty with only a name searches the public instance and static properties of
        /// the runtime type, matching case-sensitively. A subclass's added public properties
        /// therefore count as well. Worked cases: IsExist("visits") is true; IsExist("Visits") is
        /// false; IsExist("bounces") is true even though its getter yields the null string.
        /// IsExist("IsExist") is false, since that is a method, not a property. A null propName
        /// makes GetProperty throw ArgumentNullException rather than return false.
        /// </summary>
        public bool IsExist(string propName)
        {
            // A missing property gives null here and leads to false. Any found property gives
            // true, whatever its getter would return, so a caller that needs an identifier must
            // still read the property and check its value.
            if (this.GetType().GetProperty(propName) == null)
            {
                return false;
            }

            return true;
        }
        #endregion
    }

}
