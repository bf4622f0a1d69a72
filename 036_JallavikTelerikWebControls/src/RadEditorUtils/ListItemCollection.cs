using System;
using System.Collections;
using System.Xml;
using System.Security.Permissions;

namespace Jallavik.Telerik.WebControls.RadEditorUtils
{
    /// <summary>
	/// Represents a sequential collection of objects of type ListItem.
	/// </summary>
    [Serializable]
    public class ListItemCollection : CollectionBase {
        /// <summary>
        /// Constructor.
        /// </summary>
        public ListItemCollection()
        {
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        public ListItemCollection(ListItemCollection coll)
        {
            // Entries copied from coll bypass OnValidate, so they are not type-checked again. A
            // null coll throws ArgumentNullException.
            InnerList.AddRange(coll);
        }

        /// <summary>
        /// Gets or sets the ListItem at the specified index.
        /// </summary>
        public ListItem this[int index]
        {
            get { return (ListItem)List[index]; }
            // Assigning through List runs OnValidate, which rejects null and non-ListItem values.
            set { List[index] = value; }
        }

        /// <summary>
        /// Appends an item at the end of the collection.
        /// </summary>
        public virtual void Add(ListItem value)
        {
            List.Add(value);
        }

        /// <summary>
        /// Removes the first occurrence of a specific item from the collection. 
        /// Objects not found in the original <see cref="T:System.Collections.CollectionBase"/> 
        /// are ignored.
        /// </summary>
        public virtual void Remove(ListItem value)
        {
            List.Remove(value);
        }

        /// <summary>
        /// Checks whether the specified item exists in the collection.
        /// </summary>
        public bool Contains(ListItem value)
        {
            return List.Contains(value);
        }

        /// <summary>
        /// Searches for the specified item and returns the zero-based index
        /// of the first occurrence within the entire ListItemCollection.
        /// </summary>
        public int IndexOf(ListItem value)
        {
            return List.IndexOf(value);
        }

        /// <summary>
        /// Validates that the value that will be added to the collection is indeed
        /// an object of <see cref="ListItem"/> type.
        /// </summary>
        protected override void OnValidate(object value)
        {
            base.OnValidate(value);
            // Null never gets this far, because base.OnValidate throws for it first.
            if (!(value is ListItem))
            {
                throw new ArgumentException("Collection only supports ListItem objects.");
            }
        }

        #region XML/HTML serialization methods

        internal void WriteTo(XmlWriter writer)
        {
            // Items are written in order with no enclosing element. An empty collection writes
            // nothing.
            for (int i = 0; i < List.Count; i++)
            {
                ((ListItem)this.InnerList[i]).WriteTo(writer);
            }
        }

        internal void WriteTo(JavaScriptWriter writer)
        {
            // No item is skipped here, so only the first item goes without a comma. Two items give
            // [A,B], and none gives [].
            bool hasPrev = false;
            writer.Write("[");
            for (int i = 0; i < List.Count; i++)
            {
                if (hasPrev)
                {
                    writer.Write(",");
                }
                ((ListItem)this.InnerList[i]).WriteTo(writer);
                hasPrev = true;
            }
            writer.Write("]");
        }

        #endregion            
    }
}
