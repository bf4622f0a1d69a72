using System.Collections.Generic;
using System;
using Jallavik.Cms.Common;
using System.Xml.Serialization;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// This class adds members to the EntryData class to hold information about a Kit catalog entry
    /// </summary>
    [Serializable()]
    public class KitData : EntryData
    {
        public KitData()
        {
            EntryType = Common.EkEnumeration.CatalogEntryType.Kit;
        }
        /// <summary>
        /// This class holds a collection of OptionGroupData - a collection of Option Group Information
        /// </summary>
        public List<OptionGroupData> OptionGroups
        {
            get { return this._kitGroupList; }
            set { this._kitGroupList = value; }
        }
        /// <summary>
        /// This class holds a collection of OptionGroupData - a collection of Option Group Information
        /// </summary>
        protected List<OptionGroupData> _kitGroupList = new List<OptionGroupData>(); // Class to hold option group objects within the business object DataObject

    }
}
