namespace Jallavik.Cms.Analytics.Reporting
{
	using System;
	using System.Collections.Generic;
	using Jallavik.Cms.Analytics;
	using Jallavik.Cms.Analytics.Provider;
	using Jallavik.Cms.Analytics.Providers;
	using Jallavik.Cms.Common;

	/// <summary>
	/// Represents an analytics item.
	/// </summary>
	[Serializable]
	public class AnalyticsReportItem : ReportItem
	{
		#region Fields

		/// <summary>
		/// Null means no override has been set. The getter then computes the value from TimeOnPage,
		/// PageViews and Exits.
		/// </summary>
		private double? _AverageTimeOnPage;

		#endregion Fields

		#region Constructors

		/// <summary>
		/// Leaves every count at zero and Date at its default value. Add files such an item under
		/// that year.
		/// </summary>
		public AnalyticsReportItem() : base()
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="AnalyticsReportItem" /> class.
		/// </summary>
		/// <param name="name">The name.</param>
		/// <param name="visits">The visits.</param>
		/// <param name="pageViews">The page views.</param>
		/// <param name="uniqueViews">The unique views.</param>
		/// <param name="timeOnSite">The time on site.</param>
		/// <param name="timeOnPage">The time on page.</param>
		/// <param name="bounces">The bounces.</param>
		/// <param name="exits">The exits.</param>
		/// <param name="entrances">The entrances.</param>
		/// <param name="newVisits">The newVisits.</param>
		public AnalyticsReportItem(string name, int visits, int pageViews, int uniqueViews, double timeOnSite, double timeOnPage, int bounces, int exits, int entrances, int newVisits)
		{
			// Date is not set here, so it stays at its default value. Adding this item to
			// AnalyticsReportData files it under the default date's year.
			this.Visits = visits;
			this.Name = name;
			this.PageViews = pageViews;
			this.UniqueViews = uniqueViews;
			this.TimeOnSite = timeOnSite;
			this.TimeOnPage = timeOnPage;
			this.Bounces = bounces;
			this.Exits = exits;
			this.Entrances = entrances;
			this.NewVisits = newVisits;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="AnalyticsReportItem" /> class.
		/// </summary>
		/// <param name="name">The name.</param>
		/// <param name="visits">The visits.</param>
		/// <param name="pageViews">The page views.</param>
		/// <param name="uniqueViews">The unique views.</param>
		/// <param name="timeOnSite">The time on site.</param>
		/// <param name="timeOnPage">The time on page.</param>
		/// <param name="bounces">The bounces.</param>
		/// <param name="exits">The exits.</param>
		/// <param name="entrances">The entrances.</param>
		/// <param name="newVisits">The new visits.</param>
		/// <param name="date">The date.</param>
		public AnalyticsReportItem(string name, int visits, int pageViews, int uniqueViews, double timeOnSite, double timeOnPage, int bounces, int exits, int entrances, int newVisits, DateTime date)
		{
			this.Visits = visits;
			this.Name = name;
			this.PageViews = pageViews;
			this.UniqueViews = uniqueViews;
			this.TimeOnSite = timeOnSite;
			this.TimeOnPage = timeOnPage;
			this.Bounces = bounces;
			this.Exits = exits;
			this.Entrances = entrances;
			this.NewVisits = newVisits;
			this.Date = date;
		}

		#endregion Constructors

		#region Totals

		/// <summary>
		/// Gets or sets the visits.
		/// </summary>
		/// <value>The visits.</value>
		public int Visits { get; set; }

		/// <summary>
		/// Gets or sets the page views.
		/// </summary>
		/// <value>The page views.</value>
		public int PageViews { get; set; }

		/// <summary>
		/// Gets or sets the unique views.
		/// </summary>
		/// <value>The unique views.</value>
		public int UniqueViews { get; set; }

		/// <summary>
		/// Gets or sets the time on site.
		/// </summary>
		/// <value>The time on site.</value>
		public double TimeOnSite { get; set; }

		/// <summary>
		/// Gets or sets the time on page.
		/// </summary>
		/// <value>The time on page.</value>
		public double TimeOnPage { get; set; }

		/// <summary>
		/// Gets or sets the bounces.
		/// </summary>
		/// <value>The bounces.</value>
		public int Bounces { get; set; }

		/// <summary>
		/// Gets or sets the exits.
		/// </summary>
		/// <value>The exits.</value>
		public int Exits { get; set; }

		/// <summary>
		/// Gets or sets the entrances.
		/// </summary>
		/// <value>The entrances.</value>
		public int Entrances { get; set; }

		/// <summary>
		/// Gets or sets the new visits.
		/// </summary>
		/// <value>The new visits.</value>
		public int NewVisits { get; set; }

		/// <summary>
		/// Gets or sets the mobile views.
		/// </summary>
		/// <value>The mobile views.</value>
		public int MobileViews { get; set; }

		/// <summary>
		/// Gets or sets the reloads.
		/// </summary>
		/// <value>The reloads.</value>
		public int Reloads { get; set; }

		/// <summary>
		/// Gets or sets the visitors.
		/// </summary>
		/// <value>The visitors.</value>
		public int Visitors { get; set; }

		/// <summary>
		/// Gets or sets the K bytes.
		/// </summary>
		/// <value>The K bytes.</value>
		public int KBytes { get; set; }

		/// <summary>
		/// Gets or sets the click through.
		/// </summary>
		/// <value>The click through.</value>
		public int ClickThrough { get; set; }

		/// <summary>
		/// Gets or sets the revenue.
		/// </summary>
		/// <value>The revenue.</value>
		public double Revenue { get; set; }

		/// <summary>
		/// Gets or sets the daily visitors.
		/// </summary>
		/// <value>The daily visitors.</value>
		public int DailyVisitors { get; set; }

		/// <summary>
		/// Gets or sets the monthly visitors.
		/// </summary>
		/// <value>The monthly visitors.</value>
		public int MonthlyVisitors { get; set; }

		/// <summary>
		/// Gets or sets the new visitors.
		/// </summary>
		/// <value>The new visitors.</value>
		public int NewVisitors { get; set; }

		/// <summary>
		/// Gets or sets the percent of visits.
		/// </summary>
		/// <value>The percent of visits.</value>
		public double PercentOfVisits { get; set; }

		/// <summary>
		/// Gets or sets the units.
		/// </summary>
		/// <value>The units.</value>
		public int Units { get; set; }

		/// <summary>
		/// Gets or sets the instances.
		/// </summary>
		/// <value>The instances.</value>
		public double Instances { get; set; }

		/// <summary>
		/// Gets or sets the percentof previous step.
		/// </summary>
		/// <value>The percentof previous step.</value>
		public double PercentofPreviousStep { get; set; }

		/// <summary>
		/// Gets or sets the conversion rate.
		/// </summary>
		/// <value>The conversion rate.</value>
		public double ConversionRate { get; set; }

		/// <summary>
		/// Gets or sets the subscriptions.
		/// </summary>
		/// <value>The subscriptions.</value>
		public int Subscriptions { get; set; }

		/// <summary>
		/// Gets or sets the article request.
		/// </summary>
		/// <value>The article request.</value>
		public int ArticleRequest { get; set; }

		/// <summary>
		/// Gets or sets the feed read.
		/// </summary>
		/// <value>The feed read.</value>
		public int FeedRead { get; set; }

		/// <summary>
		/// Gets or sets the events.
		/// </summary>
		/// <value>The events.</value>
		public int Events { get; set; }

		/// <summary>
		/// Gets or sets the post.
		/// </summary>
		/// <value>The post.</value>
		public int Post { get; set; }

		/// <summary>
		/// Gets or sets the comments.
		/// </summary>
		/// <value>The comments.</value>
		public int Comments { get; set; }

		/// <summary>
		/// Gets or sets the average revenue.
		/// </summary>
		/// <value>The average revenue.</value>
		public int AverageRevenue { get; set; }

		/// <summary>
		/// Gets or sets the average unit per cycle.
		/// </summary>
		/// <value>The average unit per cycle.</value>
		public int AverageUnitPerCycle { get; set; }

		/// <summary>
		/// Gets or sets the daily buyer.
		/// </summary>
		/// <value>The daily buyer.</value>
		public int DailyBuyer { get; set; }

		/// <summary>
		/// Gets or sets the monthly buyer.
		/// </summary>
		/// <value>The monthly buyer.</value>
		public int MonthlyBuyer { get; set; }

		/// <summary>
		/// Gets or sets the order.
		/// </summary>
		/// <value>The order.</value>
		public int Order { get; set; }

		/// <summary>
		/// Gets or sets the cart add.
		/// </summary>
		/// <value>The cart add.</value>
		public int CartAdd { get; set; }

		/// <summary>
		/// Gets or sets the cart remove.
		/// </summary>
		/// <value>The cart remove.</value>
		public int CartRemove { get; set; }

		/// <summary>
		/// Gets or sets the email campaigns.
		/// </summary>
		/// <value>The email campaigns.</value>
		public int EmailCampaigns { get; set; }

		/// <summary>
		/// Gets or sets the checkouts started.
		/// </summary>
		/// <value>The checkouts started.</value>
		public int CheckoutsStarted { get; set; }

		/// <summary>
		/// Gets or sets the cart completions.
		/// </summary>
		/// <value>The cart completions.</value>
		public int CartCompletions { get; set; }

		/// <summary>
		/// Gets or sets the product views.
		/// </summary>
		/// <value>The product views.</value>
		public int ProductViews { get; set; }

		/// <summary>
		/// Gets or sets the clickthrough rate.
		/// </summary>
		/// <value>The clickthrough rate.</value>
		public int ClickthroughRate { get; set; }

		/// <summary>
		/// Gets or sets the onsite ad clickthroughs.
		/// </summary>
		/// <value>The onsite ad clickthroughs.</value>
		public int OnsiteAdClickthroughs { get; set; }

		/// <summary>
		/// Gets or sets the onsite ad impressions.
		/// </summary>
		/// <value>The onsite ad impressions.</value>
		public int OnsiteAdImpressions { get; set; }

		/// <summary>
		/// Gets or sets the average page views.
		/// </summary>
		/// <value>The average page views.</value>
		public double AveragePageViews { get; set; }

		#endregion Totals

		#region Read Only

		/// <summary>
		/// Gets the average time on site.
		/// </summary>
		/// <value>The average time on site.</value>
		public double AverageTimeOnSite
		{
			get
			{
				// For example, TimeOnSite of 300 over 2 visits gives 150 seconds.
				return EkFunctions.GetRatio(this.TimeOnSite, this.Visits);
			}
		}

		/// <summary>
		/// Gets the average time span on site.
		/// </summary>
		/// <value>The average time span on site.</value>
		public TimeSpan AverageTimeSpanOnSite
		{
			get
			{
				return TimeSpan.FromSeconds(Math.Round(this.AverageTimeOnSite));
			}
		}

		/// <summary>
		/// Gets the average time on page.
		/// </summary>
		/// <value>The average time on page.</value>
		public double AverageTimeOnPage
		{
			get
			{
				// A value stored through the setter takes precedence over the computed ratio. Once
				// set, it no longer follows changes to TimeOnPage, PageViews or Exits. For
				// example, 120 seconds with 5 views and 1 exit gives 30.
				return this._AverageTimeOnPage ?? EkFunctions.GetRatio(this.TimeOnPage, this.PageViews - this.Exits);
			}

			set
			{
				this._AverageTimeOnPage = value;
			}
		}

		/// <summary>
		/// Gets the average time span on page.
		/// </summary>
		/// <value>The average time span on page.</value>
		public TimeSpan AverageTimeSpanOnPage
		{
			get
			{
				// Uses the overridden value when one is set, rounded to whole seconds.
				return TimeSpan.FromSeconds(Math.Round(this.AverageTimeOnPage));
			}
		}

		/// <summary>
		/// Gets the bounce rate.
		/// </summary>
		/// <value>The bounce rate.</value>
		public float BounceRate
		{
			get
			{
				// Measured against entrances, not visits, the same as the report totals.
				return EkFunctions.GetPercent(this.Bounces, this.Entrances);
			}
		}

		/// <summary>
		/// Gets the exit rate.
		/// </summary>
		/// <value>The exit rate.</value>
		public float ExitRate
		{
			get
			{
				return EkFunctions.GetPercent(this.Exits, this.PageViews);
			}
		}

		/// <summary>
		/// Gets the pages per visit.
		/// </summary>
		/// <value>The pages per visit.</value>
		public double PagesPerVisit
		{
			get
			{
				return EkFunctions.GetRatio(this.PageViews, this.Visits);
			}
		}

		/// <summary>
		/// Gets the percent new visits.
		/// </summary>
		/// <value>The percent new visits.</value>
		public float PercentNewVisits
		{
			get
			{
				return EkFunctions.GetPercent(this.NewVisits, this.Visits);
			}
		}

		#endregion Read Only

		#region IComparer

		/// <summary>
		/// Comparers the visits.
		/// </summary>
		/// <param name="c1">The C1.</param>
		/// <param name="c2">The C2.</param>
		/// <returns>Integer.</returns>
		public static int CompareVisits(AnalyticsReportItem c1, AnalyticsReportItem c2)
		{
			// Ascending order. Pass these to List.Sort as Comparison delegates, and swap the
			// arguments for a descending sort.
			return c1.Visits.CompareTo(c2.Visits);
		}

		/// <summary>
		/// Comparers the page views.
		/// </summary>
		/// <param name="c1">The C1.</param>
		/// <param name="c2">The C2.</param>
		/// <returns>Integer.</returns>
		public static int ComparePageViews(AnalyticsReportItem c1, AnalyticsReportItem c2)
		{
			return c1.PageViews.CompareTo(c2.PageViews);
		}

		/// <summary>
		/// Comparers the unique views.
		/// </summary>
		/// <param name="c1">The C1.</param>
		/// <param name="c2">The C2.</param>
		/// <returns>Integer.</returns>
		public static int CompareUniqueViews(AnalyticsReportItem c1, AnalyticsReportItem c2)
		{
			return c1.UniqueViews.CompareTo(c2.UniqueViews);
		}

		/// <summary>
		/// Comparers the time on site.
		/// </summary>
		/// <param name="c1">The C1.</param>
		/// <param name="c2">The C2.</param>
		/// <returns>Integer.</returns>
		public static int CompareTimeOnSite(AnalyticsReportItem c1, AnalyticsReportItem c2)
		{
			return c1.TimeOnSite.CompareTo(c2.TimeOnSite);
		}

		/// <summary>
		/// Comparers the average time on site.
		/// </summary>
		/// <param name="c1">The C1.</param>
		/// <param name="c2">The C2.</param>
		/// <returns>Integer.</returns>
		public static int CompareAverageTimeOnSite(AnalyticsReportItem c1, AnalyticsReportItem c2)
		{
			return c1.AverageTimeOnSite.CompareTo(c2.AverageTimeOnSite);
		}

		/// <summary>
		/// Comparers the time on page.
		/// </summary>
		/// <param name="c1">The C1.</param>
		/// <param name="c2">The C2.</param>
		/// <returns>Integer.</returns>
		public static int CompareTimeOnPage(AnalyticsReportItem c1, AnalyticsReportItem c2)
		{
			return c1.TimeOnPage.CompareTo(c2.TimeOnPage);
		}

		/// <summary>
		/// Comparers the average time on page.
		/// </summary>
		/// <param name="c1">The C1.</param>
		/// <param name="c2">The C2.</param>
		/// <returns>Integer.</returns>
		public static int CompareAverageTimeOnPage(AnalyticsReportItem c1, AnalyticsReportItem c2)
		{
			// Compares the effective value, so an override stored through the setter is used
			// instead of the computed ratio.
			return c1.AverageTimeOnPage.CompareTo(c2.AverageTimeOnPage);
		}

		/// <summary>
		/// Comparers the bounces.
		/// </summary>
		/// <param name="c1">The C1.</param>
		/// <param name="c2">The C2.</param>
		/// <returns>Integer.</returns>
		public static int CompareBounces(AnalyticsReportItem c1, AnalyticsReportItem c2)
		{
			return c1.Bounces.CompareTo(c2.Bounces);
		}

		/// <summary>
		/// Comparers the exits.
		/// </summary>
		/// <param name="c1">The C1.</param>
		/// <param name="c2">The C2.</param>
		/// <returns>Integer.</returns>
		public static int CompareExits(AnalyticsReportItem c1, AnalyticsReportItem c2)
		{
			return c1.Exits.CompareTo(c2.Exits);
		}

		/// <summary>
		/// Comparers the entrances.
		/// </summary>
		/// <param name="c1">The C1.</param>
		/// <param name="c2">The C2.</param>
		/// <returns>Integer.</returns>
		public static int CompareEntrances(AnalyticsReportItem c1, AnalyticsReportItem c2)
		{
			return c1.Entrances.CompareTo(c2.Entrances);
		}

		/// <summary>
		/// Comparers the bounce rate.
		/// </summary>
		/// <param name="c1">The C1.</param>
		/// <param name="c2">The C2.</param>
		/// <returns>Integer.</returns>
		public static int CompareBounceRate(AnalyticsReportItem c1, AnalyticsReportItem c2)
		{
			// Float comparison on computed percentages, so two items with equal rates sort in no
			// particular order relative to each other.
			return c1.BounceRate.CompareTo(c2.BounceRate);
		}

		/// <summary>
		/// Comparers the exit rate.
		/// </summary>
		/// <param name="c1">The C1.</param>
		/// <param name="c2">The C2.</param>
		/// <returns>Integer.</returns>
		public static int CompareExitRate(AnalyticsReportItem c1, AnalyticsReportItem c2)
		{
			return c1.ExitRate.CompareTo(c2.ExitRate);
		}

		/// <summary>
		/// Comparers the pages per visit.
		/// </summary>
		/// <param name="c1">The C1.</param>
		/// <param name="c2">The C2.</param>
		/// <returns>Integer.</returns>
		public static int ComparePagesPerVisit(AnalyticsReportItem c1, AnalyticsReportItem c2)
		{
			return c1.PagesPerVisit.CompareTo(c2.PagesPerVisit);
		}

		/// <summary>
		/// Comparers the percent new visits.
		/// </summary>
		/// <param name="c1">The C1.</param>
		/// <param name="c2">The C2.</param>
		/// <returns>Integer.</returns>
		public static int ComparePercentNewVisits(AnalyticsReportItem c1, AnalyticsReportItem c2)
		{
			return c1.PercentNewVisits.CompareTo(c2.PercentNewVisits);
		}

		/// <summary>
		/// Comparers the name.
		/// </summary>
		/// <param name="c1">The C1.</param>
		/// <param name="c2">The C2.</param>
		/// <returns>Integer.</returns>
		public static int CompareName(AnalyticsReportItem c1, AnalyticsReportItem c2)
		{
			// Uses culture-sensitive string comparison. Throws if c1's Name is null.
			return c1.Name.CompareTo(c2.Name);
		}

		#endregion IComparer
	}
}
