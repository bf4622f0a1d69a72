using System;
using System.Linq;
using System.ComponentModel;
using System.Diagnostics;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Shipping information - used to create shipping methods and options
    /// </summary>
    [Serializable]
    public class ShippingBaseData
    {
        #region Members

        /// <summary>
        /// Both ids start at zero.
        /// </summary>
        private long _shippingId, _id;
        /// <summary>
        /// Both strings start empty, not null, but the setters accept null.
        /// </summary>
        private string _name = "", _providerService = "";

        #endregion

        /// <summary>
        /// Initializes a new instance of the ShippingBaseData class
        /// </summary>
        public ShippingBaseData()
        { }

        /// <summary>
        /// Gets or sets the name of the method
        /// </summary>
        public string Name
        {
            get
            {
                return this._name;
            }
            set
            {
                this._name = value;
            }
        }

        /// <summary>
        /// Gets or sets the id of the shipping method
        /// </summary>
        public long Id
        {
            get { return this._id; }
            set { this._id = value; }
        }

        /// <summary>
        /// Gets or sets the name of the provider shipping service that has been associated with this shipping option/method
        /// </summary>
        public string ProviderService
        {
            get { return this._providerService; }
            set { this._providerService = value; }
        }

        #region Utility

        /// <summary>
        /// This method attempts to pull back an Enum Description (if present) from the Assembly,
        /// otherwise it returns the ToString() value of the object.
        /// </summary>
        /// <param name="enumValue">Enum object</param>
        /// <returns>String</returns>
        protected static string GetEnumDescription(Enum enumValue)
        {
            // Reads the DescriptionAttribute from the enum field. A value that has no named
            // member, such as a combined flag, makes GetField return null and this line throw.
            DescriptionAttribute[] attributes = (DescriptionAttribute[])enumValue.GetType().GetField(enumValue.ToString()).GetCustomAttributes(typeof(DescriptionAttribute), false);

            // When there is no description, the enum's name is used instead.
            if (attributes.Length > 0)
            {
                return attributes[0].Description;
            }
            else
            {
                return enumValue.ToString();
            }
        }

        /// <summary>
        /// Writes the given exception to the event log.
        /// <paramref name="exceptionInfo"/> can be populated with additional informative text
        /// that will be written to the event log.
        /// </summary>
        /// <param name="ex">Exception</param>
        /// <param name="exceptionInfo">string</param>
        protected static void LogError(Exception ex, string exceptionInfo)
        {
            // A failure while logging is swallowed so it does not replace the exception being
            // reported.
            try
            {
                // A null exceptionInfo throws here and is then swallowed, so nothing is logged. An
                // empty string leaves out the extra text.
                EkException.WriteToEventLog("Error caught in Jallavik ECommerce ShippingData" + ((exceptionInfo.Length > 0) ? ": " + exceptionInfo : "") + ": " + ex.Message, EventLogEntryType.Error);
            }
            catch
            {
                // Log it and suppress it.  This is executed from inside a try/catch and we don't want to mask the original exception.  We just want to log it.
            }
        }

        #endregion
    }
}
