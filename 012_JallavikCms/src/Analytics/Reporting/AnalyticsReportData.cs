namespace Jallavik.Cms.Analytics.Reporting
{
	using System;
	using System.Collections.Generic;

	using Jallavik.Cms.Analytics.Provider;
	using Jallavik.Cms.Analytics.Providers;
	using Jallavik.Cms.Common;

	/// <summary>
	/// Analytics report data
	/// </summary>
	[Serializable]
	public class AnalyticsReportData : ReportBaseData
	{
		/// <summary>
		/// Starts as an empty segment rather than null, though the setter can still store null.
		/// </summary>
		private SegmentData _segment = new SegmentData();

		/// <summary>
		/// Add recreates this list when it is null, but other readers such as HasChildren do not.
		/// </summary>
		private List<AnalyticsReportItem> reportitems = new List<AnalyticsReportItem>();

		/// <summary>
		/// Gets or sets the raw data used to build the report.
		/// </summary>
		/// <value>The report data set.</value>
		public AnalyticsRawData ReportDataSet { get; set; }

		/// <summary>
		/// Gets or sets the Segment data for filtering.
		/// </summary>
		/// <value>The report Segment.</value>
		public SegmentData Segment
		{
			get { return this._segment; }
			set { this._segment = value; }
		}

		/// <summary>
		/// Gets or sets the total results.
		/// </summary>
		/// <value>The total results.</value>
		public int TotalResults { get; set; }

		#region Totals

		/// <summary>
		/// Gets or sets the total visits.
		/// </summary>
		/// <value>The total visits.</value>
		public int TotalVisits { get; set; }

		/// <summary>
		/// Gets or sets the total page views.
		/// </summary>
		/// <value>The total page views.</value>
		public int TotalPageViews { get; set; }

		/// <summary>
		/// Gets or sets the total unique views.
		/// </summary>
		/// <value>The total unique views.</value>
		public int TotalUniqueViews { get; set; }

		/// <summary>
		/// Gets or sets the total time on site.
		/// </summary>
		/// <value>The total time on site.</value>
		public double TotalTimeOnSite { get; set; }

		/// <summary>
		/// Gets or sets the total time on page.
		/// </summary>
		/// <value>The total time on page.</value>
		public double TotalTimeOnPage { get; set; }

		/// <summary>
		/// Gets or sets the total bounces.
		/// </summary>
		/// <value>The total bounces.</value>
		public int TotalBounces { get; set; }

		/// <summary>
		/// Gets or sets the total exits.
		/// </summary>
		/// <value>The total exits.</value>
		public int TotalExits { get; set; }

		/// <summary>
		/// Gets or sets the total entrances.
		/// </summary>
		/// <value>The total entrances.</value>
		public int TotalEntrances { get; set; }

		/// <summary>
		/// Gets or sets the total new visits.
		/// </summary>
		/// <value>The total new visits.</value>
		public int TotalNewVisits { get; set; }

		/// <summary>
		/// Gets the total average time on site.
		/// </summary>
		/// <value>The total average time on site.</value>
		public double TotalAverageTimeOnSite
		{
			get
			{
				// Time on site is averaged over visits, not page views. For example, 600 seconds
				// over 4 visits gives 150.
				return EkFunctions.GetRatio(this.TotalTimeOnSite, (double)this.TotalVisits);
			}
		}

		/// <summary>
		/// Gets the total average time on page.
		/// </summary>
		/// <value>The total average time on page.</value>
		public double TotalAverageTimeOnPage
		{
			get
			{
				// The divisor is page views minus exits, because the exit page of a visit has no
				// next hit to time against. For example, 900 seconds with 10 views and 4 exits
				// gives 900 / 6 = 150.
				return EkFunctions.GetRatio(this.TotalTimeOnPage, this.TotalPageViews - this.TotalExits);
			}
		}

		/// <summary>
		/// Gets the total average time span on site.
		/// </summary>
		/// <value>The total average time span on site.</value>
		public TimeSpan TotalAverageTimeSpanOnSite
		{
			get
			{
				// Rounds to whole seconds before building the span, so 150.6 seconds becomes
				// 00:02:31.
				return TimeSpan.FromSeconds(Math.Round(this.TotalAverageTimeOnSite));
			}
		}

		/// <summary>
		/// Gets the total average time span on page.
		/// </summary>
		/// <value>The total average time span on page.</value>
		public TimeSpan TotalAverageTimeSpanOnPage
		{
			get
			{
				return TimeSpan.FromSeconds(Math.Round(this.TotalAverageTimeOnPage));
			}
		}

		/// <summary>
		/// Gets the total bounce rate.
		/// </summary>
		/// <value>The total bounce rate.</value>
		public float TotalBounceRate
		{
			get
			{
				// Bounce rate is measured against entrances, not visits, so it matches the
				// per-item and per-day rates. For example, 30 bounces over 120 entrances gives 25.
				return EkFunctions.GetPercent(this.TotalBounces, this.TotalEntrances);
			}
		}

		/// <summary>
		/// Gets the total exit rate.
		/// </summary>
		/// <value>The total exit rate.</value>
		public float TotalExitRate
		{
			get
			{
				// Exit rate is measured against page views. For example, 40 exits over 200 views
				// gives 20.
				return EkFunctions.GetPercent(this.TotalExits, this.TotalPageViews);
			}
		}

		/// <summary>
		/// Gets the total pages per visit.
		/// </summary>
		/// <value>The total pages per visit.</value>
		public double TotalPagesPerVisit
		{
			get
			{
				// For example, 250 page views over 100 visits gives 2.5.
				return EkFunctions.GetRatio(this.TotalPageViews, this.TotalVisits);
			}
		}

		/// <summary>
		/// Gets the total percent new visits.
		/// </summary>
		/// <value>The total percent new visits.</value>
		public float TotalPercentNewVisits
		{
			get
			{
				// New visits are measured against all visits. For example, 45 new visits out of
				// 150 gives 30.
				return EkFunctions.GetPercent(this.TotalNewVisits, this.TotalVisits);
			}
		}

		#endregion Totals

		#region Maximums

		/// <summary>
		/// Gets or sets the maximum visits.
		/// </summary>
		/// <value>The maximum visits.</value>
		public int MaximumVisits { get; set; }

		/// <summary>
		/// Gets or sets the maximum page views.
		/// </summary>
		/// <value>The maximum page views.</value>
		public int MaximumPageViews { get; set; }

		/// <summary>
		/// Gets or sets the maximum unique views.
		/// </summary>
		/// <value>The maximum unique views.</value>
		public int MaximumUniqueViews { get; set; }

		/// <summary>
		/// Gets or sets the maximum time on site.
		/// </summary>
		/// <value>The maximum time on site.</value>
		public double MaximumTimeOnSite { get; set; }

		/// <summary>
		/// Gets or sets the maximum time on page.
		/// </summary>
		/// <value>The maximum time on page.</value>
		public double MaximumTimeOnPage { get; set; }

		/// <summary>
		/// Gets or sets the maximum bounces.
		/// </summary>
		/// <value>The maximum bounces.</value>
		public int MaximumBounces { get; set; }

		/// <summary>
		/// Gets or sets the maximum exits.
		/// </summary>
		/// <value>The maximum exits.</value>
		public int MaximumExits { get; set; }

		/// <summary>
		/// Gets or sets the maximum entrances.
		/// </summary>
		/// <value>The maximum entrances.</value>
		public int MaximumEntrances { get; set; }

		/// <summary>
		/// Gets or sets the report items.
		/// </summary>
		/// <value>The report items.</value>
		public List<AnalyticsReportItem> ReportItems
		{
			get
			{
				return reportitems;
			}

			set
			{
				reportitems = value;
			}
		}

		#endregion Maximums

		#region Months (TimeFrames)

		private List<YearTotalData> _years = new List<YearTotalData>();

		/// <summary>
		/// Adds the specified report item to the total.
		/// </summary>
		/// <param name="reportItem">The report item.</param>
		public void Add(AnalyticsReportItem reportItem)
		{
			// Rebuilds the list when the ReportItems setter has stored null, so the append at the
			// end cannot fail.
			if (this.reportitems == null)
			{
				this.reportitems = new List<AnalyticsReportItem>();
			}

			// Years are found by a linear scan and kept in first-seen order, not sorted. Adding
			// items for 2015 and then 2014 leaves 2015 first.
			int yearIndex = GetYearIndex(reportItem.Date.Year);

			if (yearIndex == -1)
			{
				this._years.Add(new YearTotalData(reportItem.Date.Year));
				// A new year is always appended last, so its index is Count - 1.
				yearIndex = this._years.Count - 1;
			}

			this._years[yearIndex].AddValue(reportItem);

			// Maximums only ever grow. They start at zero, so an item that has only negative
			// values leaves them at zero.
			if (reportItem.Visits > this.MaximumVisits)
			{
				this.MaximumVisits = reportItem.Visits;
			}

			if (reportItem.PageViews > this.MaximumPageViews)
			{
				this.MaximumPageViews = reportItem.PageViews;
			}

			if (reportItem.UniqueViews > this.MaximumUniqueViews)
			{
				this.MaximumUniqueViews = reportItem.UniqueViews;
			}

			if (reportItem.TimeOnSite > this.MaximumTimeOnSite)
			{
				this.MaximumTimeOnSite = reportItem.TimeOnSite;
			}

			if (reportItem.TimeOnPage > this.MaximumTimeOnPage)
			{
				this.MaximumTimeOnPage = reportItem.TimeOnPage;
			}

			if (reportItem.Bounces > this.MaximumBounces)
			{
				this.MaximumBounces = reportItem.Bounces;
			}

			if (reportItem.Exits > this.MaximumExits)
			{
				this.MaximumExits = reportItem.Exits;
			}

			if (reportItem.Entrances > this.MaximumEntrances)
			{
				this.MaximumEntrances = reportItem.Entrances;
			}

			// The item is kept both in its year bucket and in this flat list, so dropping it from
			// one does not drop it from the other.
			this.reportitems.Add(reportItem);
		}

		/// <summary>
		/// Gets the data times.
		/// </summary>
		/// <value>The data times.</value>
		public List<DateTime> GetDateTimes
		{
			// Builds a new list on every read, concatenating years in the order they were added.
			get
			{
				List<DateTime> yearsDateTime = new List<DateTime>();

				for (int i = 0; i < this._years.Count; i++)
				{
					yearsDateTime.AddRange(this._years[i].GetDateTimes);
				}

				return yearsDateTime;
			}
		}

		/// <summary>
		/// Gets the months.
		/// </summary>
		/// <value>The months.</value>
		public List<MonthTotalData> Months
		{
			// A new list is built on each read. The months of all years are concatenated in year
			// insertion order.
			get
			{
				List<MonthTotalData> monthData = new List<MonthTotalData>();

				for (int i = 0; i < this._years.Count; i++)
				{
					monthData.AddRange(this.Years[i].Months);
				}

				return monthData;
			}
		}

		/// <summary>
		/// Gets the years.
		/// </summary>
		/// <value>The years.</value>
		public List<YearTotalData> Years
		{
			get
			{
				return this._years;
			}
		}

		#endregion Months (TimeFrames)

		#region Operations

		/// <summary>
		/// Determines whether the specified year does exist.
		/// </summary>
		/// <param name="year">The year.</param>
		/// <returns>Year Exist.</returns>
		public bool DoesYearExist(int year)
		{
			// Year values are expected to be unique in the list, because only Add inserts into it
			// and Add checks first.
			return this.GetYearIndex(year) != -1;
		}

		/// <summary>
		/// Gets the index of the year.
		/// </summary>
		/// <param name="year">The year.</param>
		/// <returns>Year index.</returns>
		public int GetYearIndex(int year)
		{
			// Returns the first match, or -1 when the year is absent. Every day and month lookup
			// below relies on that -1.
			for (int i = 0; i < this._years.Count; i++)
			{
				if (this._years[i].Year == year)
				{
					return i;
				}
			}

			return -1;
		}

		#endregion Operations

		#region Day

		/// <summary>
		/// Counts the day items.
		/// </summary>
		/// <param name="dateTime">The dateTime.</param>
		/// <returns>Day total.</returns>
		public long DayTotalItems(DateTime dateTime)
		{
			// A year with no data yields 0 rather than throwing. The same rule applies to every
			// day and month accessor that follows.
			int yearIndex = this.GetYearIndex(dateTime.Year);

			if (yearIndex == -1)
			{
				return 0;
			}
			else
			{
				return this._years[yearIndex].DayTotalItems(dateTime);
			}
		}

		/// <summary>
		/// Counts the month items.
		/// </summary>
		/// <param name="dateTime">The dateTime.</param>
		/// <returns>Month total.</returns>
		public long MonthTotalItems(DateTime dateTime)
		{
			int yearIndex = this.GetYearIndex(dateTime.Year);

			if (yearIndex == -1)
			{
				return 0;
			}
			else
			{
				return this._years[yearIndex].MonthTotalItems(dateTime);
			}
		}

		/// <summary>
		/// Gets the day visits.
		/// </summary>
		/// <param name="dateTime">The dateTime.</param>
		/// <returns>Day visits.</returns>
		public int DayVisits(DateTime dateTime)
		{
			int yearIndex = this.GetYearIndex(dateTime.Year);

			if (yearIndex == -1)
			{
				return 0;
			}
			else
			{
				return this.Years[yearIndex].DayVisits(dateTime);
			}
		}

		/// <summary>
		/// Gets the day page views.
		/// </summary>
		/// <param name="dateTime">The dateTime.</param>
		/// <returns>Day page views.</returns>
		public int DayPageViews(DateTime dateTime)
		{
			int yearIndex = this.GetYearIndex(dateTime.Year);

			if (yearIndex == -1)
			{
				return 0;
			}
			else
			{
				return this.Years[yearIndex].DayPageViews(dateTime);
			}
		}

		/// <summary>
		/// Gets the day unique views.
		/// </summary>
		/// <param name="dateTime">The dateTime.</param>
		/// <returns>Day unique views.</returns>
		public int DayUniqueViews(DateTime dateTime)
		{
			int yearIndex = this.GetYearIndex(dateTime.Year);

			if (yearIndex == -1)
			{
				return 0;
			}
			else
			{
				return this.Years[yearIndex].DayUniqueViews(dateTime);
			}
		}

		/// <summary>
		/// Gets the day time on site.
		/// </summary>
		/// <param name="dateTime">The dateTime.</param>
		/// <returns>Day time on site.</returns>
		public double DayTimeOnSite(DateTime dateTime)
		{
			int yearIndex = this.GetYearIndex(dateTime.Year);

			if (yearIndex == -1)
			{
				return 0;
			}
			else
			{
				return this.Years[yearIndex].DayTimeOnSite(dateTime);
			}
		}

		/// <summary>
		/// Gets the day bounces.
		/// </summary>
		/// <param name="dateTime">The dateTime.</param>
		/// <returns>Day bounces.</returns>
		public int DayBounces(DateTime dateTime)
		{
			int yearIndex = this.GetYearIndex(dateTime.Year);

			if (yearIndex == -1)
			{
				return 0;
			}
			else
			{
				return this.Years[yearIndex].DayBounces(dateTime);
			}
		}

		/// <summary>
		/// Gets the day exits.
		/// </summary>
		/// <param name="dateTime">The dateTime.</param>
		/// <returns>Day exits.</returns>
		public int DayExits(DateTime dateTime)
		{
			int yearIndex = this.GetYearIndex(dateTime.Year);

			if (yearIndex == -1)
			{
				return 0;
			}
			else
			{
				return this.Years[yearIndex].DayExits(dateTime);
			}
		}

		/// <summary>
		/// Gets the day entrances.
		/// </summary>
		/// <param name="dateTime">The dateTime.</param>
		/// <returns>Day entrances.</returns>
		public int DayEntrances(DateTime dateTime)
		{
			int yearIndex = this.GetYearIndex(dateTime.Year);

			if (yearIndex == -1)
			{
				return 0;
			}
			else
			{
				return this.Years[yearIndex].DayEntrances(dateTime);
			}
		}

		/// <summary>
		/// Gets the day average time on site.
		/// </summary>
		/// <param name="dateTime">The dateTime.</param>
		/// <returns>Day average time.</returns>
		public double DayAverageTimeOnSite(DateTime dateTime)
		{
			int yearIndex = this.GetYearIndex(dateTime.Year);

			if (yearIndex == -1)
			{
				return 0;
			}
			else
			{
				return this.Years[yearIndex].DayAverageTimeOnSite(dateTime);
			}
		}

		/// <summary>
		/// Gets the day average time span on site.
		/// </summary>
		/// <param name="dateTime">The dateTime.</param>
		/// <returns>Day average time span on site.</returns>
		public TimeSpan DayAverageTimeSpanOnSite(DateTime dateTime)
		{
			int yearIndex = this.GetYearIndex(dateTime.Year);

			if (yearIndex == -1)
			{
				// An unknown year gives a zero-length span, matching the zero returned by the
				// numeric versions.
				return TimeSpan.FromSeconds(0);
			}
			else
			{
				return this.Years[yearIndex].DayAverageTimeSpanOnSite(dateTime);
			}
		}

		/// <summary>
		/// Gets the day average time on page.
		/// </summary>
		/// <param name="dateTime">The dateTime.</param>
		/// <returns>Day average time on page.</returns>
		public double DayAverageTimeOnPage(DateTime dateTime)
		{
			int yearIndex = this.GetYearIndex(dateTime.Year);

			if (yearIndex == -1)
			{
				return 0;
			}
			else
			{
				return this.Years[yearIndex].DayAverageTimeOnPage(dateTime);
			}
		}

		/// <summary>
		/// Gets the day average time span on page.
		/// </summary>
		/// <param name="dateTime">The dateTime.</param>
		/// <returns>Day average time span on page.</returns>
		public TimeSpan DayAverageTimeSpanOnPage(DateTime dateTime)
		{
			int yearIndex = this.GetYearIndex(dateTime.Year);

			if (yearIndex == -1)
			{
				return TimeSpan.FromSeconds(0);
			}
			else
			{
				return this.Years[yearIndex].DayAverageTimeSpanOnPage(dateTime);
			}
		}

		/// <summary>
		/// Gets the day bounce rate.
		/// </summary>
		/// <param name="dateTime">The dateTime.</param>
		/// <returns>Day bounce rate.</returns>
		public float DayBounceRate(DateTime dateTime)
		{
			int yearIndex = this.GetYearIndex(dateTime.Year);

			if (yearIndex == -1)
			{
				return 0;
			}
			else
			{
				return this.Years[yearIndex].DayBounceRate(dateTime);
			}
		}

		/// <summary>
		/// Gets the day exit rate.
		/// </summary>
		/// <param name="dateTime">The dateTime.</param>
		/// <returns>Day exit rate.</returns>
		public float DayExitRate(DateTime dateTime)
		{
			int yearIndex = this.GetYearIndex(dateTime.Year);

			if (yearIndex == -1)
			{
				return 0;
			}
			else
			{
				return this.Years[yearIndex].DayExitRate(dateTime);
			}
		}

		/// <summary>
		/// Gets the day pages per visit.
		/// </summary>
		/// <param name="dateTime">The dateTime.</param>
		/// <returns>Day pages per visit.</returns>
		public double DayPagesPerVisit(DateTime dateTime)
		{
			int yearIndex = this.GetYearIndex(dateTime.Year);

			if (yearIndex == -1)
			{
				return 0;
			}
			else
			{
				return this.Years[yearIndex].DayPagesPerVisit(dateTime);
			}
		}

		/// <summary>
		/// Gets the day percent new visits.
		/// </summary>
		/// <param name="dateTime">The dateTime.</param>
		/// <returns>Day percent new visits.</returns>
		public float PercentNewVisits(DateTime dateTime)
		{
			int yearIndex = this.GetYearIndex(dateTime.Year);

			if (yearIndex == -1)
			{
				return 0;
			}
			else
			{
				return this.Years[yearIndex].DayPercentNewVisits(dateTime);
			}
		}

		#endregion Day

		#region Month

		/// <summary>
		/// Gets the month visits.
		/// </summary>
		/// <param name="dateTime">The dateTime.</param>
		/// <returns>Month visits.</returns>
		public int MonthVisits(DateTime dateTime)
		{
			int yearIndex = this.GetYearIndex(dateTime.Year);

			if (yearIndex == -1)
			{
				return 0;
			}
			else
			{
				return this.Years[yearIndex].MonthVisits(dateTime);
			}
		}

		/// <summary>
		/// Gets the month page views.
		/// </summary>
		/// <param name="dateTime">The dateTime.</param>
		/// <returns>Month page views.</returns>
		public int MonthPageViews(DateTime dateTime)
		{
			int yearIndex = this.GetYearIndex(dateTime.Year);

			if (yearIndex == -1)
			{
				return 0;
			}
			else
			{
				return this.Years[yearIndex].MonthPageViews(dateTime);
			}
		}

		/// <summary>
		/// Gets the month unique views.
		/// </summary>
		/// <param name="dateTime">The dateTime.</param>
		/// <returns>Month unique views.</returns>
		public int MonthUniqueViews(DateTime dateTime)
		{
			int yearIndex = this.GetYearIndex(dateTime.Year);

			if (yearIndex == -1)
			{
				return 0;
			}
			else
			{
				return this.Years[yearIndex].MonthUniqueViews(dateTime);
			}
		}

		/// <summary>
		/// Gets the month time on site.
		/// </summary>
		/// <param name="dateTime">The dateTime.</param>
		/// <returns>Month time on site.</returns>
		public double MonthTimeOnSite(DateTime dateTime)
		{
			int yearIndex = this.GetYearIndex(dateTime.Year);

			if (yearIndex == -1)
			{
				return 0;
			}
			else
			{
				return this.Years[yearIndex].MonthTimeOnSite(dateTime);
			}
		}

		/// <summary>
		/// Gets the month bounces.
		/// </summary>
		/// <param name="dateTime">The dateTime.</param>
		/// <returns>Month bounces.</returns>
		public int MonthBounces(DateTime dateTime)
		{
			int yearIndex = this.GetYearIndex(dateTime.Year);

			if (yearIndex == -1)
			{
				return 0;
			}
			else
			{
				return this.Years[yearIndex].MonthBounces(dateTime);
			}
		}

		/// <summary>
		/// Gets the month exits.
		/// </summary>
		/// <param name="dateTime">The dateTime.</param>
		/// <returns>Month exits.</returns>
		public int MonthExits(DateTime dateTime)
		{
			int yearIndex = this.GetYearIndex(dateTime.Year);

			if (yearIndex == -1)
			{
				return 0;
			}
			else
			{
				return this.Years[yearIndex].MonthExits(dateTime);
			}
		}

		/// <summary>
		/// Gets the month entrances.
		/// </summary>
		/// <param name="dateTime">The dateTime.</param>
		/// <returns>Month entrances.</returns>
		public int MonthEntrances(DateTime dateTime)
		{
			int yearIndex = this.GetYearIndex(dateTime.Year);

			if (yearIndex == -1)
			{
				return 0;
			}
			else
			{
				return this.Years[yearIndex].MonthEntrances(dateTime);
			}
		}

		/// <summary>
		/// Gets the month average time on site.
		/// </summary>
		/// <param name="dateTime">The dateTime.</param>
		/// <returns>Month average time.</returns>
		public double MonthAverageTimeOnSite(DateTime dateTime)
		{
			int yearIndex = this.GetYearIndex(dateTime.Year);

			if (yearIndex == -1)
			{
				return 0;
			}
			else
			{
				return this.Years[yearIndex].MonthAverageTimeOnSite(dateTime);
			}
		}

		/// <summary>
		/// Gets the month average time span on site.
		/// </summary>
		/// <param name="dateTime">The dateTime.</param>
		/// <returns>Month average time span.</returns>
		public TimeSpan MonthAverageTimeSpanOnSite(DateTime dateTime)
		{
			int yearIndex = this.GetYearIndex(dateTime.Year);

			if (yearIndex == -1)
			{
				return TimeSpan.FromSeconds(0);
			}
			else
			{
				return this.Years[yearIndex].MonthAverageTimeSpanOnSite(dateTime);
			}
		}

		/// <summary>
		/// Gets the month average time on page.
		/// </summary>
		/// <param name="dateTime">The dateTime.</param>
		/// <returns>Month average time on page.</returns>
		public double MonthAverageTimeOnPage(DateTime dateTime)
		{
			int yearIndex = this.GetYearIndex(dateTime.Year);

			if (yearIndex == -1)
			{
				return 0;
			}
			else
			{
				return this.Years[yearIndex].MonthAverageTimeOnPage(dateTime);
			}
		}

		/// <summary>
		/// Gets the month average time span on page.
		/// </summary>
		/// <param name="dateTime">The dateTime.</param>
		/// <returns>Month average time span on page.</returns>
		public TimeSpan MonthAverageTimeSpanOnPage(DateTime dateTime)
		{
			int yearIndex = this.GetYearIndex(dateTime.Year);

			if (yearIndex == -1)
			{
				return TimeSpan.FromSeconds(0);
			}
			else
			{
				return this.Years[yearIndex].MonthAverageTimeSpanOnPage(dateTime);
			}
		}

		/// <summary>
		/// Gets the month bounce rate.
		/// </summary>
		/// <param name="dateTime">The dateTime.</param>
		/// <returns>Month bounce rate.</returns>
		public float MonthBounceRate(DateTime dateTime)
		{
			int yearIndex = this.GetYearIndex(dateTime.Year);

			if (yearIndex == -1)
			{
				return 0;
			}
			else
			{
				return this.Years[yearIndex].MonthBounceRate(dateTime);
			}
		}

		/// <summary>
		/// Gets the month exit rate.
		/// </summary>
		/// <param name="dateTime">The dateTime.</param>
		/// <returns>Month exit rate.</returns>
		public float MonthExitRate(DateTime dateTime)
		{
			int yearIndex = this.GetYearIndex(dateTime.Year);

			if (yearIndex == -1)
			{
				return 0;
			}
			else
			{
				return this.Years[yearIndex].MonthExitRate(dateTime);
			}
		}

		/// <summary>
		/// Gets the month pages per visit.
		/// </summary>
		/// <param name="dateTime">The dateTime.</param>
		/// <returns>Month pages per visit.</returns>
		public double MonthPagesPerVisit(DateTime dateTime)
		{
			int yearIndex = this.GetYearIndex(dateTime.Year);

			if (yearIndex == -1)
			{
				return 0;
			}
			else
			{
				return this.Years[yearIndex].MonthPagesPerVisit(dateTime);
			}
		}

		/// <summary>
		/// Gets the month percent new visits.
		/// </summary>
		/// <param name="dateTime">The dateTime.</param>
		/// <returns>Month percent new visits.</returns>
		public float MonthPercentNewVisits(DateTime dateTime)
		{
			int yearIndex = this.GetYearIndex(dateTime.Year);

			if (yearIndex == -1)
			{
				return 0;
			}
			else
			{
				return this.Years[yearIndex].MonthPercentNewVisits(dateTime);
			}
		}

		#endregion Month

		/// <summary>
		/// Determines whether this instance has children
		/// </summary>
		/// <returns>
		/// True if this instance has children, otherwise false.
		/// </returns>
		public override bool HasChildren()
		{
			// Throws if ReportItems was set to null and nothing has been added since.
			return this.ReportItems.Count > 0;
		}
	}
}
