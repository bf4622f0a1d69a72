using System;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Settings.Authoring
{
    /// <summary>
    /// Defines the style criteria.
    /// </summary>
    [Serializable()]
    public class StyleCriteria : Criteria<StyleProperty>
    {
        /// <summary>
        /// Constructor to create a StyleCriteria object
        /// </summary>
        public StyleCriteria() : base() { }
    }
}
