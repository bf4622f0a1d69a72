/*
 * Describes a field offering key/value choices. The constructor sets SelectionMode to Single,
 * although the enum's zero value is Multiple.
 */
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.UI
{
	[Serializable]
	public class ChoiceField : XmlField
    {
        public ChoiceField()
        {
            SelectionMode = SelectMode.Single;
        }
        public List<KeyValuePair<string, string>> Choices { get; set; }
        public string SelectedValue { get; set; }
        public SelectMode SelectionMode { get; set; }
    }
}
