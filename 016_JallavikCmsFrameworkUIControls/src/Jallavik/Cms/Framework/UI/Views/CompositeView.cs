using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Views
{
    /// <summary>
    /// The data-bound base of the model views (BaseView): SingleView's binding of one item or a list,
    /// with the template each item is bound to and the index of the item being created.
    /// </summary>
    public abstract class CompositeView : SingleView
    {
        /// <summary>
        /// The template the view binds each item to; the view's ItemTemplate when one is declared in
        /// the markup, else empty, and the view loads its template for each item.
        /// </summary>
        public virtual IBindableTemplate ModelTemplate
        {
            get { return this.ItemTemplate; }
            set { this.ItemTemplate = value; }
        }

        /// <summary>
        /// The index of the item whose container the view is creating.
        /// </summary>
        protected int CurrentItemIndex { get; set; }
    }
}
