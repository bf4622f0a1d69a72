using System;
using Jallavik.Cms.Common;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Xml.Serialization;

namespace Jallavik.Cms.Organization
{
    #region Classes

    #region Menu Item

    [Serializable]
    public class MenuItemData : MenuBaseData, IMenuItemData
    {
        #region Properties

        /// <summary>
        /// Identifies the referenced item. Subclasses may fix it to 0.
        /// </summary>
        public long ItemId { get; set; }

        /// <summary>
        /// Unlike MenuData, a menu item stores the ParentId it is given.
        /// </summary>
        public override long ParentId { get; set; }

        #endregion
    }

    [Serializable]
    public class SubMenuData : MenuData, IMenuItemData
    {
        public SubMenuData() : this(string.Empty) { }
        /// <summary>
        /// This constructor does not chain to MenuData(string), which would set Type to Menu. It
        /// repeats that setup itself with Type set to SubMenu.
        /// </summary>
        public SubMenuData(string text)
        {
            Text = text;
            Type = EkEnumeration.MenuItemType.SubMenu;
            AssociatedTemplates = new List<string>();
            AssociatedFolders = new List<long>();
        }
        public long ItemId { get; set; }
        /// <summary>
        /// Overrides MenuData's fixed 0 so that a submenu can record its parent.
        /// </summary>
        public override long ParentId { get; set; }
    }
    
    [Serializable]
    public class LinkMenuItemData : MenuItemData
    {

        #region Constructors

        /// <summary>
        /// Defaults to parent 0 with empty text and href.
        /// </summary>
        public LinkMenuItemData() : this(0, string.Empty, string.Empty) { }
        /// <summary>
        /// Constructor for the <see cref="LinkMenuItemData"/> class.
        /// </summary>
        /// <param name="parentId">The menu item's parent ID.</param>
        /// <param name="text">The link menu item's text.</param>
        /// <param name="href">The link menu item's href.</param>
        public LinkMenuItemData(long parentId, string text = "", string href = "")
        {
            Text = text;
            Href = href;
            Type = EkEnumeration.MenuItemType.Link;
            ParentId = parentId;
        }

        #endregion

        #region Properties
        /// <summary>
        ///  A Link menu item does not have an ID since it doesn't need to be referenced.
        /// </summary>
        public new long ItemId { get { return 0; } set { } }

        #endregion
    }

    [Serializable]
    public class LibraryMenuItemData : MenuItemData
    {

        #region Constructors

        public LibraryMenuItemData() : this(0, 0, string.Empty) { }
        /// <summary>
        /// Constructor for the <see cref="LibraryMenuItemData"/> class.
        /// </summary>
        /// <param name="itemId">The ID of the library menu item.</param>
        /// <param name="parentId">The menu item's parent ID.</param>
        /// <param name="text">The library menu item's text.</param>
        public LibraryMenuItemData(long itemId, long parentId, string text)
        {
            ItemId = itemId;            
            Text = text;
            Type = EkEnumeration.MenuItemType.Library;
            ParentId = parentId;
        }

        #endregion

        #region Properties


        /// <summary>
        /// A library item always reports the LibraryItem content type, and this member has no
        /// setter.
        /// </summary>
        public EkEnumeration.CMSContentType ContentType { get { return EkEnumeration.CMSContentType.LibraryItem; } }

        #endregion
    }

    [Serializable]
    [DataContract]
    public class ContentMenuItemData : MenuItemData
    {
        #region Constructors

        public ContentMenuItemData() : this(0,0) { }
        /// <summary>
        /// Constructor for the <see cref="ContentMenuItemData"/> class.
        /// </summary>
        /// <param name="itemId">The ID of the content menu item.</param>
        /// <param name="parentId">The menu item's parent ID.</param>
        public ContentMenuItemData(long itemId, long parentId)
        {
            // Text is not set here, so it stays null unless assigned later.
            ItemId = itemId;

            Type = EkEnumeration.MenuItemType.Content;
            ParentId = parentId;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Href can be read publicly, but only this assembly can set it through this type.
        /// </summary>
        public new string Href { get { return base.Href; } internal set {base.Href = value; } }
        public EkEnumeration.MenuItemLinkType LinkType { get; set; }
        /// <summary>
        /// The enum is excluded from XML and exposed as an int for the data contract. For example,
        /// a content type with underlying value 3 is stored as ContentTypeId 3.
        /// </summary>
        [XmlIgnore]
        public EkEnumeration.CMSContentType ContentType
        {
            get { return (EkEnumeration.CMSContentType)ContentTypeId; }
            set { ContentTypeId=(int) value; }
        }
        [DataMember]
        private int ContentTypeId { get; set; }
        #endregion
    }
    #endregion
    
    #endregion
}
