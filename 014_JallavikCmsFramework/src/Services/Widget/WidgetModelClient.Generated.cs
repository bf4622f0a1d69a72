/*
 * Client-side IWidgetModel that forwards creation, update, lookup, removal and duplication of
 * widgets placed in columns to a remote service. It calls ServiceInstance directly, with no
 * CloseService afterwards. Out results get a fresh WidgetData placeholder, which the service call
 * then assigns.
 */
using Jallavik.Cms;
using Jallavik.Cms.Common;
using System;
using Jallavik.Cms.Widget;
using Microsoft.Practices.Unity;
namespace Jallavik.Cms.Framework.Services.Widget
{
    public class WidgetModelClient  : ServiceClient<IWidgetModel>, IWidgetModel
    {
        /// <summary>
        /// Unity resolves the class through this parameterless constructor.
        /// </summary>
        [InjectionConstructor]
        public WidgetModelClient()
            : base("WidgetModelService.svc")
        {
        }
        public WidgetModelClient (string authenticationToken)
            : base("WidgetModelService.svc", authenticationToken)
        {
        }
        /// <summary>
        /// columnId, order and isMinimized are sent to the service as given, and none of them is
        /// checked here.
        /// </summary>
        public bool Create(String controlUrl,Int64 columnId,Int64 order,Boolean isMinimized, out WidgetData widget)
        {
            widget = new WidgetData ();
            return ServiceInstance.Create(controlUrl,columnId,order,isMinimized,out widget);
        }
        public bool Update(WidgetData widget,Int64 columnId,Int64 order,Boolean isMinimized)
        {
            return ServiceInstance.Update(widget,columnId,order,isMinimized);
        }
        public WidgetData[] FindAll(Int64 columnId)
        {
            return ServiceInstance.FindAll(columnId);
        }
        /// <summary>
        /// forum is the out WidgetData. The service call replaces its placeholder.
        /// </summary>
        public bool FindByID(Int64 id, out WidgetData forum)
        {
            forum = new WidgetData ();
            return ServiceInstance.FindByID(id,out forum);
        }
        public bool Remove(WidgetData widget)
        {
            return ServiceInstance.Remove(widget);
        }
        /// <summary>
        /// listId is sent with input, and the duplicate comes back in output.
        /// </summary>
        public bool Duplicate(WidgetData input,Int64 listId, out WidgetData output)
        {
            output = new WidgetData ();
            return ServiceInstance.Duplicate(input,listId,out output);
        }
    }
}
