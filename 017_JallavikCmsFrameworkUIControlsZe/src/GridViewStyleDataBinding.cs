using System;
using System.Web.UI.WebControls;
using System.ComponentModel;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// Base class of the ZenteTo GridView styles that raise a databinding event
    /// while a grid row is being bound.
    /// </summary>
    public abstract class GridViewStyleDataBinding : GridViewStyle
    {
        /// <summary>
        /// Constructs a new instance of ZenteTo GridViewStyleDataBinding.
        /// </summary>
        public GridViewStyleDataBinding()
        {
            // False whenever no ZenteToDataBinding handler is running.
            IsOnDataBinding = false;
        }

        /// <summary>
        /// Gets or sets whether the databinding event is currently being raised.
        /// </summary>
        protected Boolean IsOnDataBinding { get; set; }

        /// <summary>
        /// The ZenteTo databinding event which subscribers can attach to for
        /// setting style values per row.
        /// </summary>
        [Browsable(true)]
        [Category("ZenteTo")]
        public event EventHandler<GridViewRowEventArgs> ZenteToDataBinding;

        /// <summary>
        /// Raises the ZenteTo databinding event.
        /// </summary>
        /// <param name="e"></param>
        internal void RaiseZenteToDataBinding(GridViewRowEventArgs e)
        {
            if (this.ZenteToDataBinding != null)
            {
                // True only while handlers run, which lets derived setters tell an assignment made
                // by a handler from one made in markup or code. A handler that throws leaves the
                // flag set.
                this.IsOnDataBinding = true;
                this.ZenteToDataBinding(this, e);
                this.IsOnDataBinding = false;
            }
        }
    }
}
