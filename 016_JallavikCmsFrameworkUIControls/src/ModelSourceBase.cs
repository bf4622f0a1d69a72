/*
 * Base for controls that load a model through a registered controller and share paging state with
 * pagers. LoadData first runs at Page.InitComplete and runs again whenever a pager changes page.
 * ModelSource is set only by the model-changed event, and GetList reads it for data binding.
 * PageInfo is shared: a page change replaces it and pushes it to every registered pager.
 */
using System.Collections.Generic;
using Jallavik.Cms.Framework.UI.Controls.MVC;
using Jallavik.Cms.Framework.UI.MVC;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;
using Jallavik.Cms.Framework.UI.Models;
using Jallavik.Cms.Framework.UI.Controls;
namespace Jallavik.Cms.Framework.UI.Controls
{
  using System;
  using System.Collections;
  using System.ComponentModel;
  using System.Web.UI;

  public abstract class ModelSourceBase<TController, TModel> : BaseController<TController, TModel>, IListSource, IPageable where TController : class, UI.MVC.IController<TModel> where TModel : class, new()
  {
    /// <summary>
    /// Loads the Data
    /// </summary>
    public abstract void LoadData();

    public ModelSourceBase()
    {
      // Built in the constructor so the Paging inner property always has an instance to fill.
      this.Paging = new CriteriaPaging();
      this.PageInfo = new PageInfo();
      this.Pagers = new List<IPager>();
      // Handlers attached to ModelChangedEvent are raised by the base class's forwarding handler,
      // so this keeps ModelSource current.
      this.ModelChangedEvent += new Jallavik.Cms.Framework.UI.MVC.Controller<TModel>.ControllerModelChangedHandler(ModelSourceBase_ModelChangedEvent);
    }

    protected List<IPager> Pagers
    {
      get;
      set;
    }
    
    protected PageInfo PageInfo
    {
      get;
      set;
    }

    public TModel ModelSource
    {
      get;
      protected set;
    }

    [PersistenceMode(PersistenceMode.InnerProperty)]
    [Browsable(true),EditorBrowsable(EditorBrowsableState.Always)]
    public CriteriaPaging Paging
    {
      get;
      private set;
    }

    protected override void OnInit(EventArgs e)
    {
      // Page.InitComplete fires after every control's Init, so the controller registered in
      // base.OnInit exists before LoadData runs.
      Page.InitComplete += new EventHandler(OnInitComplete);
      base.OnInit(e);
    }

    /// <summary>
    /// Handler for Page.InitComplete
    /// </summary>
    protected virtual void OnInitComplete(object sender, EventArgs e)
    {
      LoadData();
    }

    protected override void OnLoad(EventArgs e)
    {
      if (!Page.IsPostBack)
      {
        // Runs only on the first request, giving every pager the initial PageInfo.
        this.Pagers.ForEach(x => x.SetPageInfo(this.PageInfo));
      }
      base.OnLoad(e);
    }


    void ModelSourceBase_ModelChangedEvent(object sender, ModelChangedArgs<TModel> modelChangedArgs)
    {
      this.ModelSource = modelChangedArgs.Model;
    }

    public bool ContainsListCollection
    {
      get
      {
        // False tells binding code that GetList returns the data itself and not a list of lists.
        return false;
      }
    }

    public IList GetList()
    {
      return (ModelSource as IListSource).GetList();
    }

    public void AddPager(IPager pager)
    {
      // Each new pager gets RecordsPerPage as its page size and the current PageInfo.
      this.Pagers.Add(pager);
      (pager as PagerBase).ResultsPerPage = this.Paging.RecordsPerPage;
      pager.SetPageInfo(this.PageInfo);
      pager.PageChanged += new PageChangedHandler(pager_PageChanged);
    }

    void pager_PageChanged(PageInfo pageInfo)
    {
      // The new PageInfo is stored before every pager is updated and before the data is reloaded.
      this.PageInfo = pageInfo;
      this.Pagers.ForEach((pager) =>
      {
        pager.SetPageInfo(pageInfo);
      });
      LoadData();
    }
    
  }
}
