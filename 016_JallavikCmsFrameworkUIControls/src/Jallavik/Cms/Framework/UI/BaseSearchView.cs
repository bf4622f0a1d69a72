namespace Jallavik.Cms.Framework.UI
{
    using System;
    using Jallavik.Cms;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Content;
    using Jallavik.Cms.Framework.UI.Controls;
    using Jallavik.Cms.Framework.UI.MVC;
    using Jallavik.Cms.Framework.UI.Models;
    using Jallavik.Cms.Framework.Search;
    using Jallavik.Cms.Framework.Search.Base;

    /// <summary>
    /// Handles control level events from the Search Control and provides default rendering capabilities for Search Control
    /// </summary>
    /// <typeparam name="T">Specifies the controller type the BaseSearchView will manage. Must be of type SearchController.</typeparam>
    public abstract class BaseSearchView<T> : BaseView<ISearchView, T>, ISearchView 
        where T : SearchController, new()
    {
        /// <summary>
        /// Called by the ASP.NET page framework to notify a control that it has been added to the user interface. This provides an opportunity to initialize the control when overridden in a derived class.
        /// </summary>
        /// <param name="e">A System.EventArgs that contains the event data.</param>
        protected override void OnInit(EventArgs e)
        {
            // Only forwards to the base; derived views override this to hook init.
            base.OnInit(e);
        }

        /// <summary>
        /// Updates the data model and triggers this BaseSearchView to refresh.
        /// </summary>
        /// <param name="model">The SearchModel associated with the BaseSearchView.</param>
        public virtual void Update(SearchModel model)
        {
            // The model becomes the binding source before DataBind so templates evaluate against
            // the latest search results.
            DataItem = model;
            DataBind();
        }
    }
}
