/*
 * Gives menus and menu items a common shape: display text, link, ordering and a child collection.
 * ParentId is left to each subclass, and Type can be set only from derived classes.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using Jallavik.Cms.Common;
using Jallavik.Cms.Common.Calendar;

namespace Jallavik.Cms.Organization
{
    [Serializable]
    public abstract class MenuBaseData : CmsData<MenuBaseData>
    {
        protected MenuBaseData()
        {
            // Items starts as an empty list so a new menu can be filled without a null check. Its
            // public setter can still replace the list, including with null.
            Items = new List<IMenuItemData>();
        }

        public abstract long ParentId { get; set; }

        public string Text { get; set; }

        public EkEnumeration.MenuItemType Type { get; protected set; }

        public string Href { get; set; }

        public string Target { get; set; }

        /// <summary>
        /// This will contain the ID of any Parent menu in heriarchy.
        /// </summary>
        public long AncestorId { get; set; }
        public string Description { get; set; }
        public int Ordinal { get; set; }
        public ICollection<IMenuItemData> Items { get; set; }
        public string ImagePath { get; set; }
        public bool ImageOverride { get; set; }
    }
}
