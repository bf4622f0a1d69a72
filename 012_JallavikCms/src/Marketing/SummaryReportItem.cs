namespace Jallavik.Cms.Marketing
{
	using System;
    

    /// <summary>
    /// Data stucture used for a individual report item
    /// </summary>
    [Serializable]
    public class SummaryReportItem
    {
        /// <summary>
        /// Constructor setting required properties
        /// </summary>
        /// <param name="name">Name to associate with the report item.</param>
        /// <param name="eventId">The id of the event associated with this instance.</param>
        /// <param name="value">The opened count value.</param>
        public SummaryReportItem(string name, long eventId, int value)
        {
            // The name, event id and value are stored as given, with no checks.
            this.Name = name;
            this.EventId = eventId;
            this.Value = value;
        }

        /// <summary>
        /// Gets or sets the report item name
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets the event id 
        /// </summary>
        public long EventId { get; set; }

        /// <summary>
        /// Gets or sets the value
        /// </summary>
        public int Value { get; set; }

        /// <summary>
        /// Comparison method for sorting
        /// </summary>
        /// <param name="c1">comparator 1.</param>
        /// <param name="c2">comparator 2.</param>
        /// <returns>The results of the compare method.</returns>
        public static int CompareName(SummaryReportItem c1, SummaryReportItem c2)
        {
            // This is a culture-sensitive string comparison. A null Name on c1 throws, while a
            // null Name on c2 sorts before any non-null name.
            return c1.Name.CompareTo(c2.Name);
        }

        /// <summary>
        /// Comparison method for sorting
        /// </summary>
        /// <param name="c1">comparator 1.</param>
        /// <param name="c2">comparator 2.</param>
        /// <returns>The results of the compare method.</returns>
        public static int CompareValue(SummaryReportItem c1, SummaryReportItem c2)
        {
            // This sorts ascending by Value, so 3 comes before 7. List.Sort does not keep the
            // original order of equal values.
            return c1.Value.CompareTo(c2.Value);
        }

        /// <summary>
        /// Comparison method for sorting
        /// </summary>
        /// <param name="c1">comparator 1.</param>
        /// <param name="c2">comparator 2.</param>
        /// <returns>The results of the compare method.</returns>
        public static int CompareEventId(SummaryReportItem c1, SummaryReportItem c2)
        {
            // This sorts ascending by EventId and can be passed as a Comparison to List.Sort.
            return c1.EventId.CompareTo(c2.EventId);
        }
    }
}
