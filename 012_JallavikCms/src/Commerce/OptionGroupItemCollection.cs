/*
 * Wraps option group items in a Collection that also offers List-style searching and bulk adding.
 * Every helper casts Items back to the List handed to the base constructor.
 */
namespace Jallavik.Cms.Commerce
{
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;

    [Serializable]
    public class OptionGroupItemCollection : Collection<OptionGroupItemData>
    {
        /// <summary>
        /// The base Collection stores items in this List, which is why the casts in the helpers
        /// below succeed.
        /// </summary>
        public OptionGroupItemCollection() : base(new List<OptionGroupItemData>())
        {
        }

        /// <summary>
        /// Returns null when nothing matches; FindIndex returns -1 and FindAll an empty list in
        /// that case.
        /// </summary>
        public OptionGroupItemData Find(Predicate<OptionGroupItemData> match)
        {
            return ((List<OptionGroupItemData>)this.Items).Find(match);
        }

        public List<OptionGroupItemData> FindAll(Predicate<OptionGroupItemData> match)
        {
            return ((List<OptionGroupItemData>)this.Items).FindAll(match);
        }

        public int FindIndex(Predicate<OptionGroupItemData> match)
        {
            return ((List<OptionGroupItemData>)this.Items).FindIndex(match);
        }

        /// <summary>
        /// Appends straight to the inner list, so Collection's InsertItem is not called for these
        /// items.
        /// </summary>
        public void AddRange(IEnumerable<OptionGroupItemData> collection){
            ((List<OptionGroupItemData>)this.Items).AddRange(collection);
        }
    }
}
