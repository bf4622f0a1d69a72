using System.Collections.Generic;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// Groups pending edits under one ID. The list starts empty, not null, so callers can add
    /// without a check.
    /// </summary>
    public class GridViewDirtyFields
    {
        public GridViewDirtyFields()
        { 
            this.DirtyFields = new List<GridViewDirtyField>();
        }

        /// <summary>
        /// List of all of the dirty Fields
        /// </summary>
        public List<GridViewDirtyField> DirtyFields { get; set; }

        /// <summary>
        /// Name of the dirty fields
        /// </summary>
        public string ID { get; set; }
        
    }
}
