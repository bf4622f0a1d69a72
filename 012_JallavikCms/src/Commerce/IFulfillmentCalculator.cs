namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Provides calculations for shipping and handling costs using a configuration section in web.config
    /// </summary>
    public interface IFulfillmentCalculator
    {
        /// <summary>
        /// Calculates costs and populates fields in the Order Data
        /// </summary>
        /// <param name="basketData"></param>
        void Calculate(BasketCalculatorData basketData);

    }
}
