using System.Collections.Generic;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// A script module of a JavaScript group: a user control, loaded from DefaultTemplate, that
    /// writes its script for the group's MetaData (targets, triggers, events).
    /// </summary>
    public abstract class JavaScriptModuleBase : UserControl
    {
        /// <summary>
        /// The group's shared data, set by the group before the module renders.
        /// </summary>
        public JavaScriptGroupMetaData MetaData { get; set; }

        /// <summary>
        /// The path of the template (.ascx) the group loads for this module.
        /// </summary>
        public abstract string DefaultTemplate { get; }
    }

    /// <summary>
    /// The modules declared in a JavaScript group.
    /// </summary>
    public class ModuleCollection : List<JavaScriptModuleBase>
    {
    }
}
