using System;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI
{
    /// <summary>
    /// The base of the search and facet views: a SingleView that binds its model (DataItem) to the
    /// template the view loads, and that registers with its controller (C) as a view of type V.
    /// </summary>
    /// <typeparam name="V">The view type the controller updates</typeparam>
    /// <typeparam name="C">The controller type of the view</typeparam>
    public abstract class BaseView<V, C> : SingleView
        where V : IView
        where C : class
    {
        /// <summary>
        /// The controller of the view; a view that is given none creates its own in Initialize.
        /// </summary>
        public C Controller { get; set; }

        /// <summary>
        /// The ID of the controller control the view shares with the other views of its naming container.
        /// </summary>
        public string ControllerID { get; set; }

        /// <summary>
        /// Loads the view's template.
        /// </summary>
        protected abstract IBindableTemplate LoadTemplate();

        /// <summary>
        /// Joins the view to its controller.
        /// </summary>
        protected abstract void Initialize();

        /// <summary>
        /// Takes the template declared in the markup, else the view's own, and joins the controller.
        /// </summary>
        protected override void OnInit(EventArgs e)
        {
            base.OnInit(e);
            if (this.ItemTemplate == null)
            {
                this.ItemTemplate = this.LoadTemplate();
            }

            this.Initialize();
        }
    }
}
