namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets.ContextMenuBase.Items;
    using System;
    using System.ComponentModel;
    using System.Web.UI;
    using System.Web.UI.WebControls;

    /// <summary>
    /// Menu item of a ContextMenu.
    /// </summary>
    /// <exclude/>
    [
        Serializable
    ]
    public class MenuItem : Node
    {
        /// <summary>
        /// Serializable state covers the node fields; event subscribers also serialize unless
        /// marked otherwise.
        /// </summary>
        public event EventHandler ClickHandler;

        [Browsable( false )]
        public CommandEventHandler CommandHandler { get; set; }
    }
}
