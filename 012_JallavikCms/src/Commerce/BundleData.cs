using System.Collections.Generic;
using Jallavik.Cms.Common;
using System.Xml.Serialization;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Holds information about a bundle catalog entry.
    /// </summary>
    [System.Serializable()]
    public class BundleData : EntryData
    {
        #region Constructors

        /// <summary>
        /// Create a new instance of a Bundle object
        /// </summary>
        public BundleData()
        {
            // Set by the constructor, but EntryType stays writable and can be changed later.
            this.EntryType = EkEnumeration.CatalogEntryType.Bundle;
        }

        #endregion Constructors

        #region Property

        /// <summary>
        /// A list of non-bundle products that make up this group.
        /// </summary>
        public List<EntryData> BundledItems
        {
            get
            {
                return this.bundleItemList;
            }
            set
            {
                this.bundleItemList = value;
            }
        }

        #endregion

        #region Member Variables

        private List<EntryData> bundleItemList = new List<EntryData>();

        #endregion Member Variables
    }
}
