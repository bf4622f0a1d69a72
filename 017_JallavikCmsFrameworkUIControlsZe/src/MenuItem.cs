/*
 * Context-menu node that adds a click event and a command handler. Neither is serialized, so a
 * MenuItem that is serialized and read back has no subscribers.
 */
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
        /// The field: target puts NonSerialized on the event's backing delegate field, because the
        /// attribute cannot be applied to the event itself.
        /// </summary>
        [field: NonSerialized]
        public event EventHandler ClickHandler;

        [NonSerialized]
        private CommandEventHandler commandHandler;

        [Browsable( false )]
        public CommandEventHandler CommandHandler { get { return commandHandler; } set { commandHandler = value; } }
    }
}
