namespace Jallavik.Cms.Marketing
{
    using System;
    using System.Collections.Generic;

    /// <summary>
    /// Data structure holding report values.
    /// </summary>
    [Serializable]
    public class DetailReportData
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
        /// Adds a report item to the collection</summary>
        /// <param name="reportItem">Item to add.</param>
        public virtual void Add(DetailReportItem reportItem)
        {
            // The Items setter accepts null, so the list is recreated here before appending. A
            // null item is appended as given.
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
        /// Sum of all events in report.
        /// </summary>
        /// <returns>Total count of occurance count.</returns>
        public int Total()
        {
            // An empty report totals 0. The sum is plain int addition; for example, values 3, 4
            // and 5 give 12.
            if (!this.HasItems())
            {
                return 0;
            }

            int total = 0;
            // The total is recomputed from the items on each call and is never cached.
            foreach (DetailReportItem item in this.Items)
            {
                total += item.Value;
            }

            return total;
        }
    }

}
