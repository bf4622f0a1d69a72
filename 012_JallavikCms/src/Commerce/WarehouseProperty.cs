namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Sort and filter fields for warehouses. Most of them come from the warehouse address, region
    /// and country.
    /// </summary>
    public enum WarehouseProperty
    {
        Id = 0,
        Name,
        AddressId,
        AddressCompanyName,
        AddressLine1,
        AddressLine2,
        City,
        RegionId,
        RegionName,
        RegionAlphaCode,
        RegionEnabled,
        PostalCode,
        CountryId,
        CountryName,
        CountryShortIsoCode,
        CountryLongIsoCode,
        CountryEnabled,
        Phone,
        IsValidated,
        IsDefault,
        IsCommercial,
        /// <summary>
        /// The names the commerce data layer (Jallavik.Cms.Commerce) uses: the aliases name the members above, the others are columns of its own.
        /// </summary>
        Company = AddressCompanyName,
        Validated = IsValidated,
        RegionCode = RegionAlphaCode,
        CountryLongCode = CountryLongIsoCode,
        CountryShortCode = CountryShortIsoCode
    }
}
