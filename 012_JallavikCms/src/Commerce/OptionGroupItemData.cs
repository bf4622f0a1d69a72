using System.Xml.Schema;
using System.Xml.Serialization;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{

    /// <summary>
    /// This class holds information about group item and is contained within OptionGroupData
    /// </summary>
    [System.Serializable()]
    public class OptionGroupItemData : EntryGroupItemData
    {
        public OptionGroupItemData() { }
        /// <summary>
        /// -1 for id and group id marks an option that is not attached yet.
        /// </summary>
        public OptionGroupItemData(string optionName, decimal priceModification) : this(-1, -1, optionName, priceModification) { }
        public OptionGroupItemData(long id, long groupId, string optionName, decimal priceModification)
        {
            _id = id;
            _groupId = groupId;
            _name = optionName;
            _priceModValue = priceModification;
        }

        #region Public Properties

        public string Name { get { return _name; } set { _name = value; } }
        /// <summary>
        /// Not taken into account by KitConfigData.PriceModifier, which always adds
        /// PriceModification as an amount.
        /// </summary>
        public EkEnumeration.PriceModificationType PriceModificationType { get { return _priceModType; } set { _priceModType = value; } }        

		/// <summary>
		/// The price of the item as a decimal. In a native currency amount; a base currency amount is not required.
		/// </summary>
		public decimal PriceModification { get { return _priceModValue; } set { _priceModValue = value; } }
        public string ExtraText { get { return _extraText; } set { _extraText = value; } }
        /// <summary>
        /// An int here while EntryData.CurrencyId is a long.
        /// </summary>
        public int CurrencyId { get { return _currencyId; } set { _currencyId = value; } }

        #endregion

        #region Private Members

        private string _name = "";
        private EkEnumeration.PriceModificationType _priceModType;
        private decimal _priceModValue;
        private string _extraText = "";
        private int _currencyId;

        #endregion
    }
}
