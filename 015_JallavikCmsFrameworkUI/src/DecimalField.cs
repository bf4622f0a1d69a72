/*
 * Describes a numeric field criterion as a DecimalOperator with low and high bounds, which are
 * stored as double.
 */
using System;

namespace Jallavik.Cms.Framework.UI
{
	[Serializable]
	public class DecimalField : XmlField
    {
        public DecimalOperator SelectedOperator { get; set; }
        public double LowValue { get; set; }
        public double HighValue { get; set; }
    }
}
