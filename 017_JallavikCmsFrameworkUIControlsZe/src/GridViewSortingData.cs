using System;
using System.Linq;
using System.Web.UI.WebControls;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// The ZenteTo GridView's sort state, posted back as JSON in a hidden field.
    /// </summary>
    public class GridViewSortingData
    {
        public GridViewSortingData()
        {
            this.OrderByDirection = EkEnumeration.OrderByDirection.Ascending;
            this.OrderByFieldText = string.Empty;
        }

        public EkEnumeration.OrderByDirection OrderByDirection { get; set; }

        public string OrderByFieldText { get; set; }
    }

    /// <summary>
    /// Raised when a sortable column is clicked, with the sort to apply.
    /// </summary>
    public class GridViewZenteToThemeSortChangedEventArgs : EventArgs
    {
        public EkEnumeration.OrderByDirection OrderByDirection { get; set; }

        public string OrderByFieldText { get; set; }
    }

    /// <summary>
    /// Bubbled up from the grid's pager template when a page link is clicked.
    /// </summary>
    public class GridViewZenteToThemePageChangedEventArgs : EventArgs
    {
    }

    /// <summary>
    /// The grid's ZenteTo columns, by column ID.
    /// </summary>
    public class GridViewZenteToColumns
    {
        private readonly GridView gridView;

        public GridViewZenteToColumns(GridView gridView)
        {
            this.gridView = gridView;
        }

        /// <summary>
        /// The ZenteTo column with the given ID, or null.
        /// </summary>
        public GridViewDataControlField this[string columnId]
        {
            get { return this.gridView.Columns.OfType<GridViewDataControlField>().FirstOrDefault(c => c.ID == columnId); }
        }
    }
}
