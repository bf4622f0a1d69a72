/*
 * Describes a date field criterion as a DateOperator with low and high DateTime bounds.
 */
using System;

namespace Jallavik.Cms.Framework.UI
{
	[Serializable]
	public class DateField : XmlField
    {
        public DateOperator SelectedOperator { get; set; }
        public DateTime LowValue { get; set; }
        public DateTime HighValue { get; set; }
    }
}
