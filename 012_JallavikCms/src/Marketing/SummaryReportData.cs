namespace Jallavik.Cms.Marketing
{
    using System;
    using System.Collections.Generic;

    /// <summary>
    /// Summary report data structure
    /// </summary>
    [Serializable]
    public class SummaryReportData
	{
        /// <summary>
        /// Report items collection
        /// </summary>
        private List<SummaryReportItem> reportitems = new List<SummaryReportItem>();

        /// <summary>
        /// Gets or sets a collection of report items
        /// </summary>
        public List<SummaryReportItem> Items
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
		public virtual void Add(SummaryReportItem reportItem)
		{
			// The Items setter accepts null, so the list is recreated here before appending.
			if (this.reportitems == null)
			{
                this.reportitems = new List<SummaryReportItem>();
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
            // ItemTotal sums the items on each call and is independent of the stored Total
            // property, which only holds what a caller assigned, so the two need not match. An
            // empty report gives 0; values 2 and 8 give 10.
            if (!this.HasItems())
            {
                return 0;
            }

            int total = 0;
            foreach (SummaryReportItem item in this.Items)
            {
                total += item.Value;
            }

            return total;
        }
    }
}
