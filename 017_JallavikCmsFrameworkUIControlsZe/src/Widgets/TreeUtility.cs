/*
 * Static helpers for the tree managers. They split and join '^'-separated node id lists, search
 * node trees by id, walk up through parents in a flat node list, parse numbers with fallbacks and
 * set each node's client action. SetNodeAction calls SetNodeActionString first and then turns a
 * More node into a paging placeholder.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.UI;
using Jallavik.Cms.Common;
using Jallavik.Cms.Framework.UI.Tree;
using System.ComponentModel;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    [ToolboxItem(false)]
    [ParseChildren(ChildrenAsProperties = true)]
    internal static class TreeUtility
    {
        private const char NodeDelimiter = '^';

        /// <summary>
        /// Returns null rather than an empty array for null or empty input; "a^b" gives ["a","b"].
        /// </summary>
        internal static string[] ParseSelectedNodes(string nodeIDs)
        {
            if (!string.IsNullOrEmpty(nodeIDs))
            {
                return nodeIDs.Split(NodeDelimiter);
            }
            return null;
        }

        /// <summary>
        /// ["a","b"] gives "a^b"; null gives an empty string, which the parse methods turn back
        /// into null.
        /// </summary>
        internal static string JoinSelectedNodes(string[] selectedNodes)
        {
            if (selectedNodes != null)
            {
                return string.Join(NodeDelimiter.ToString(), selectedNodes);
            }
            return string.Empty;
        }

        internal static string[] ParseExpandedNodes(string nodeIDs)
        {
            if (!string.IsNullOrEmpty(nodeIDs))
            {
                return nodeIDs.Split(NodeDelimiter);
            }
            return null;
        }

        internal static string JoinExpandedNodes(string[] expandedNodes)
        {
            if (expandedNodes != null)
            {
                return string.Join(NodeDelimiter.ToString(), expandedNodes);
            }
            return string.Empty;
        }

        /// <summary>
        /// Searches depth-first, checking each parent before its children, and returns the first
        /// node whose Id matches; a null id or list gives null.
        /// </summary>
        internal static ITreeNode GetNode(string id, IEnumerable<ITreeNode> nodes)
        {
            if (id == null || nodes == null)
            {
                return null;
            }
            foreach (ITreeNode node in nodes)
            {
                if (node.Id == id)
                {
                    return node;
                }
                if (node.Items != null)
                {
                    var childNode = GetNode(id, node.Items);
                    if (childNode != null)
                    {
                        return childNode;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Marks every ancestor expanded; select reaches only the direct parent, because the
        /// recursive call passes the default false.
        /// </summary>
        internal static void ExpandAncestors<T>(T node, IList<T> flatList, bool select = false) where T : class, ITreeNode, new()
        {
            var parent = GetParent(node, flatList);
            if (parent != null)
            {
                parent.Expanded = true;
                parent.Selected = parent.Selected || select;
                ExpandAncestors(parent, flatList);
            }
        }

        internal static T GetParent<T>(T node, IList<T> flatList) where T : class, ITreeNode, new()
        {
            // The ParentId != Id check stops a node that names itself as its parent from recursing
            // forever.
            if (node != null && !string.IsNullOrEmpty(node.ParentId) && node.ParentId != node.Id && flatList != null)
            {
                string parentID = node.ParentId;
                // First throws if no node in flatList has the parent id.
                return flatList.Where(f => f.Id == parentID).First();
            }
            return null;
        }

        internal static int GetInt(string text, int defaultValue)
        {
            int result;
            // Blank, non-numeric or out-of-range text returns defaultValue, so "12" gives 12 while
            // "abc" or "99999999999" gives the default.
            if (!String.IsNullOrWhiteSpace(text) && Int32.TryParse(text, out result))
            {
                return result;
            }
            return defaultValue;
        }

        internal static long GetLong(string text, long defaultValue)
        {
            long result;
            if (!String.IsNullOrWhiteSpace(text) && Int64.TryParse(text, out result))
            {
                return result;
            }
            return defaultValue;
        }

        /// <summary>
        /// HasChildren, ChildrenNotLoaded and Expanded are read as they stand at call time.
        /// </summary>
        internal static void SetNodeAction(ITreeNode node, TreeSelectionMode selectionMode = TreeSelectionMode.None, string pagingText = "more...", int NextPageNumber = 1)
        {
            // specify the selection mode on the data node if not specified.
            node.SelectionMode = selectionMode;
            // set action value to matching client side callback
            SetNodeActionString(node);

            // setup paging sibling node
            if (node.More)
            {
                node.Text = pagingText;
                node.NavigateUrl = "#";
                // Uses the node's own Id only when ParentId is null; ParentId 7 with page 2 gives
                // targetId_7_nextPage_2.
                node.Id = "targetId_" + (node.ParentId ?? node.Id) + "_nextPage_" + NextPageNumber;
                node.Type = "moreSiblingsPlaceholder";
                node.SelectionMode = TreeSelectionMode.None;
                node.CanHaveChildren = false;
                node.HasChildren = false;
                // Items must be non-null for a More node, or Clear fails.
                node.Items.Clear();
            }
        }

        /// <summary>
        /// More takes precedence. A node with children gets LoadChildren when its children are not
        /// loaded, or ToggleShowChildren when they are loaded but collapsed. An expanded loaded
        /// node or a leaf keeps its existing Action.
        /// </summary>
        internal static void SetNodeActionString(ITreeNode node)
        {
            if (node.More)
            {
                node.Action = "GetMore";
            }
            else if (node.HasChildren)
            {
                if (node.ChildrenNotLoaded)
                {
                    node.Action = "LoadChildren";
                }
                else if (!node.Expanded)
                {
                    node.Action = "ToggleShowChildren";
                }
            }
        }
    }
}
