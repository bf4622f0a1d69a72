/*
 * Groups the widget currently being handled with lists of widget dependencies and dependent data
 * in one serializable object of public fields.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.PageBuilder;
using Jallavik.Cms.Contracts.CampaignManagement;

namespace Jallavik.Cms.Interfaces.PageBuilder.DependencyResolvers
{
    [Serializable]
    public class DependencyResolverData
    {
        public WidgetData CurrentWidget;
        public List<WidgetDependency> DependencyState;
        public List<DependentData> DependentDataList;
    }
}
