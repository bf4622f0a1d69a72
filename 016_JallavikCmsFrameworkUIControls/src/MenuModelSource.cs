/*
 * Fills a menu model from the CMS tree. LoadData asks the menu controller for the tree under
 * TreeFilter.Id down to TreeFilter.Depth. TransformData then walks the returned CMS object with a
 * visitor and stores the resulting items on the model.
 */
using Jallavik.Cms.Framework.UI.Controllers;
namespace Jallavik.Cms.Framework.UI.Controls
{
  using System.ComponentModel;
  using System.Linq.Expressions;
  using System.Web.UI;
  using Cms;
  using ZenteTo.Widgets;
  using Models;

  public class MenuModelSource : ModelSourceBase<IMenuController, MenuModel>, IListSource
  {
    public MenuModelSource()
    {
      // Created here so inner markup fills an existing instance and LoadData never reads a null
      // filter.
      this.TreeFilter = new TreeFilter();
    }

    [PersistenceMode(PersistenceMode.InnerProperty)]
    [Browsable(true), EditorBrowsable(EditorBrowsableState.Always)]
    public TreeFilter TreeFilter
    {
      get;
      set;
    }

    public override void LoadData()
    {
      // TransformData is handed to the controller as the callback that turns the loaded data into
      // menu items.
      this.Controller.LoadTree(this.TreeFilter.Id, this.TreeFilter.Depth, TransformData);
    }

    protected void TransformData(MenuModel model, ICmsDataObject iCmsDataObject)
    {
      // If either argument is null, the model keeps its current Items.
      if (model != null && iCmsDataObject != null)
      {
        var visitor = new CmsBaseDataToTreeDataVisitor();
        // The visitor gets the model's Id before Accept walks the data object.
        visitor.Id = model.Id;
        iCmsDataObject.Accept(visitor);
        model.Items = visitor.Items;
      }
    }
  }
}
