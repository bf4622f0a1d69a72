/*
 * Holds a boolean XML search field's chosen operator, which defaults to Unselected.
 */
using System;

namespace Jallavik.Cms.Framework.UI
{
	[Serializable]
	public class BooleanField : XmlField
    {
        public BooleanOperator SelectedOperator { get; set; }
    }
}
