/*
 * Pairs each displayed column with its widgets and drop zone ID. It also specifies the section
 * view's state: the displayed columns, the column Guids, a selected index with an update flag, the
 * hosting page, slider visibility and its controller.
 */
using System;
using System.Collections.Generic;
using System.Web.UI;
using Jallavik.Cms.Common;
using Jallavik.Cms.PageBuilder;

namespace Jallavik.Cms.Widget.Multivariate
{
    public struct DisplayColumnData
    {
        public ColumnData Column;
        public List<PageBuilder.WidgetData> Widgets;
        public string DropZoneID;
    }

    public interface IMultivariateSectionView
    {
        List<DisplayColumnData> DisplayedColumns { get; set; }

        List<Guid> Columns { get; set; }

        int SelectedIndex { get; set; }

        bool UpdateIndex { get; set; }

        Page ViewPage { get; set; }

        bool IsSliderVisible { get; set; }

        MultivariateSectionController Controller { get; set; }
    }
}
