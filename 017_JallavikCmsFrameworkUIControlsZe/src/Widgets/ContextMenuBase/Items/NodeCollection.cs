using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets.ContextMenuBase.Items
{
    /// <summary>
    /// Specialized collection for button items.
    /// </summary>
    [Serializable]
    [ToolboxItem(false)]
    public class NodeCollection : List<Node>
    {
    }
}
