namespace Jallavik.Cms.Marketing
{
    using System;
    using System.Collections.Generic;

    /// <summary>
    /// Data structure holding report values.
    /// </summary>
    [Serializable]
	public class TimeReportData
	{       
        /// <summary>
        /// Report items collection
        /// </summary>
        private List<DetailReportItem> reportitems = new List<DetailReportItem>();

        /// <summary>
        /// Gets or sets a collection of report items
        /// </summary>
        public List<DetailReportItem> Items
        {
            get
            {
                return this.reportitems;
            }

            set
            {
                this.reportitems = value;
            }
        }

        /// <summary>
        /// Gets or sets the report name
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets the total number of all events in the report
        /// </summary>
        public int Total { get; set; }

		/// <summary>
		/// Adds a report item to the collection
		/// </summary>
		/// <param name="reportItem"> Item to add.</param>
		public virtual void Add(DetailReportItem reportItem)
		{
			// The Items setter accepts null, so the list is recreated here before appending.
			if (this.reportitems == null)
			{
                this.reportitems = new List<DetailReportItem>();
			}

            this.reportitems.Add(reportItem);
        }

        /// <summary>
        /// Checks if there are any items in the report.
        /// </summary>
        /// <returns>True, if there are items in the report, false otherwise.</returns>
        public virtual bool HasItems()
        {
            return this.Items.Count > 0;
        }

        /// <summary>
        /// Sum of report item total.
        /// </summary>
        /// <returns>Total count of all occurance counts in report items.</returns>
        public int ItemTotal()
        {
            // This sums the item values on each call. The stored Total property is separate and is
            // not updated here.
            if (!this.HasItems())
            {
                return 0;
            }

            int total = 0;
            foreach (DetailReportItem item in this.Items)
            {
                total += item.Value;
            }

            return total;
        }

        /// <summary>
        /// Gets the total for the specified event and uniqueid for the date specified.
        /// Assumes only 1 item is found.
        /// </summary>
        /// <param name="eventId">Event id to check the total for.</param>
        /// <param name="date">Date to check the total for.</param>
        /// <returns>Returns the total for the specified event id and uniqueid for the date specified.
        /// Assumes only 1 item is found.
        /// </returns>
        public int DateTotal(long eventId, DateTime date)
        {
            if (!this.HasItems())
            {
                return 0;
            }

            int total = 0;
            foreach (DetailReportItem item in this.Items)
            {
                // An item matches when its Name is the event id as text and its Date equals
                // midnight of the given day; for example, 42 matches "42". An item stamped with a
                // time of day never matches.
                if (item.Name == eventId.ToString() && item.Date == date.Date)
                {
                    // The value is assigned, not added, so with several matches the last one in
                    // list order wins. With no match the result is 0.
                    total = item.Value;
                }
            }

            return total;
        }

        /// <summary>
        /// Gets the earliest date that has items in the collection.
        /// </summary>
        /// <returns>The earliest date that has items in the collection.</returns>
        public DateTime EarliestDate()
        {
            if (!this.HasItems())
            {
                return DateTime.MinValue;
            }

            // MinValue doubles as the not-yet-set marker, so the first item always replaces it. An
            // empty report also returns MinValue.
            DateTime earliestDate = DateTime.MinValue;
            foreach (DetailReportItem item in this.Items)
            {
                if (earliestDate == DateTime.MinValue || item.Date < earliestDate)
                {
                    earliestDate = item.Date;
                }
            }

            return earliestDate;
        }
    }
}
