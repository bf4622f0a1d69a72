namespace Jallavik.Cms.Marketing
{
	using System;
    

    /// <summary>
    /// Data stucture used for a individual report item.
    /// </summary>
    [Serializable]
	public class DetailReportItem
	{
		/// <summary>
		/// Constructor setting required properties.
		/// </summary>
		/// <param name="name">Name to associate with the report item.</param>
		/// <param name="value">The opened count value.</param>
		/// <param name="date">The date of the report item.</param>
		public DetailReportItem(string name, int value, DateTime date)
		{
            // There is no parameterless constructor, so every item is built with a name, a value
            // and a date. None of them is checked.
            this.Name = name;
			this.Value = value;
            this.Date = date;
		}

        /// <summary>
        /// Gets or sets the report item name
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets the value
        /// </summary>
        public int Value { get; set; }

        /// <summary>
        /// Gets or sets the report item date
        /// </summary>
        public DateTime Date { get; set; }

        /// <summary>
        /// Comparison method for sorting
        /// </summary>
        /// <param name="c1">comparator 1.</param>
        /// <param name="c2">comparator 2.</param>
        /// <returns>The results of the compare method.</returns>
        public static int CompareName(SummaryReportItem c1, SummaryReportItem c2)
        {
            return c1.Name.CompareTo(c2.Name);
        }

        /// <summary>
        /// Comparison method for sorting
        /// </summary>
        /// <param name="c1">comparator 1</param>
        /// <param name="c2">comparator 2.</param>
        /// <returns>The results of the compare method.</returns>
        public static int CompareValue(SummaryReportItem c1, SummaryReportItem c2)
        {
            return c1.Value.CompareTo(c2.Value);
        }

        /// <summary>
        /// Comparison method for sorting
        /// </summary>
        /// <param name="c1">comparator 1</param>
        /// <param name="c2">comparator 2</param>
        /// <returns>The results of the compare method.</returns>
        public static int CompareDate(DetailReportItem c1, DetailReportItem c2)
        {
            // This orders by the full timestamp, earliest first, for use with List.Sort. Two items
            // on the same day at different times do not compare as equal.
            return c1.Date.CompareTo(c2.Date);
        }
    }
}
