/*
 * Client-side IWidgetListModel that forwards widget list creation, update, lookup, removal and
 * duplication within a container to a remote service. These are direct ServiceInstance calls with
 * no CloseService afterwards. Out results start as placeholders that the service's out argument
 * overwrites.
 */
using Jallavik.Cms;
using Jallavik.Cms.Common;
using System;
using Jallavik.Cms.Widget;
using Microsoft.Practices.Unity;
namespace Jallavik.Cms.Framework.Services.Widget
{
    public class WidgetListModelClient  : ServiceClient<IWidgetListModel>, IWidgetListModel
    {
        /// <summary>
        /// Unity resolves the class through this parameterless constructor.
        /// </summary>
        [InjectionConstructor]
        public WidgetListModelClient()
            : base("WidgetListModelService.svc")
        {
        }
        public WidgetListModelClient (string authenticationToken)
            : base("WidgetListModelService.svc", authenticationToken)
        {
        }
        public bool Create(Int64 containerId, out WidgetListData widgetList)
        {
            widgetList = new WidgetListData ();
            return ServiceInstance.Create(containerId,out widgetList);
        }
        /// <summary>
        /// Sends the list id and the container id together. The bool comes straight from the
        /// service.
        /// </summary>
        public bool Update(Int64 id, Int64 containerId)
        {
            return ServiceInstance.Update(id,containerId);
        }
        public WidgetListData[] FindAll(Int64 containerId)
        {
            return ServiceInstance.FindAll(containerId);
        }
        public bool FindByID(Int64 id, out WidgetListData widgetList)
        {
            widgetList = new WidgetListData ();
            return ServiceInstance.FindByID(id,out widgetList);
        }
        public Boolean Remove(Int64 id)
        {
            return ServiceInstance.Remove(id);
        }
        /// <summary>
        /// Sends input and containerId together, and the duplicate arrives in output.
        /// </summary>
        public bool Duplicate(WidgetListData input, Int64 containerId, out WidgetListData output)
        {
            output = new WidgetListData ();
            return ServiceInstance.Duplicate(input,containerId,out output);
        }
    }
}
