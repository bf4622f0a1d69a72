using System.Collections.Generic;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// The modules declared in a JavaScript group.
    /// </summary>
    public class ModuleCollection : List<JavaScriptModuleBase>
    {
    }
}
