namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Calculates the tax part of a basket; ObjectFactory.GetTaxCalculator returns the mapped implementation.
    /// </summary>
    public interface ITaxCalculator : IFulfillmentCalculator
    {
    }
}
