/*
 * User control that serves as its own bindable template. InstantiateIn adds the control itself to
 * the container, and it reads its controller and model from the surrounding view.
 */
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Web;
using System.Web.UI;
using Jallavik.Cms.Framework.UI.MVC;

namespace Jallavik.Cms.Framework.UI.Controls.MVC
{
    public class BaseTemplate<TC, TM> : UserControl, IBindableTemplate where TC : class, UI.MVC.IController<TM>  where TM : class
    {
        private object _viewBag;

        protected TC Controller
        {
            get 
            {
                // Expects the naming container two levels up to be a BaseView with the same type
                // arguments; any other type makes the cast throw.
                BaseView<TC, TM> view = (BaseView<TC, TM>)NamingContainer.NamingContainer;
                return view.Controller;
            }
        }

        public object ViewBag 
        { 
            get
            {
                // Until a value is set, each read returns a new SafeDynamicClass that is not kept.
                return _viewBag ?? new SafeDynamicClass();
            }
            private set
            {
                _viewBag = value;
            }
        }

        protected TM Model
        {
            get
            {
                
                // Null when the parent's data item is not a TM.
                return DataBinder.GetDataItem(Parent) as TM;
                 
            }
        }

        /// <summary>
        /// Returns an empty dictionary, so nothing is written back unless a subclass overrides
        /// this.
        /// </summary>
        public virtual IOrderedDictionary ExtractValues(Control container)
        {
            IOrderedDictionary dictionary = new OrderedDictionary();

            return dictionary;
        }

        public void InstantiateIn(Control container)
        {
            container.Controls.Add(this);
        }

        public void UpdateViewBag(object viewBag)
        {
            this.ViewBag = viewBag;
        }
    }
}
