/*
 * Defines a top-level menu. Its constructor fixes Type to Menu and starts empty folder and
 * template lists, and ParentId is fixed at 0.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using Jallavik.Cms.Common;
using Newtonsoft.Json;


namespace Jallavik.Cms.Organization
{
    [Serializable]
    public class MenuData : MenuBaseData, IMenuData
    {
        public MenuData() : this(string.Empty) { }
        public MenuData(string text)
        {
            Text = text;
            AssociatedTemplates = new List<string>();
            AssociatedFolders = new List<long>();
            Type = EkEnumeration.MenuItemType.Menu;
        }

        public override long ParentId
        {
            get { return 0; }
            // Assignments are ignored, so a top-level menu always reports parent 0.
            set { }
        }

        public string Template { get; set; }
        public long FolderId { get; set; }
        public List<long> AssociatedFolders { get; set; }
        public List<string> AssociatedTemplates { get; set; }
        /// <summary>
        /// These hide the base ImagePath and ImageOverride with separate storage. A value set
        /// through a MenuBaseData reference is not seen through these properties.
        /// </summary>
        public string ImagePath { get; set; }
        public bool ImageOverride { get; set; }
    }
}
