/*
 * Client-side IWidgetSettingsModel that stores and reads string key/value settings for each widget
 * id through a remote service. It calls ServiceInstance directly, with no CloseService.
 */
using Jallavik.Cms;
using Jallavik.Cms.Common;
using System;
using System.Collections.Generic;
using Jallavik.Cms.Widget;
using Microsoft.Practices.Unity;
namespace Jallavik.Cms.Framework.Services.Widget
{
    public class WidgetSettingsModelClient  : ServiceClient<IWidgetSettingsModel>, IWidgetSettingsModel
    {
        [InjectionConstructor]
        public WidgetSettingsModelClient()
            : base("WidgetSettingsModelService.svc")
        {
        }
        public WidgetSettingsModelClient (string authenticationToken)
            : base("WidgetSettingsModelService.svc", authenticationToken)
        {
        }
        public void Set(Int64 widgetId,String key,String value)
        {
            ServiceInstance.Set(widgetId,key,value);
        }
        /// <summary>
        /// value is assigned only by the service call, with no placeholder here. The bool result
        /// also comes from the service.
        /// </summary>
        public bool Get(Int64 widgetId,String key, out string value)
        {
            return ServiceInstance.Get(widgetId,key, out value);
        }
        /// <summary>
        /// Returns every setting for the widget as a dictionary, exactly as the service sends it.
        /// </summary>
        public Dictionary<string, string> FindAll(Int64 widgetId)
        {
            return ServiceInstance.FindAll(widgetId);
        }
    }
}
