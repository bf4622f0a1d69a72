using System;
using System.Collections;
using System.Runtime.CompilerServices;
using System.Web;
using System.Web.Caching;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core
{
    /// <summary>
    /// A default object source base that defines sorting properties.
    /// </summary>
    [Serializable]
    public abstract class DefaultSortableDataSource : ISortable
    {
        /// <summary>
        /// Get or set the sorting property.
        /// </summary>
        public SortableProperty SortingProperty
        {
            get;
            set;
        }

        /// <summary>
        /// Builds the ordered list of this source.
        /// </summary>
        public abstract System.Collections.IList BuildOrderdList();
    }
}
