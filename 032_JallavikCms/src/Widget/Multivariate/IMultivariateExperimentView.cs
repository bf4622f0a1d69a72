/*
 * Specifies what an experiment view exposes: its active state, error text, its page and a settable
 * target page, a conversion limit, write-only report data, its widget, and preview of one
 * combination with its variant Guids.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.PageBuilder;
using Jallavik.Cms.Widget;

namespace Jallavik.Cms.Widget.Multivariate
{
    public interface IMultivariateExperimentView
    {
        bool Active { get; set; }

        string ErrorText { get; set; }

        long PageID { get; }

        long TargetPageID { get; set; }

        int MaxConversions { get; set; }

        List<MultivariateReportData> Reports { set; }

        WidgetData WidgetData { get; }

        void Preview( Guid combinationGuid, List<Guid> variantGuids );
    }
}
