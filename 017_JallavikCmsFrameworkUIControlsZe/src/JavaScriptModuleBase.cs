using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// A script module of a JavaScript group: a user control loaded from its DefaultTemplate that
    /// shares the group's metadata.
    /// </summary>
    public abstract class JavaScriptModuleBase : UserControl
    {
        /// <summary>
        /// The metadata of the group the module belongs to.
        /// </summary>
        public JavaScriptGroupMetaData MetaData { get; set; }

        /// <summary>
        /// The virtual path of the module's template.
        /// </summary>
        public abstract string DefaultTemplate { get; }
    }
}
