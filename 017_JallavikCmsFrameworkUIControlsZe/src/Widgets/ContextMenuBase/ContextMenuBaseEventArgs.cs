using System.ComponentModel;
using System.Web.UI.WebControls;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets.ContextMenuBase.Items;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets.ContextMenuBase
{
    /// <summary>
    /// Specialized event args for strongly-typed context menu events.
    /// </summary>
    [ToolboxItem(false)]
    public sealed class ContextMenuBaseEventArgs : CommandEventArgs
    {
        /// <summary>
        /// The item associated with the event.
        /// </summary>
        private readonly Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets.ContextMenuBase.Items.Node _item;

        /// <summary>
        /// A control passed in which allows the event to be associated with it. This may be null.
        /// </summary>
        private readonly System.Web.UI.Control _control;

        /// <summary>
        /// A value used to define the source of the command.
        /// </summary>
        private readonly object _commandSource;

        /// <summary>
        /// Defaults to true, so the node is processed unless a handler turns this off.
        /// </summary>
        private bool _process = true;

        /// <summary>
        /// Initializes a new instance of the <see cref="ContextMenuBaseEventArgs"/> class.
        /// </summary>
        /// <param name="item">The node.</param>
        /// <param name="control">The attached control.</param>
        /// <param name="commandSource">The command source.</param>
        /// <param name="originalArgs">The original command args.</param>
        public ContextMenuBaseEventArgs(Node item, System.Web.UI.Control control, object commandSource, CommandEventArgs originalArgs)
            : base(originalArgs)
        {
            this._item = item;
            this._control = control;
            this._commandSource = commandSource;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ContextMenuBaseEventArgs" /> class.
        /// </summary>
        /// <param name="item">The node associated with the event</param>
        /// <param name="control">The attached control. This may be null.</param>
        public ContextMenuBaseEventArgs(Node item, System.Web.UI.Control control = null) : this(item, control, null, new CommandEventArgs(string.Empty, null))
        {
        }

        /// <summary>
        /// Null when the short constructor was used.
        /// </summary>
        public object CommandSource
        {
            get { return _commandSource; }
        }

        /// <summary>
        /// Gets the node.
        /// </summary>
        public Node Item
        {
            get { return this._item; }
        }

        /// <summary>
        /// Gets the attached control.
        /// </summary>
        /// <value>
        /// The control.
        /// </value>
        public System.Web.UI.Control InstantiatedControl
        {
            get { return this._control; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether to process the node.
        /// </summary>
        public bool ProcessNode
        {
            get { return this._process; }
            set { this._process = value; }
        }
    }
}
