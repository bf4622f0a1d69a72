namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets.ContextMenuBase.Items;
    using System;
    using System.ComponentModel;
    using System.Web.UI;

    /// <summary>
    /// Provides access to public members for DataContext associated with
    /// a ContextMenu; the publicly accessible data members will be available
    /// from the client portion of the interaction.
    /// </summary>
    [
        Serializable,
        ToolboxItem( false )
    ]
    public class NodeItem : Node
    {
        /// <exclude/>
        public NodeItem()
        {
        }
    }
}
