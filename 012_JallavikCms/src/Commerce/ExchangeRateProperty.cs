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
    }

    #endregion

}
