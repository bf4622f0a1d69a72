/*
 * Describes an integer field criterion as an IntegerOperator with int low and high bounds.
 */
using System;

namespace Jallavik.Cms.Framework.UI
{
	[Serializable]
	public class IntegerField : XmlField
    {
        public IntegerOperator SelectedOperator { get; set; }
        public int LowValue { get; set; }
        public int HighValue { get; set; }
    }
}
