using System;
using System.ComponentModel;
using System.Linq;
using System.Web.UI;
using System.Web.UI.WebControls;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets.ContextMenuBase.Items;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets.ContextMenuBase.Items
{
    /// <summary>
    /// A node that lives in a context menu. This is the base class for all context menu nodes.
    /// </summary>
    [Serializable]
    [ParseChildren(ChildrenAsProperties = true)]
    [ToolboxItem(false)]
    public abstract class Node : IOrder
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="Node"/> class.
        /// </summary>
        protected Node()
        {
            // Starting with an empty collection keeps HasChildren from failing on a fresh node,
            // unless Items is set to null later.
            Items = new NodeCollection();
        }

        /// <summary>
        /// Gets or sets the items.
        /// </summary>
        [PersistenceMode(PersistenceMode.InnerProperty)]
        public NodeCollection Items { get; set; }

        /// <summary>
        /// The rank of the node. Higher ranking descend to the bottom.
        /// </summary>
        public long Rank { get; set; }

        /// <summary>
        /// The Text of the node. This is the top-most level and requires no indentation.
        /// </summary>
        public string Text { get; set; }

        /// <summary>
        /// The Tooltip for the node.
        /// </summary>
        public string Tooltip { get; set; }

        /// <summary>
        /// The OnClientClick for the node. JavaScript code will execute when the user single-clicks.
        /// </summary>
        public string OnClientClick { get; set; }

        /// <summary>
        /// Gets or sets the navigate URL.
        /// </summary>
        /// <value>
        /// The navigate URL.
        /// </value>
        public string NavigateUrl { get; set; }

        /// <summary>
        /// Gets or sets the name of the command.
        /// </summary>
        /// <value>
        /// The name of the command.
        /// </value>
        public string CommandName { get; set; }

        /// <summary>
        /// Gets or sets the command argument.
        /// </summary>
        /// <value>
        /// The command argument.
        /// </value>
        public string CommandArgument { get; set; }

        /// <summary>
        /// Gets a value indicating whether this node is either a leaf or compound node.
        /// </summary>
        public bool HasChildren
        {
            // Checks direct children only.
            get { return this.Items.Any(); }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this node is selected or not.
        /// </summary>
        public bool IsSelected { get; set; }
    }
}
