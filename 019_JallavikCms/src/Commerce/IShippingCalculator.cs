namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Calculates the shipping part of a basket; ObjectFactory.GetShippingCalculator returns the mapped implementation.
    /// </summary>
    public interface IShippingCalculator : IFulfillmentCalculator
    {
    }
}
