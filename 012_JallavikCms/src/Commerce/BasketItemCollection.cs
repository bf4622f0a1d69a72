/*
 * Keeps basket items in a List and adds List search and bulk-add helpers; the constructor passes a
 * List so the cast of Items in each helper succeeds.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Collection of BasketItemData Classes for a Basket
    /// </summary>
    [Serializable()]
    public class BasketItemCollection : Collection<BasketItem>
    {
        /// <summary>
        /// Default Constructor
        /// </summary>
        public BasketItemCollection() : base(new List<BasketItem>()) { }

        /// <summary>
        /// Find returns null when nothing matches, and FindIndex returns -1.
        /// </summary>
        public BasketItem Find(Predicate<BasketItem> match) { return ((List<BasketItem>)base.Items).Find(match); }
        public List<BasketItem> FindAll(Predicate<BasketItem> match) { return ((List<BasketItem>)base.Items).FindAll(match); }
        public int FindIndex(Predicate<BasketItem> match) { return ((List<BasketItem>)base.Items).FindIndex(match); }

        /// <summary>
        /// Writes to the inner list directly, skipping Collection.InsertItem, so an InsertItem
        /// override does not see these items.
        /// </summary>
        public void AddRange(IEnumerable<BasketItem> collection) { ((List<BasketItem>)base.Items).AddRange(collection); }
    }
}
