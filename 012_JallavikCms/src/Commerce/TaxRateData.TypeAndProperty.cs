using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Values start at 1, so a default of zero matches none of them.
    /// </summary>
    public enum TaxRateType
    {
        PostalSalesTax = 1,
        RegionSalesTax = 2,
        CountrySalesTax = 3
    }

    /// <summary>
    /// Sort and filter fields for tax rates, including names joined in from class, type, region and
    /// country.
    /// </summary>
    public enum TaxRateProperty
    {
        RateId,
        TaxClassId,
        TaxClassName,
        Rate,
        TaxTypeId,
        TaxTypeName,
        TaxTypePrecedence,
        TaxTypeItemId,
        PostalCode,
        RegionId,
        Region,
        CountryId,
        Country,
        /// <summary>
        /// The names the commerce data layer (Jallavik.Cms.Commerce) uses: the aliases name the members above, the others are columns of its own.
        /// </summary>
        Id = RateId,
        TaxRateId = RateId,
        TypeItemId = TaxTypeItemId,
        RegionName = Region,
        CountryName = Country
    }
}
