namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Calculates the coupon part of a basket; ObjectFactory.GetCouponCalculator returns the mapped implementation.
    /// </summary>
    public interface ICouponCalculator : IFulfillmentCalculator
    {
    }
}
