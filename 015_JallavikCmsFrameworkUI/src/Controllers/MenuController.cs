/*
 * Loads a menu tree from the menu manager, wraps it in a MenuModel and hands that model to
 * UpdateViews so the registered views can render it. The constructor fetches request information
 * once and gives the same object to both the menu and permission managers. LoadList is a
 * filter-driven entry point that reaches LoadTree only for an Id filter with a numeric value.
 */
using Jallavik.Cms.Organization;
using Jallavik.Cms.Settings;
using Jallavik.Cms.Framework.UI;
using Jallavik.Cms.Framework.UI.Models;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Framework.UI.Controllers
{
    /// <summary>
    /// Controller for Menu
    /// </summary>
    /// <seealso cref="Jallavik.Cms.Framework.UI.MVC.Controller{Jallavik.Cms.Framework.UI.Models.MenuModel}" />
    /// <seealso cref="Jallavik.Cms.Framework.UI.Controllers.IMenuController" />
    public class MenuController : Jallavik.Cms.Framework.UI.MVC.Controller<MenuModel>, IMenuController
    {
        protected IMenuManager MenuService { get; set; }
        
        public IPermissionManager PermissionService { get; set; }

        public IRequestInfoProvider RequestInfoProvider { get; set; }

        /// <summary>Initializes a new instance of the <see cref="MenuController"/> class.</summary>
        /// <param name="service">The service.</param>
        public MenuController(Jallavik.Cms.Organization.IMenuManager service, IPermissionManager permissionManager, IRequestInfoProvider requestInfoProvider)
        {
            MenuService = service;
            PermissionService = permissionManager;
            RequestInfoProvider = requestInfoProvider;
            // The chained assignment stores one result of GetRequestInformation in both managers,
            // so they work from the same request data.
            MenuService.RequestInformation = this.PermissionService.RequestInformation = RequestInfoProvider.GetRequestInformation();
        }

        /// <summary>
        /// Loads the tree.
        /// </summary>
        /// <param name="menuId">The menu identifier.</param>
        public void LoadTree(long menuId, int depth = 0, System.Action<MenuModel, ICmsDataObject> action = null)
        {
            Jallavik.Cms.Organization.MenuData tree = MenuService.GetTree(menuId);
            
            // The model's list holds just the single tree root, cast to MenuBaseData, and the
            // model Id is the requested menu id.
            MenuModel model = new MenuModel() { Id = menuId, MenuList = new System.Collections.Generic.List<MenuBaseData>() { (MenuBaseData)tree } };

            // The optional callback sees the model and the raw tree before UpdateViews runs, so it
            // can add data that the views will then receive.
            if (action != null)
            {
                action(model, (ICmsDataObject)tree);
            }

            UpdateViews(model);
        }
        public void LoadList(System.Collections.Generic.List<ICriteriaFilter<ContentProperty>> filters, PagingInfo paging, Jallavik.Cms.Common.ContentProperty orderBy, Jallavik.Cms.Common.EkEnumeration.OrderByDirection orderDirection)
        {
            long menuId = 0;
            // Only the first filter is read. For example, a filter with Field Id and Value "42"
            // loads menu 42, while an empty list, a different field or a non-numeric value does
            // nothing.
            if (filters != null && filters.Count > 0 && (filters[0].Field == ContentProperty.Id) && long.TryParse(filters[0].Value, out menuId))
            {
                this.LoadTree(menuId);
            }  
        }
    }
}
