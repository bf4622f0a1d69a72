/*
 * Defines the common shape of a node in the UI trees. It covers identity and position (Id,
 * ParentId, RootId, Path, Level, Rank), child items, display and state flags, and paging of
 * children. It also holds command and navigation settings, a Hashtable of custom values, and
 * cloning.
 */
using System;
using System.Collections;

namespace Jallavik.Cms.Framework.UI.Tree
{
    public interface ITreeNode
    {
        string Id { get; set; }
        string ParentId { get; set; }
        string RootId { get; set; }
        string Path { get; set; }
        int Level { get; set; }
        long Rank { get; set; }
        bool CanHaveChildren { get; set; }
        TreeNodeCollection Items { get; set; }

        string Text { get; set; }
        string Type { get; set; }
        string SubType { get; set; }
        string Action { get; set; }
        bool Enabled { get; set; }
        bool Visible { get; set; }
        bool Selected { get; set; }
        bool More { get; set; }
        int NextPageNumber { get; set; }
        bool HasChildren { get; set; }
        bool Expanded { get; set; }
        bool ChildrenNotLoaded { get; set; }

        string CommandName { get; set; }
        string CommandArgument { get; set; }
        /// <summary>
        /// SelectionModeString is get-only, unlike the settable SelectionMode, so it cannot be set
        /// through this interface.
        /// </summary>
        string SelectionModeString { get; }
        TreeSelectionMode SelectionMode { get; set; }
        string NavigateUrl { get; set; }
        string OnClientClick { get; set; }
        bool ClickCausesPostback { get; set; }
        Hashtable Custom { get; set; }
        /// <summary>
        /// CustomKey is write-only, and this interface offers no way to read it back.
        /// </summary>
        string CustomKey { set; }
        /// <summary>
        /// Both Clone parameters are optional and default to null.
        /// </summary>
        ITreeNode Clone(ITreeNode target = null, ITreeNode source = null);
    }
}
