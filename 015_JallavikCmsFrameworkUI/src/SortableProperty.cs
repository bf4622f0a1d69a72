/*
 * Sort descriptors: a property name with a sort direction, and a rank variant whose direction is
 * fixed.
 */
using System;
using System.ComponentModel;
using System.Web;
using Jallavik.Cms.Framework.UI;

namespace Jallavik.Cms.Framework.UI
{
    [Serializable]
    public class SortableProperty
    {
        public string Name { get; set; }
        public virtual SortDirection Direction { get; set; }
    }

    [Serializable]
    public class RankSortableProperty : SortableProperty
    {
        [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        public override SortDirection Direction
        {
            // Always Descending; the setter discards assigned values, so rank order can't be
            // reversed.
            get
            {
                return SortDirection.Descending;
            }

            set
            {
            }
        }

        public string RankId { get; set; }
    }
}
