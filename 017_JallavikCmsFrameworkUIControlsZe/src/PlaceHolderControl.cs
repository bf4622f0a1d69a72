namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    using System.Collections.Specialized;
    using System.ComponentModel;
    using System.Web.UI;
    using System.Web.UI.WebControls;

    /// <summary>
    /// Custom PlaceHolder control which supports template binding.
    /// </summary>
    [ToolboxItem( false )]
    public class PlaceHolderControl : PlaceHolder, IDataItemContainer, IBindableTemplate
    {
        /// <summary>
        /// Gets or sets the DataSource being bound to this control.
        /// </summary>
        public object DataItem { get; set; }

        /// <summary>
        /// Gets or sets the 0-based index of the current item being bound.
        /// </summary>
        public int DataItemIndex { get; set; }

        /// <summary>
        /// Gets or sets the position of the DataItem as it is displayed.
        /// </summary>
        public int DisplayIndex { get; set; }

        /// <summary>
        /// Required method which is called when a TemplateControl is parsed at runtime.
        /// </summary>
        /// <param name="container">
        /// Reference to the Control that contains the template.
        /// </param>
        public void InstantiateIn( Control container )
        {
            // Adds this same instance to the container, so calling it for more than one container
            // moves the control rather than copying it.
            container.Controls.Add( this );
        }

        /// <summary>
        /// Allows derived classes to handle data-binding events to
        /// custom method.
        /// </summary>
        /// <param name="container">
        /// Reference to the object which implements the databinding system.
        /// </param>
        public virtual IOrderedDictionary ExtractValues( Control container )
        {
            // Returns an empty dictionary, so two-way binding extracts no values unless a derived
            // class overrides this.
            return new OrderedDictionary();
        }
    }
}
