 using System;
using System.Linq;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.ComponentModel;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// The DataControlField used with a GridViewSelectListField to
    /// bind dynamic key/value pairs to the parent SelectListField.
    /// </summary>
    /// <seealso cref="GridViewSelectListFieldColumnStyle"/>
    [ToolboxItem(false)]
    [ParseChildren(true)]
    [Browsable(false)]
    [Designer(typeof(ZenteToControlDesigner))]
    public class ValueField : Control
    {
        /// <summary>
        /// Starts empty, so reading Key throws until a non-empty key is assigned.
        /// </summary>
        private String key = String.Empty;
     
        /// <summary>
        /// The Key property used when binding a collection of key/value pairs
        /// to this ValueField control.
        /// </summary>
        public String Key
        {
            get
            {
                // The setter accepts null or empty without complaint. The failure surfaces only
                // when Key is first read, for example during binding.
                if(String.IsNullOrEmpty(this.key))
                {
                    throw new ArgumentNullException("Property Key on ZenteTo GridView ValueField is not set.");
                }
                return this.key;
            }
            set
            {
                this.key = value;
            }
        }

        /// <summary>
        /// The value property used when binding a collection of key/value pairs
        /// to this ValueField control.
        /// </summary>
        public String Value { get; set; }

        
        /// <summary>
        /// The DataField (ie. GridView DataSource) to bind key/value pairs to the valuefield
        /// </summary>
        public String DataField { get; set; }

        /// <summary>
        /// The ZenteTo databinding event which subscribers can attach to for
        /// registering dynamic values.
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
            // Does nothing when no handler is attached. The sender is this ValueField, and
            // handlers can use the row in e to register per-row values.
            if (this.ZenteToDataBinding != null)
            {
                this.ZenteToDataBinding(this, e);
            }
        }
        
        #region Hide control members from the designer UI

        ///<exclude/>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override String ID
        {
            // Only the getter is overridden, so the inherited setter still applies. The override
            // exists to hide the member from the designer and IntelliSense.
            get{ return base.ID; }
        }

        ///<exclude/>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override String ClientID
        {
            get { return base.ClientID; }
        }

        ///<exclude/>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override ClientIDMode ClientIDMode
        {
            // Passes straight through to the base. The override exists only to carry the hiding
            // attributes, as do the members below.
            get { return base.ClientIDMode; }
            set { base.ClientIDMode = value; }
        }

        ///<exclude/>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override Boolean EnableViewState 
        {
            get { return base.EnableViewState; }
            set { base.EnableViewState = value; }
        }

        ///<exclude/>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override ViewStateMode ViewStateMode
        {
            get { return base.ViewStateMode; }
            set { base.ViewStateMode = value; }
        }

        ///<exclude/>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public new event EventHandler<EventArgs> Init;

        ///<exclude/>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public new event EventHandler<EventArgs> Load;

        ///<exclude/>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public new event EventHandler<EventArgs> Disposed;

        ///<exclude/>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public new event EventHandler<EventArgs> PreRender;

        ///<exclude/>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public new event EventHandler<EventArgs> Unload;

        #endregion
    }
}
