namespace Jallavik.Cms.Commerce
{
    using System;

    //---------------------------------------------------------------------------
    // ExchangeRateProperty
    //---------------------------------------------------------------------------

    #region ExchangeRateProperty Enum

    /// <summary>
    /// Defines the properties for a <see cref="ExchangeRateData"/>.
    /// </summary>
    public enum ExchangeRateProperty
    {
        /// <summary>
        /// Currency base.
        /// </summary>
        BaseCurrencyId = 0

        /// <summary>
        /// Currency exchange.
        /// </summary>
        , ExchangeCurrencyId = 1

        /// <summary>
        /// Date of effect.
        /// </summary>
        , EffectiveDate = 2

        /// <summary>
        /// Value of the exchange.
        /// </summary>
        , Rate = 3
        /// <summary>
        /// The names the commerce data layer (Jallavik.Cms.Commerce) uses: the aliases name the members above, the others are columns of its own.
        /// </summary>
        , TargetCurrencyId = ExchangeCurrencyId
    }

    #endregion

}
