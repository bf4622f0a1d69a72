/*
 * Base for the typed search fields, holding a name, a display label and an Xpath string.
 */
using System;

namespace Jallavik.Cms.Framework.UI
{
	[Serializable]
	public class XmlField
    {
        public string Name { get; set; }
        public string Label { get; set; }
        public string Xpath { get; set; }
    }
}
