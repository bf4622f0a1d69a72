/*
 * Client-side IWidgetTypeModel that forwards widget type creation, update, lookups and removal to
 * a remote service, as well as widget directory sync and the reset of wireframe widget
 * associations. Every method is a direct ServiceInstance call with no CloseService afterwards.
 * Lookups by id or control URL return a bool and put the WidgetTypeData in an out parameter.
 */
using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Personalization;
using System;
using Jallavik.Cms.Widget;
using Microsoft.Practices.Unity;
namespace Jallavik.Cms.Framework.Services.Widget
{
    public class WidgetTypeModelClient  : ServiceClient<IWidgetTypeModel>, IWidgetTypeModel
    {
        /// <summary>
        /// Unity resolves the class through this parameterless constructor.
        /// </summary>
        [InjectionConstructor]
        public WidgetTypeModelClient()
            : base("WidgetTypeModelService.svc")
        {
        }
        public WidgetTypeModelClient (string authenticationToken)
            : base("WidgetTypeModelService.svc", authenticationToken)
        {
        }
        public bool Create(String title,String buttonText,String controlUrl,String settings,Boolean active, out WidgetTypeData widgetType)
        {
            // This is a placeholder that the service call's out argument replaces.
            widgetType = new WidgetTypeData ();
            return ServiceInstance.Create(title,buttonText,controlUrl,settings,active,out widgetType);
        }
        /// <summary>
        /// Adds a WidgetSpaceScope to the first Create overload's arguments.
        /// </summary>
        public bool Create(String title,String buttonText,String controlUrl,String settings,Boolean active,WidgetSpaceScope scope, out WidgetTypeData widgetType)
        {
            widgetType = new WidgetTypeData ();
            return ServiceInstance.Create(title,buttonText,controlUrl,settings,active,scope,out widgetType);
        }
        public bool Update(Int64 id,String title,String buttonText,String controlUrl,String settings,Boolean active)
        {
            return ServiceInstance.Update(id,title,buttonText,controlUrl,settings,active);
        }
        /// <summary>
        /// Four FindAll overloads take no filter, a widget space id, a scope, or a scope plus role
        /// ids. The role array is forwarded as given.
        /// </summary>
        public WidgetTypeData[] FindAll()
        {
            return ServiceInstance.FindAll();
        }
        public WidgetTypeData[] FindAll(Int64 widgetSpaceID)
        {
            return ServiceInstance.FindAll(widgetSpaceID);
        }
        public WidgetTypeData[] FindAll(WidgetSpaceScope scope)
        {
            return ServiceInstance.FindAll(scope);
        }
        public WidgetTypeData[] FindAll(WidgetSpaceScope scope,Jallavik.Cms.Common.EkEnumeration.CmsRoleIds[] roles)
        {
            return ServiceInstance.FindAll(scope,roles);
        }
        public bool FindByID(Int64 id, out WidgetTypeData widgetType)
        {
            widgetType = new WidgetTypeData ();
            return ServiceInstance.FindByID(id,out widgetType);
        }
        /// <summary>
        /// Matches on the control URL string instead of an id, and the result comes back in the out
        /// parameter.
        /// </summary>
        public bool FindByControlURL(String url, out WidgetTypeData widgetType)
        {
            widgetType = new WidgetTypeData ();
            return ServiceInstance.FindByControlURL(url,out widgetType);
        }
        public bool Remove(Int64 id)
        {
            return ServiceInstance.Remove(id);
        }
        public void SyncWidgetsDirectory(String virtualPath)
        {
            ServiceInstance.SyncWidgetsDirectory(virtualPath);
        }
        /// <summary>
        /// This overload sends no path, so the service's parameterless overload runs.
        /// </summary>
        public void SyncWidgetsDirectory()
        {
            ServiceInstance.SyncWidgetsDirectory();
        }
        /// <summary>
        /// Called without an argument, it forwards -100 as the wireframe id. Any other value passes
        /// through unchanged.
        /// </summary>
        public void ResetWireframeWidgetAssociations(Int64 wireframeId=-100)
        {
            ServiceInstance.ResetWireframeWidgetAssociations(wireframeId);
        }
    }
}
