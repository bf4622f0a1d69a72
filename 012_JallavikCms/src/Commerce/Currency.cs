using Jallavik.Cms.Common;
using System;
using System.Globalization;

namespace Jallavik.Cms.Commerce
{

    /// <summary>
    /// Class to represet search criteria for Currency plugins.
    /// </summary>
    [Serializable]
    [System.Runtime.Serialization.DataContract]
    public class CurrencyCriteria : Jallavik.Cms.Common.Criteria<CurrencyProperty>
    {
        /// <summary>
        /// By default results are ordered by Id, ascending.
        /// </summary>
        public CurrencyCriteria() : this(CurrencyProperty.Id, EkEnumeration.OrderByDirection.Ascending) { }

        public CurrencyCriteria(CurrencyProperty orderByField, EkEnumeration.OrderByDirection orderByDirection) : base(orderByField, orderByDirection) { }
    }

    [Serializable]
    public class CurrencyData
    {
        private int _id;
        private string _alphaIsoCode = string.Empty;
        private bool _enabled;
        private string _name = string.Empty;
        /// <summary>
        /// An empty culture code makes the symbol properties fall back to en-US.
        /// </summary>
        private string cultureCode = string.Empty;

        public CurrencyData() { }

        /// <summary>
        /// Id Accessor
        /// </summary>
        public int Id
        {
            get { return (this._id); }
            set { this._id = value; }
        }

        /// <summary>
        /// Name Accessor
        /// </summary>
        public string Name
        {
            get { return (this._name); }
            set { this._name = value; }
        }

        /// <summary>
        /// Alpha ISO Code Accessor
        /// </summary>
        public string AlphaIsoCode
        {
            get { return (this._alphaIsoCode); }
            set { this._alphaIsoCode = value; }
        }

        public bool Enabled
        {
            get { return (this._enabled); }
            set { this._enabled = value; }
        }

        public string CultureCode
        {
            get { return (this.cultureCode); }
            set { this.cultureCode = value; }
        }

        /// <summary>
        /// Computed from CultureCode on every read, so a CultureInfo and a RegionInfo are built
        /// each time.
        /// </summary>
        public string CurrencySymbol
        {
            get { return GetCurrencySymbol(this.cultureCode); }
        }

        public string ISOCurrencySymbol
        {
            get { return GetISOCurrencySymbol(this.cultureCode); }
        }

        /// <summary>
        /// Get the CultureInfo object based on the culturecode
        /// </summary>
        /// <param name="cultureCode">The culture code, such as "en-US".</param>
        /// <returns>The CultureInfo which match with the culturecode passed in</returns>
        private CultureInfo GetCultureInfo(string cultureCode)
        {
            CultureInfo culture = null;

            try
            {
                if (cultureCode.Trim() == "")
                    cultureCode = "en-US";

                culture = new CultureInfo(cultureCode);
                if (culture.IsNeutralCulture)
                    culture = new CultureInfo("en-US");
            }
            catch (ArgumentException ae)
            {
                EkException.LogException(ae);
                culture = new CultureInfo("en-US");
            }

            return culture;
        }

        /// <summary>
        /// Get the representing CurrencySymbol of the CultureInfo with specified culturecode passed in
        /// </summary>
        /// <param name="cultureCode">The culture code, such as "en-US".</param>
        /// <returns>CurrencySymbol string</returns>
        private string GetCurrencySymbol(string cultureCode)
        {
            // RegionInfo is built from the culture's LCID, so the symbol comes from the region
            // tied to that culture.
            return new RegionInfo(GetCultureInfo(cultureCode).LCID).CurrencySymbol;
        }

        /// <summary>
        /// Get Currency Code
        /// </summary>
        /// <param name="cultureCode">The culture code, such as "en-US".</param>
        private string GetISOCurrencySymbol(string cultureCode)
        {
            return new RegionInfo(GetCultureInfo(cultureCode).LCID).ISOCurrencySymbol;
        }
    }
}
