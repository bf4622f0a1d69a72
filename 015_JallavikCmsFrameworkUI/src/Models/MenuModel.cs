using System;
using System.Collections.Generic;
using Jallavik.Cms.Organization;
using Jallavik.Cms.Framework.UI.Tree;
using System.Collections;
using System.ComponentModel;

namespace Jallavik.Cms.Framework.UI.Models
{
    /// <summary>
    /// Represents the model of the menu system.
    /// </summary>
    /// <seealso cref="Jallavik.Cms.Framework.UI.Models.IErrorModel" />
    /// <seealso cref="System.ComponentModel.IListSource" />
    [Serializable]
    public class MenuModel : IErrorModel, IListSource
    {
        /// <summary>
        /// Gets or sets the identifier.
        /// </summary>
        /// <value>The identifier.</value>
        public long Id { get; set; }

        /// <summary>
        /// Gets or sets the menu list.
        /// </summary>
        /// <value>The menu list.</value>
        public List<MenuBaseData> MenuList { get; set; }

        /// <summary>
        /// Gets or sets the items.
        /// </summary>
        /// <value>The items.</value>
        public TreeNodeCollection Items {get;set;}

        /// <summary>
        /// Gets or sets the error.
        /// </summary>
        /// <value>The error.</value>
        public string Error { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether this instance can edit.
        /// </summary>
        /// <value><c>true</c> if this instance can edit; otherwise, <c>false</c>.</value>
        public bool CanEdit { get; set; }

        /// <summary>
        /// Gets a value indicating whether the collection is a collection of IList
        /// </summary>
        /// <value><c>true</c> if [contains list collection]; otherwise, <c>false</c>.</value>
        public bool ContainsListCollection
        {
            // False tells data binding that GetList returns the menu items themselves, not a list
            // of further lists.
            get { return false; }
        }

        /// <summary>
        /// Gets the list.
        /// </summary>
        /// <returns>IList</returns>
        public IList GetList()
        {
            // Returns the MenuList instance itself, not a copy. It is null if never set. LoadTree
            // fills it with one root entry.
            return this.MenuList;
        }
    }          
}
