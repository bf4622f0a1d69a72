using System;
using System.ComponentModel;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// Provides an abstract base for implementing Widgets that have a 
    /// selector and need to initialize themselves.
    /// </summary>
    /// <remarks>
    /// This is an abstract class.  It cannot be instantiated.  This class
    /// is used as a base for other UserInterface controls, so you cannot use
    /// this class directly in a form.
    /// </remarks>
    public abstract class InitializingWidgetBase : WidgetBase
    {
        /// <summary>
        /// The jQuery selector used to target the correct markup for the 
        /// Widget this WidgetBase represents.
        /// </summary>
        public abstract String Selector { get; set; }

        /// <summary>
        /// Generates and registers the initialization script that server 
        /// controls use to attach user interface widgets to 
        /// their corresponding markup.
        /// </summary>
        protected abstract void SetInitializationScript();

        #region Hiding properties not appropriate for InitializingWidgetBase

        /// <summary>
        /// This property is not supported in this User Interface control.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        [Bindable(false)]
        [Browsable(false)]
        public override string AccessKey
        {
            // Every override in this region exists only to carry the attributes above it. Obsolete
            // with error set to true turns any use from page code-behind into a compile error.
            // Browsable(false) and EditorBrowsable(Never) hide the member from the designer
            // property grid and from IntelliSense. The accessors just pass through to the base
            // class.
            get { return base.AccessKey; }
            set { base.AccessKey = value; }
        }

        /// <summary>
        /// This property is not supported in this User Interface control.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        [Bindable(false)]
        [Browsable(false)]
        [DefaultValue(System.Web.UI.ClientIDMode.Predictable)]
        public override System.Web.UI.ClientIDMode ClientIDMode
        {
            // The getter always reports Predictable, whatever the setter last stored. ClientID
            // therefore follows the predictable scheme that the generated selectors and script ids
            // depend on.
            get { return System.Web.UI.ClientIDMode.Predictable; }
            set { base.ClientIDMode = value; }
        }

        /// <summary>
        /// This property is not supported in this User Interface control.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        [Bindable(false)]
        [Browsable(false)]
        public override short TabIndex
        {
            get { return base.TabIndex; }
            set { base.TabIndex = value; }
        }

        /// <summary>
        /// This property is not supported in this User Interface control.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        [Bindable(false)]
        [Browsable(false)]
        public override System.Drawing.Color BackColor
        {
            get { return base.BackColor; }
            set { base.BackColor = value; }
        }

        /// <summary>
        /// This property is not supported in this User Interface control.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        [Bindable(false)]
        [Browsable(false)]
        public override System.Drawing.Color BorderColor
        {
            get { return base.BorderColor; }
            set { base.BorderColor = value; }
        }

        /// <summary>
        /// This property is not supported in this User Interface control.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        [Bindable(false)]
        [Browsable(false)]
        public override System.Web.UI.WebControls.BorderStyle BorderStyle
        {
            get { return base.BorderStyle; }
            set { base.BorderStyle = value; }
        }

        /// <summary>
        /// This property is not supported in this User Interface control.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        [Bindable(false)]
        [Browsable(false)]
        public override System.Web.UI.WebControls.Unit BorderWidth
        {
            get { return base.BorderWidth; }
            set { base.BorderWidth = value; }
        }

        /// <summary>
        /// This property is not supported in this User Interface control.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        [Bindable(false)]
        [Browsable(false)]
        public override System.Web.UI.WebControls.FontInfo Font
        {
            // FontInfo is read-only on WebControl, so only a getter can be overridden here.
            get { return base.Font; }
        }

        /// <summary>
        /// This property is not supported in this User Interface control.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        [Bindable(false)]
        [Browsable(false)]
        public override System.Drawing.Color ForeColor
        {
            get { return base.ForeColor; }
            set { base.ForeColor = value; }
        }

        /// <summary>
        /// This property is not supported in this User Interface control.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        [Bindable(false)]
        [Browsable(false)]
        public override bool EnableTheming
        {
            // Theming and skins are hidden along with the other style properties, so styling comes
            // only from CSS classes.
            get { return base.EnableTheming; }
            set { base.EnableTheming = value; }
        }

        /// <summary>
        /// This property is not supported in this User Interface control.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        [Bindable(false)]
        [Browsable(false)]
        public override string SkinID
        {
            get { return base.SkinID; }
            set { base.SkinID = value; }
        }

        /// <summary>
        /// This property is not supported in this User Interface control.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        [Bindable(false)]
        [Browsable(false)]
        public override string ToolTip
        {
            get { return base.ToolTip; }
            set { base.ToolTip = value; }
        }

        /// <summary>
        /// This property is not supported in this User Interface control.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        [Bindable(false)]
        [Browsable(false)]
        public override System.Web.UI.WebControls.Unit Height
        {
            get { return base.Height; }
            set { base.Height = value; }
        }

        /// <summary>
        /// This property is not supported in this User Interface control.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("These are not supported in this class.", true)]
        [Bindable(false)]
        [Browsable(false)]
        public override System.Web.UI.WebControls.Unit Width
        {
            // Height and Width are hidden as well. Widgets that derive from this class size
            // themselves through CSS and the client-side script, not through inline style.
            get { return base.Width; }
            set { base.Width = value; }
        }

        #endregion
    }
}
