/*
 * Defines the shared vocabulary for the menu and tree controls: enums for refiner value types,
 * sort direction and menu display source, a criteria contract that fetches a list with optional
 * paging and ordering, and the delegates, event arguments and interfaces that menu and tree views
 * use to report changes and expose a child placeholder.
 */
using System;
using Jallavik.Cms;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Framework.UI.Controls
{
    [Serializable]
    public enum RefinerType
    {
        Date,
        Decimal,
        Integer,
        String
    }

    [Serializable]
    public enum SortablePropertyDirection
    {
        Ascending,
        Descending
    }

    public interface ICriteria
    {
        object GetList();

        /// <summary>
        /// Paged and ordered variant; the parameterless overload takes no ordering arguments.
        /// </summary>
        object GetList(PagingInfo pagingInfo, String orderByFieldText, EkEnumeration.OrderByDirection orderByDirection);

        EkEnumeration.OrderByDirection OrderByDirection { get; set; }

        PagingInfo PagingInfo { get; set; }

        /// <summary>
        /// Read-only here, unlike the direction and paging settings.
        /// </summary>
        String OrderByFieldText { get; }
    }

    /// <summary>
    /// Values run 0 to 3 in declaration order.
    /// </summary>
    public enum MenuDisplayType : int
    {
        Content,
        Folder,
        Collection,
        Taxonomy
    }
}

namespace Jallavik.Cms.Framework.UI.Controls.Views {

    using UI = System.Web.UI;

    public delegate void MenuItemChangedHandler(object sender, FlexMenuEventArgs menuEventArgs);

    public interface ISmartFlexMenuControl
    {
        event MenuItemChangedHandler MenuItemChanged;
    }

    public class FlexMenuEventArgs : EventArgs
    {
        public long CurrentMenuItemId { get; set; }
    }

    /// <summary>
    /// Signature for Delegate used in NodeCreated, NodeBound, ListCreated, ListBound events
    /// </summary>
    public delegate void TreeViewEventHandler( Object sender, TreeViewEventArgs e );

  
    /// <summary>
    /// Interface to get the placeholder to get child in the control
    /// </summary>
    public interface ITreeViewPlaceHolder
    {
        /// <summary>
        /// When a template implements this, the tree view uses this control directly instead of
        /// searching the template's controls by ID.
        /// </summary>
        UI.Control PlaceHolder { get; }
    }
}
