/*
 * Carries a page builder section widget's fields together with the guids of its variation columns.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.PageBuilder;

namespace Jallavik.Cms.Widget.Multivariate
{
    public class MultivariateWidgetData : PageBuilder.WidgetData
    {
        /// <summary>
        /// One guid per variation column; the experiment controller XORs one of these per section
        /// to form combination guids.
        /// </summary>
        public List<Guid> Columns;

        public MultivariateWidgetData(PageBuilder.WidgetData widgetData)
        {
            ColumnGuid = widgetData.ColumnGuid;
            ColumnID = widgetData.ColumnID;
            ControlURL = widgetData.ControlURL;
            DropID = widgetData.DropID;
            ID = widgetData.ID;
            Minimized = widgetData.Minimized;
            Order = widgetData.Order;
        }
        public MultivariateWidgetData(PageBuilder.WidgetData widgetData, List<Guid> columns)
            : this(widgetData)
        {
            Columns = columns;
        }
    }
}
