/*
 * Client-side IWidgetListContainerModel that forwards container creation, lookup, removal and
 * duplication to a remote service, along with the license check. No CloseService call follows any
 * of them. Methods that return a container do so through an out parameter, alongside a bool result
 * from the service.
 */
using Jallavik.Cms;
using Jallavik.Cms.Common;
using System;
using Jallavik.Cms.Widget;
using Microsoft.Practices.Unity;
namespace Jallavik.Cms.Framework.Services.Widget
{
    public class WidgetListContainerModelClient  : ServiceClient<IWidgetListContainerModel>, IWidgetListContainerModel
    {
        /// <summary>
        /// Unity resolves the class through this parameterless constructor.
        /// </summary>
        [InjectionConstructor]
        public WidgetListContainerModelClient()
            : base("WidgetListContainerModelService.svc")
        {
        }
        public WidgetListContainerModelClient (string authenticationToken)
            : base("WidgetListContainerModelService.svc", authenticationToken)
        {
        }
        public bool Create(Int64 id, out WidgetListContainerData widgetListContainer)
        {
            // This is a placeholder: the service call's out argument replaces it, so the caller
            // sees the service's container.
            widgetListContainer = new WidgetListContainerData ();
            return ServiceInstance.Create(id,out widgetListContainer);
        }
        /// <summary>
        /// Same as the id overload but keyed by an anonymous Guid. Overload resolution picks
        /// between them by argument type.
        /// </summary>
        public bool Create(Guid anonymousId, out WidgetListContainerData widgetListContainer)
        {
            widgetListContainer = new WidgetListContainerData ();
            return ServiceInstance.Create(anonymousId,out widgetListContainer);
        }
        public WidgetListContainerData[] FindAll()
        {
            return ServiceInstance.FindAll();
        }
        public bool FindByID(Int64 id, out WidgetListContainerData widgetListContainer)
        {
            widgetListContainer = new WidgetListContainerData ();
            return ServiceInstance.FindByID(id,out widgetListContainer);
        }
        public bool Remove(Int64 id)
        {
            return ServiceInstance.Remove(id);
        }
        /// <summary>
        /// input is sent unchanged, and the duplicate comes back in output.
        /// </summary>
        public bool Duplicate(WidgetListContainerData input, out WidgetListContainerData output)
        {
            output = new WidgetListContainerData ();
            return ServiceInstance.Duplicate(input,out output);
        }
        public bool IsLicenseEnabled()
        {
            return ServiceInstance.IsLicenseEnabled();
        }
    }
}
