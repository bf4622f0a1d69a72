using System.Runtime.Serialization;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Sort and filter fields for tier prices, one per quantity tier.
    /// </summary>
    public enum TierPriceProperty
    {
        [EnumMember]
        Id,
        [EnumMember]
        TierQuantity,
        [EnumMember]
        SalePrice,
        [EnumMember]
        ListPrice,
        [EnumMember]
        CurrencyId,
        [EnumMember]
        EntryId,
        [EnumMember]
        CurrencyAlphaIsoCode,
        [EnumMember]
        IsFloatedPrice,
        [EnumMember]
        RecurrenceId,
        /// <summary>
        /// The names the commerce data layer (Jallavik.Cms.Commerce) uses: the aliases name the members above, the others are columns of its own.
        /// </summary>
        PriceId = Id,
        TierPriceId = Id,
        Quantity = TierQuantity,
        AlphaIsoCode = CurrencyAlphaIsoCode
    }
}
