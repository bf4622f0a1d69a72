using System;
using System.Security.Permissions;
using System.Web.UI;
using System.Drawing.Design;
using System.Collections;
using System.Xml;
using System.Xml.Serialization;
using System.Web.UI.WebControls;
using System.Web;

namespace Jallavik.Telerik.WebControls.RadEditorUtils
{
    /// <summary>
	/// Toolbars are represented by individual instances of Toolbar objects, 
    /// grouped in the Toolbars collection.
	/// </summary>
    [Serializable]
    public class ToolbarCollection : CollectionBase {
        /// <summary>
        /// Constructor.
        /// </summary>
        public ToolbarCollection()
        {
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        public ToolbarCollection(ToolbarCollection coll)
        {
            // Adds straight to InnerList, so OnValidate does not run for the copied entries. A
            // null coll throws ArgumentNullException.
            InnerList.AddRange(coll);
        }

        /// <summary>
        /// Gets or sets the toolbar at the specified index.
        /// </summary>
        public Toolbar this[int index]
        {
            get { return (Toolbar)List[index]; }
            // Assigning through List runs OnValidate, so a null or non-Toolbar value is rejected
            // before the slot changes.
            set { List[index] = value; }
        }

        /// <summary>
        /// Gets the toolbar with the specified name.
        /// If there is no toolbar with the specified name, null is returned.
        /// </summary>
        public Toolbar this[string name]
        {
            // This indexer is read-only and returns null rather than throwing when no name
            // matches.
            get { return FindToolbarByName(name); }
        }

        /// <summary>
        /// Appends a toolbar at the end of the collection.
        /// </summary>
        public virtual void Add(Toolbar toolbar)
        {
            List.Add(toolbar);
        }

        /// <summary>
        /// Removes the first occurrence of a specific toolbar from the collection. 
        /// Objects not found in the original <see cref="T:System.Collections.CollectionBase"/> 
        /// are ignored.
        /// </summary>
        public virtual void Remove(Toolbar toolbar)
        {
            List.Remove(toolbar);
        }

        /// <summary>
        /// Checks whether the specified toolbar exists in the collection.
        /// </summary>
        public bool Contains(Toolbar toolbar)
        {
            return List.Contains(toolbar);
        }

        /// <summary>
        /// Searches for the specified toolbar and returns the zero-based index
        /// of the first occurrence within the entire Toolbars collection.
        /// </summary>
        public int IndexOf(Toolbar toolbar)
        {
            return List.IndexOf(toolbar);
        }

        /// <summary>
        /// Validates that the value that will be added to the collection is indeed
        /// an object of <see cref="Toolbar"/> type.
        /// </summary>
        protected override void OnValidate(object value)
        {
            base.OnValidate(value);
            // base.OnValidate has already rejected null, so only wrong types reach this check.
            if (!(value is Toolbar))
            {
                throw new ArgumentException("Collection only supports Toolbar objects.");
            }
        }

        /// <summary>
        /// Searches for the toolbar with the specified name and returns it,
        /// or null if there is none.
        /// </summary>
        public Toolbar FindToolbarByName(string name)
        {
            // This is a linear scan with case-sensitive string equality. When names repeat, the
            // lowest index wins, and a null name matches a toolbar whose Name is null.
            for (int i = 0; i < Count; i++)
            {
                if (this[i].Name == name)
                {
                    return this[i];
                }
            }
            return null;
        }

        #region XML/HTML serialization methods

        internal void WriteTo(XmlWriter writer)
        {
            // Every toolbar is written, disabled ones included, with no enclosing element, so the
            // caller owns the surrounding element.
            for (int i = 0; i < Count; i++)
            {
                this[i].WriteTo(writer);
            }
        }

        internal void WriteTo(JavaScriptWriter writer)
        {
            // This tracks whether anything was written instead of testing i > 0, because skipped
            // toolbars mean the first emitted one may sit at any index. With A disabled, B and C
            // give [B,C] with no leading comma. An empty or fully disabled collection yields [].
            bool hasPrev = false;
            writer.Write("[");
            for (int i = 0; i < Count; i++)
            {
                //Skip disabled ones
                if (!this[i].IsEnabled)
                    continue;
                if (hasPrev)
                {
                    writer.Write(",");
                }
                this[i].WriteTo(writer);
                hasPrev = true;
            }
            writer.Write("]");
        }

        #endregion        

    }
}
