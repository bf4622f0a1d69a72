/*
 * Numbers the fields a report can be sorted on, 0 to 14, and gives second names to some of them.
 * An alias shares its target's number, so AvgTimeOnSite and TimeOnSitePerVisit both equal
 * AverageTimeOnSite, 9.
 */
namespace Jallavik.Cms.Analytics.Reporting
{
    public enum AnalyticsSortableField
    {
        Name=0,
        Visits=1,
        PageViews=2,
        UniqueViews=3,
        TimeOnSite=4,
        TimeOnPage=5,  
        Bounces=6,
        Exits=7,
        Entrances=8,
        AverageTimeOnSite=9,
        AverageTimeOnPage=10,
        BounceRate=11,
        ExitRate=12,
        PageViewsPerVisit=13,
        PercentNewVisits=14,

        // The names the analytics providers of part 005 give these fields.
        None = Name,
        /// <summary>
        /// None and NoSortOrder equal Name, 0, so an unset SortField reads as any of the three.
        /// </summary>
        NoSortOrder = Name,
        Pageviews = PageViews,
        UniquePageviews = UniqueViews,
        UniquePageViews = UniqueViews,
        PageviewsUnique = UniqueViews,
        AvgPageviews = PageViewsPerVisit,
        PageviewsPerVisit = PageViewsPerVisit,
        AvgTimeOnSite = AverageTimeOnSite,
        TimeOnSitePerVisit = AverageTimeOnSite,
        AvgTimeOnPage = AverageTimeOnPage,
        TimeOnPagePerVisit = AverageTimeOnPage,
        AvgBounceRate = BounceRate,
        AvgOutboundPages = ExitRate,
        

    }
}
