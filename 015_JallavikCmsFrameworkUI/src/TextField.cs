/*
 * Describes a text field criterion as a TextOperator with one string value.
 */
using System;

namespace Jallavik.Cms.Framework.UI
{
	[Serializable]
	public class TextField : XmlField
    {
        public TextOperator SelectedOperator { get; set; }
        public string Value { get; set; }
    }
}
