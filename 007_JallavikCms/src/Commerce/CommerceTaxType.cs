namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// The kinds of tax rate, as the tax type ids of the rates (TaxRateData.TypeId) store them.
    /// </summary>
    public enum CommerceTaxType
    {
        PostalCode = 1,
        Region = 2,
        Country = 3
    }
}
