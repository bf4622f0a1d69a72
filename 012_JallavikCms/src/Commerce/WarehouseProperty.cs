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
        IsCommercial
    }
}
