/*
 * Base for model source controls that send a set of filter controls, a sort field and a direction
 * to a controller implementing ICriteria, then pass the resulting paging figures to the pagers.
 * LoadData drives the sequence. LoadControls binds the paging control and every filter, and
 * GetFilters gathers the filters as ICriteriaFilter values. The controller's LoadList is then
 * called with those filters and a PagingInfo, and that PagingInfo becomes the new PageInfo shared
 * by all pagers.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using Jallavik.Cms.Common;
using Jallavik.Cms.Framework.UI.MVC;
namespace Jallavik.Cms.Framework.UI.Controls
{
    using HttpContextFactory = Jallavik.Cms.Framework.UI.Controls.Core.HttpContextFactory;

    /// <summary>
    /// Model Source Control used for Ektrons web controls
    /// intended for use with Contstraint Filters
    /// </summary>
    /// <typeparam name="TController"></typeparam>
    /// <typeparam name="TModel"></typeparam>
    /// <remarks>THIS MODEL SOURCE IS WIP, PLEASE DO NOT IMPLEMENT IT FOR USE OUTSIDE OF CONTENT LIBRARY</remarks>
    [ParseChildren(true)]
    public abstract class CriteriaModelSourceBase<TController, TModel, TProperty, TFilterControl> : ModelSourceBase<TController, TModel>
        where TController : class, UI.MVC.IController<TModel>
        where TModel : class, new()
        where TFilterControl : Jallavik.Cms.Framework.UI.Controls.CriteriaFilter<TProperty>
    {
        #region Constructors

        /// <summary>
        /// Sorting defaults to descending, and Filters starts empty so that filters declared as
        /// inner markup can be added to it.
        /// </summary>
        public CriteriaModelSourceBase()
        {
            this.OrderByDirection = EkEnumeration.OrderByDirection.Descending;
            this.Filters = new List<TFilterControl>();
        }

        #endregion

        #region Properties

        /// <summary>
        /// Null when the controller does not implement ICriteria, in which case LoadData skips the
        /// query.
        /// </summary>
        protected ICriteria<TProperty> CriteriaController
        {
            get
            {
                return (this.Controller as ICriteria<TProperty>);
            }
        }

        [EditorBrowsable(EditorBrowsableState.Always)]
        [PersistenceMode(PersistenceMode.InnerProperty)]
        [Browsable(true)]
        public List<TFilterControl> Filters
        {
            get;
            private set;
        }

        [EditorBrowsable(EditorBrowsableState.Always)]
        [Browsable(true)]
        public TProperty OrderByField
        {
            get;
            set;
        }

        [EditorBrowsable(EditorBrowsableState.Always)]
        [Browsable(true)]
        public EkEnumeration.OrderByDirection OrderByDirection
        {
            get;
            set;
        }

        #endregion

        #region Methods

        /// <summary>
        /// Runs first in LoadData, so the paging control and each filter are bound before their
        /// values are read.
        /// </summary>
        protected virtual void LoadControls()
        {
            this.Paging.DataBind();

            this.Filters.ForEach((filter) =>
            {
                filter.DataBind();
            });
        }

        protected List<ICriteriaFilter<TProperty>> GetFilters()
        {
            List<ICriteriaFilter<TProperty>> filterList = new List<ICriteriaFilter<TProperty>>();

            this.Filters.ForEach(delegate(TFilterControl f)
            {
                filterList.Add(f);
            });

            return filterList;
        }

        public override void LoadData()
        {
            LoadControls();
            PagingInfo pagingInfo = new PagingInfo()
            {
                RecordsPerPage = this.Paging.RecordsPerPage,
                CurrentPage = this.PageInfo.CurrentPageIndex
            };
            
            List<ICriteriaFilter<TProperty>> filters = GetFilters();

            // LoadList receives this same PagingInfo instance, so whatever it writes into it is
            // read back below. Without an ICriteria controller, the values pass through unchanged.
            if (this.CriteriaController != null)
            {
                this.CriteriaController.LoadList(filters, pagingInfo, this.OrderByField, this.OrderByDirection);
               
            }

            this.PageInfo = new PageInfo()
            {
                CurrentPageIndex = pagingInfo.CurrentPage,
                ResultCount = pagingInfo.TotalRecords,
                ResultsPerPage = pagingInfo.RecordsPerPage
            };

            this.Pagers.ForEach(delegate(IPager p)
            {
                p.SetPageInfo(this.PageInfo);
            });
        }

        #endregion
    }
}
