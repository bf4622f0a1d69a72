using Jallavik.Cms.Common;
using System.Xml.Serialization;
namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// This class holds information about a group, and is the parent class for OptionGroupItemData - it holds a collection of OptionGroupItemData
    /// </summary>
    [System.Serializable()]
    public class OptionGroupData : EntryGroupData
    {
        public OptionGroupData() { }
        /// <summary>
        /// -1 for id and entry id marks a group that is not stored yet, and the image starts empty.
        /// </summary>
        public OptionGroupData(string groupName, string description) : this(-1, groupName, description, "", -1) { }
        public OptionGroupData(long id, string groupName, string description, string image, long entryId)
        {
            this.Id = id;
            this.Name = groupName;
            this.Description = description;
            this.Image = image;
            this.EntryId = entryId;
            // Every constructor with arguments sets the type to InformationOnly. The parameterless
            // one leaves the enum default.
            this.GroupType = Jallavik.Cms.Common.EkEnumeration.EntryGroupType.InformationOnly;
        }
        
        // information about the group item
        public string Image { get { return this._img; } set { this._img = value; } }
        /// <summary>
        /// Setting null makes KitConfigData.PriceModifier throw for that group.
        /// </summary>
        public OptionGroupItemCollection Options { get { return this._groupOptions; } set { this._groupOptions = value; } }

        private string _img = "";
        // option group item collection to hold all the options within a group
        private OptionGroupItemCollection _groupOptions = new OptionGroupItemCollection();
    }
}
