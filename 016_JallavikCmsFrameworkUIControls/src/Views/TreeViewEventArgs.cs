/*
 * Event data for tree view events, carrying the node being handled, an optional instantiated
 * control and command source, and a ProcessNode flag. NodeCreated handlers can clear that flag to
 * stop the base view from building and binding that node.
 */
using System.ComponentModel;
using System.Web.UI;
using System.Web.UI.WebControls;
using Jallavik.Cms.Framework.UI.Tree;

namespace Jallavik.Cms.Framework.UI.Controls.Views
{
    [ToolboxItem(false)]
    public sealed class TreeViewEventArgs : CommandEventArgs
    {

        private readonly ITreeNode _item;
        private readonly object _commandSource;
        /// <summary>
        /// Defaults to true, so every node is rendered unless a handler opts out.
        /// </summary>
        private bool _process = true;
        public object CommandSource
        {
            get
            {
                return this._commandSource;
            }
        }

        /// <summary>
        /// The Node associated with this event
        /// </summary>
        public ITreeNode Item
        {
            get
            {
                return this._item;
            }
        }

        /// <summary>
        /// Determines wether or not this node should be generated in the view
        /// </summary>
        public bool ProcessNode
        {
            get
            {
                return this._process;
            }

            // Set to false in a NodeCreated handler to skip this node and its nested list.
            set
            {
                this._process = value;
            }
        }
        public System.Web.UI.Control InstantiatedControl { get; private set; }
        public TreeViewEventArgs(ITreeNode item, Control control, object commandSource, CommandEventArgs originalArgs) : base(originalArgs)
        {
           this._item = item;
           this.InstantiatedControl = control;
           this._commandSource = commandSource;
        }

        /// <summary>
        /// Chains to the full constructor with an empty command name, a null argument and no
        /// command source.
        /// </summary>
        public TreeViewEventArgs(ITreeNode item, Control control = null): this(item, control, null, new CommandEventArgs(string.Empty, null))
        {
           
        }
    }

}
