namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core
{
    /// <summary>
    /// Represents an ZenteTo widget that is composed of other controls. This type is similar to the UserControl class, in that it functions as a composite control on an ASP.NET Web page. 
    /// This class can include its own HTML and server markup as well as its own events that developers can handle programmatically.
    /// </summary>
    public abstract class InitializingCompositeWidgetBase : CompositeWidgetBase
    {
    	/// <summary>
        /// Gets or sets a value used to uniquely associate the control being applied
        /// to its client-side counterpart.
        /// </summary>
        public abstract string Selector { get; set; }

        /// <summary>
        /// Sets any unique control scripting by default. Add your initialization script to this method.
        /// </summary>
        protected abstract void SetInitializationScript();
    }
}
