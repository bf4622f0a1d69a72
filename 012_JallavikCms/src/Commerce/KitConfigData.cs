using System.Collections.Generic;
using System;
using System.Xml.Serialization;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Holds configuration data for a KitData object
    /// </summary>
    [Serializable()]
    public class KitConfigData
    {
        /// <summary>
        /// Create a new KitConfigData object
        /// </summary>
        public KitConfigData()
        { }

        /// <summary>
        /// Option Groups in the Kit
        /// </summary>
        public List<OptionGroupData> Groups
        {
            get { return _groups; }
            // Setting null makes PriceModifier and GetGroupIndex throw.
            set { _groups = value; }
        }
        private List<OptionGroupData> _groups = new List<OptionGroupData>();

        /// <summary>
        /// Configuration ID
        /// </summary>
        public long Id
        {
            get { return _iId; }
            set { _iId = value; }
        }
        private long _iId;

        /// <summary>
        /// Basket Item Id
        /// </summary>
        public long BasketItemId
        {
            get { return _BasketItemId; }
            set { _BasketItemId = value; }
        }
        private long _BasketItemId;

        /// <summary>
        /// Returns the total price modifier for the selected options
        /// </summary>
        public decimal PriceModifier
        {
            get
            {
                decimal cost = 0.00M;
                for (int g = 0; g < _groups.Count; g++)
                {
                    for (int o = 0; o < _groups[g].Options.Count; o++)
                    {
                        cost = cost + _groups[g].Options[o].PriceModification;
                    }
                }
                return cost;
            }
        }

        /// <summary>
        /// Returns the position (index location) of the specified group.
        /// </summary>
        /// <param name="groupId">The group ID to find</param>
        /// <returns>Zero based position (Group.ItemAt(position))</returns>
        public int GetGroupIndex(long groupId)
        {
            int i = -1;
            for (int g = 0; g < _groups.Count; g++)
            {
                if (_groups[g].Id == groupId)
                {
                    i = g;
                    break;
                }
            }
            return i;
        }
    }
}
