using System.Collections.Specialized;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Views 
{
    /// <summary>
    /// Base Template
    /// </summary>
    /// <typeparam name="V">The view type of the template</typeparam>
    /// <typeparam name="C">The controller type of the template</typeparam>
    public class BaseTemplate<V, C> : UserControl, IBindableTemplate, ITemplate
        where V : IView
        where C : class
    {
        /// <summary>
        /// The controller related to the template.
        /// </summary>
        protected C Controller
        {
            get
            {
                // Assumes the template sits inside a ViewContainer whose own naming container is
                // the BaseView; any other nesting makes this cast throw.
                return ((BaseView<V, C>)this.NamingContainer.NamingContainer).Controller;
            }
        }

        /// <summary>
        /// Does nothing. This must be used with a databinding expression.
        /// </summary>
        /// <param name="container"></param>
        /// <returns></returns>
        public virtual IOrderedDictionary ExtractValues(Control container)
        {
            // Always an empty dictionary, so two-way binding extracts no values from this
            // template.
            var dictionary = new OrderedDictionary();

            return dictionary;
        }

        /// <summary>
        /// Creates a control tree (a hierarchy of server controls) defined by an inheriting class in the specified container.
        /// </summary>
        /// <param name="container"></param>
        public void InstantiateIn(Control container)
        {
            // The template adds itself as the control, so a single instance can live in only one
            // container at a time.
            container.Controls.Add(this);
        }
    }
}
