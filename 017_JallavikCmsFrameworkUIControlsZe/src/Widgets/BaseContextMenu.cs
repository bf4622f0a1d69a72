/*
 * Builds a context menu's Items from strategy objects, some supplied by a subclass and some by a
 * target control. During init it looks up the control named by AssociatedControlID under the
 * parent, and if that control is an IContextMenu it marks it associated and keeps it. On load it
 * adds the menu nodes of the merged strategies and subscribes to the target's
 * CollectionChangedEvent. If that event fires before pre-render, the items are cleared and rebuilt
 * from a fresh lookup, and the menu is data-bound again.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Utilities;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// Base Context Menu
    /// Any Context Menu (a.k.a. list of buttons and what modes they should appear in) must extend this class.
    /// </summary>
    public abstract class BaseContextMenu : Jallavik.Cms.Framework.UI.Controls.ZenteTo.ContextMenuBase
    {
        /// <summary>
        /// Only the target's change event sets this, and nothing resets it, so once set every later
        /// pre-render of this instance rebuilds the items.
        /// </summary>
        private bool _hasACollectionChanged = false;
        /// <summary>
        /// Stays null when the ID matches no control or matches one that is not an IContextMenu;
        /// OnLoad then adds no items and subscribes to nothing.
        /// </summary>
        private IContextMenu editorMenu = null;

        public abstract ICollection<IContextMenuStrategy> RetrieveStrategies();

        /// <summary>
        /// Gets or sets the associated control ID.
        /// </summary>
        /// <value>The associated control ID.</value>
        public string AssociatedControlID { get; set; }

        /// <summary>
        /// Raises the <see cref="System.Web.UI.Control.Init"/> event.
        /// </summary>
        /// <param name="e">An <see cref="System.EventArgs"/> object that contains the event data.</param>
        protected override void OnInit(EventArgs e)
        {
            // The ID is required even though a missing target control is tolerated further down.
            if (string.IsNullOrEmpty(AssociatedControlID))
            {
                throw new ArgumentNullException("AssociatedControlID is required.", new Exception());
            }

            var targetControl = ControlUtilities.FindControl(this.Parent, AssociatedControlID);

            if (targetControl != null)
            {
                editorMenu = targetControl as IContextMenu;
                if (editorMenu != null)
                {
                    // The target is marked before base.OnInit runs, so it is flagged during this
                    // menu's own init.
                    editorMenu.IsAssociated = true;
                }
            }

            base.OnInit(e);
        }

        protected override void OnLoad(EventArgs e)
        {
            if (editorMenu != null)
            {
                LoadStrategies(editorMenu);
                // The handler is attached only after the first load, so only changes raised later
                // set the flag.
                editorMenu.CollectionChangedEvent += EditorMenu_CollectionChangedEvent;
            }

            base.OnLoad(e);
        }

        protected override void OnPreRender(EventArgs e)
        {
            if (_hasACollectionChanged)
            {
                // Clearing first stops the nodes added during OnLoad from appearing twice after
                // the reload.
                Items.Clear();
                LoadStrategies();
                this.DataBind();
            }

            base.OnPreRender(e);
        }

        void EditorMenu_CollectionChangedEvent(object sender, EventArgs args)
        {
            _hasACollectionChanged = true;
        }

        /// <summary>
        /// With no argument the target is found again from AssociatedControlID. A strategy whose
        /// node list is null adds nothing, and nodes are appended in strategy order.
        /// </summary>
        private void LoadStrategies(IContextMenu contextMenu = null)
        {
            if (contextMenu == null)
            {
                var targetControl = ControlUtilities.FindControl(this.Parent, AssociatedControlID);

                if (targetControl != null)
                {
                    contextMenu = targetControl as IContextMenu;
                }
            }

            if (contextMenu != null)
            {
                foreach (IContextMenuStrategy filter in GetStrategies(contextMenu))
                {
                    ICollection<ContextMenuBase.Items.Node> nodes = filter.GetMenuItems();

                    if (nodes != null)
                    {
                        foreach (ContextMenuBase.Items.Node node in nodes)
                        {
                            this.Items.Add(node);
                        }
                    }
                }
            }
        }

        private IEnumerable<IContextMenuStrategy> GetStrategies(IContextMenu contextMenu)
        {
            // If the target returns null, only this menu's strategies are used. Otherwise this
            // menu's come first, and Union drops any target strategy that is equal, by default
            // equality, to one already present.
            ICollection<IContextMenuStrategy> filters = contextMenu.RetrieveStrategies();

            if (filters == null)
            {
                return RetrieveStrategies();
            }
            else
            {
                ICollection<IContextMenuStrategy> mergedFilters = RetrieveStrategies().Union(filters).ToList();

                return mergedFilters;
            }
        }
    }
}
