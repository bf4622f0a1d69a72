/*
 * Declares a menu controller over MenuModel that loads a tree by menu id, with an optional depth
 * and an optional per-node callback.
 */
using System;

using Jallavik.Cms.Framework.UI.Tree;
using Jallavik.Cms.Framework.UI.MVC;
using Jallavik.Cms.Framework.UI.Models;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Framework.UI.Controllers
{
    public interface IMenuController : MVC.IController<MenuModel>
    {
        void LoadTree(long menuId, int depth = 0, Action<MenuModel, ICmsDataObject> action = null);
    }
}
