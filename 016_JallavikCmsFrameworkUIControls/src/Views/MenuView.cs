/*
 * Specializes the generic tree view for menus. The constructor runs after the base constructor, so
 * its Menu template paths replace the base defaults. Assigning a model copies its node collection
 * and menu list into the tree's Items and MenuList, which the base view renders. During init, an
 * item template that supports model-change notification is wired so that its changes are forwarded
 * through the view's update event. Nested levels are built as further MenuView instances.
 */
using System;
using System.ComponentModel;
using System.Web.UI;
using Jallavik.Cms.Framework.UI.Controllers;
using Jallavik.Cms.Framework.UI.Models;

namespace Jallavik.Cms.Framework.UI.Controls.Views
{
    /// <summary>
    /// Category: Server Control
    /// Control Type: MenuView
    /// </summary>
    public class MenuView: TreeViewBase<IMenuController,MenuModel>
    {
        public MenuView()
        {
            String serverControlPath = ServiceFactory.CreateCmsContextService().ServerControlTemplatePath;

            // For example, a template path "/ctl" gives "/ctl/Menu/MenuViewItemTemplate.ascx".
            this.ItemTemplatePath = String.Format("{0}/Menu/MenuViewItemTemplate.ascx", serverControlPath);
            this.ListTemplatePath = String.Format("{0}/Menu/MenuViewListTemplate.ascx", serverControlPath);
        }

        #region ZenteTo methods
        public override String JallavikTemplateName
        {
            get
            {
                return "MenuViewTemplate";
            }
        }

        public override MenuModel Model
        {
            get
            {
                return base.Model;
            }
            set
            {
                base.Model = value;
                // A null model leaves the previously assigned Items and MenuList in place.
                if (value != null)
                {
                    this.Items = value.Items;
                    this.MenuList = value.MenuList;
                }
            }
        }

        [Category("Jallavik")
        , Description("The design to use with this control.")
        , Bindable(false)
        ]
        public override String JallavikCustomTemplate
        {
            get;
            set;
        }
        #endregion

        protected override void OnInit(EventArgs e)
        {
            // Runs first so that the base init has assigned a default ItemTemplate before it is
            // cast below.
            base.OnInit(e);
            var menuItemTemplate = this.ItemTemplate as Jallavik.Cms.Framework.UI.MVC.IItemTemplate<MenuModel>;
            // Templates that do not implement the model interface are simply not subscribed.
            if (menuItemTemplate != null)
            {
                menuItemTemplate.ModelChangedEvent += new Jallavik.Cms.Framework.UI.MVC.ModelHandler<MenuModel>(this.itemTemplate_ModelChangedEvent);
            }
        }

        private void itemTemplate_ModelChangedEvent(object sender, MenuModel menuModel)
        {
            this.SendUpdateEvent(sender, menuModel);
        }

        protected override TreeViewBase<IMenuController, MenuModel> CreateTreeView()
        {
            // Called by the base view for each node with children; the base then overwrites the
            // new view's template paths with the parent's.
            return new MenuView();
        }
    }
}
