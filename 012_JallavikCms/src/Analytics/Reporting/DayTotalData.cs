namespace Jallavik.Cms.Analytics.Reporting
{
	using System;
	using System.Collections.Generic;

	using Jallavik.Cms.Common;

	/// <summary>
	/// Stores the total items 
	/// </summary>
	[Serializable]
	public class DayTotalData
	{
		#region Privates

		/// <summary>
		/// The parameterless constructor leaves the date parts at the current UTC day.
		/// Serialization round trips keep the stored values instead.
		/// </summary>
		private int _day = DateTime.UtcNow.Day;
		private int _month = DateTime.UtcNow.Month;
		private int _year = DateTime.UtcNow.Year;

		/// <summary>
		/// Items are not checked against Day, Month or Year, so the caller must add only items for
		/// this date.
		/// </summary>
		private List<AnalyticsReportItem> _trenditems = new List<AnalyticsReportItem>();

		#endregion Privates

		#region Constructors

		/// <summary>
		/// Initializes a new instance of the <see cref="DayTotalData"/> class.
		/// </summary>
		public DayTotalData()
		{
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="DayTotalData"/> class.
		/// </summary>
		/// <param name="day">The day.</param>
		/// <param name="month">The month.</param>
		/// <param name="year">The year.</param>
		public DayTotalData(int day, int month, int year)
		{
			this._day = day;
			this._month = month;
			this._year = year;
		}

		#endregion Constructors

		#region Read Only

		/// <summary>
		/// Returns the Date of each stored item in insertion order, one entry per item, including
		/// repeated dates.
		/// </summary>
		public List<DateTime> GetDateTimes
		{
			get
			{
				return GetDates();
			}
		}

		/// <summary>
		/// Gets the get trends.
		/// </summary>
		/// <value>The get trends.</value>
		public List<AnalyticsReportItem> GetTrends
		{
			// The setter can replace the list with null, and then every total below throws.
			get
			{
				return _trenditems;
			}

			set
			{
				_trenditems = value;
			}
		}

		/// <summary>
		/// Gets the day.
		/// </summary>
		/// <value>The day.</value>
		public int Day
		{
			get
			{
				return this._day;
			}
		}

		/// <summary>
		/// Gets the month.
		/// </summary>
		/// <value>The month.</value>
		public int Month
		{
			get
			{
				return this._month;
			}
		}

		/// <summary>
		/// Gets the year.
		/// </summary>
		/// <value>The year.</value>
		public int Year
		{
			get
			{
				return this._year;
			}
		}

		/// <summary>
		/// Gets the total items.
		/// </summary>
		/// <value>The total items.</value>
		public long TotalItems
		{
			get
			{
				// Counts the stored items, not visits.
				return _trenditems.Count;
			}
		}

		/// <summary>
		/// Gets the visits.
		/// </summary>
		/// <value>The visits.</value>
		public int Visits
		{
			get
			{
				// Sums are recomputed on every read by looping over all items. In unchecked int
				// arithmetic a very large total wraps around instead of throwing.
				int totalVisits = 0;

				for (int i = 0; i < this._trenditems.Count; i++)
				{
					totalVisits += this._trenditems[i].Visits;
				}

				return totalVisits;
			}
		}

		/// <summary>
		/// Gets the page views.
		/// </summary>
		/// <value>The page views.</value>
		public int PageViews
		{
			get 
			{
				int totalPageViews = 0;

				for (int i = 0; i < this._trenditems.Count; i++)
				{
					totalPageViews += this._trenditems[i].PageViews;
				}

				return totalPageViews;
			}
		}

		/// <summary>
		/// Gets the unique views.
		/// </summary>
		/// <value>The unique views.</value>
		public int UniqueViews
		{
			get 
			{
				int totalUniqueViews = 0;

				for (int i = 0; i < this._trenditems.Count; i++)
				{
					totalUniqueViews += this._trenditems[i].UniqueViews;
				}

				return totalUniqueViews;
			}
		}

		/// <summary>
		/// Gets the time on site.
		/// </summary>
		/// <value>The time on site.</value>
		public double TimeOnSite
		{
			get 
			{
				double totalTimeOnSite = 0;

				for (int i = 0; i < this._trenditems.Count; i++)
				{
					totalTimeOnSite += this._trenditems[i].TimeOnSite;
				}

				return totalTimeOnSite;
			}
		}

		/// <summary>
		/// Gets the time on page.
		/// </summary>
		/// <value>The time on page.</value>
		public double TimeOnPage
		{
			get 
			{
				double totalTimeOnPage = 0;

				for (int i = 0; i < this._trenditems.Count; i++)
				{
					totalTimeOnPage += this._trenditems[i].TimeOnPage;
				}

				return totalTimeOnPage;
			}
		}

		/// <summary>
		/// Gets the bounces.
		/// </summary>
		/// <value>The bounces.</value>
		public int Bounces
		{
			get 
			{
				int totalBounces = 0;

				for (int i = 0; i < this._trenditems.Count; i++)
				{
					totalBounces += this._trenditems[i].Bounces;
				}

				return totalBounces;
			}
		}

		/// <summary>
		/// Gets the exits.
		/// </summary>
		/// <value>The exits.</value>
		public int Exits
		{
			get 
			{
				int totalExits = 0;

				for (int i = 0; i < this._trenditems.Count; i++)
				{
					totalExits += this._trenditems[i].Exits;
				}

				return totalExits;
			}
		}

		/// <summary>
		/// Gets the entrances.
		/// </summary>
		/// <value>The entrances.</value>
		public int Entrances
		{
			get 
			{
				int totalEntrances = 0;

				for (int i = 0; i < this._trenditems.Count; i++)
				{
					totalEntrances += this._trenditems[i].Entrances;
				}

				return totalEntrances;
			}
		}

		/// <summary>
		/// Gets the new visits.
		/// </summary>
		/// <value>The new visits.</value>
		public int NewVisits
		{
			get 
			{
				int totalNewVisits = 0;

				for (int i = 0; i < this._trenditems.Count; i++)
				{
					totalNewVisits += this._trenditems[i].NewVisits;
				}

				return totalNewVisits;
			}
		}

		/// <summary>
		/// Gets the average time on site.
		/// </summary>
		/// <value>The average time on site.</value>
		public double AverageTimeOnSite
		{
			get
			{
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
				// The divisor is page views minus exits, the same as in the item and report
				// classes, so the day average stays consistent with them.
				return EkFunctions.GetRatio(this.TimeOnPage, this.PageViews - this.Exits);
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

		#region Operations

		/// <summary>
		/// Adds the value.
		/// </summary>
		/// <param name="reportItem">The report item.</param>
		public void AddValue(AnalyticsReportItem reportItem)
		{
			// Duplicates are kept, so adding the same item twice counts it twice in every sum.
			this._trenditems.Add(reportItem);
		}

		#endregion Operations

		/// <summary>
		/// Gets the dates.
		/// </summary>
		/// <returns>List of datetimes.</returns>
		private List<DateTime> GetDates()
		{
			List<DateTime> trends = new List<DateTime>();

			for (int i = 0; i < this._trenditems.Count; i++)
			{
				trends.Add(this._trenditems[i].Date);
			}

			return trends;
		}
	}
}
