using System;
using Jallavik.Cms.Common;
using Microsoft.Practices.EnterpriseLibrary.Validation;

namespace Jallavik.Cms.Core
{
	/// <summary>
    /// Site Setting Class for Extending Site Configurations outside of the Core
    /// </summary>
    [Serializable()]
    public class SiteSettingData : CmsData<SiteSettingData>
    {
        /// <summary>
        /// Default CTOR
        /// </summary>
        public SiteSettingData()
        { }

        /// <summary>
        /// CTOR
        /// </summary>
        public SiteSettingData(long id, string value)
        {
            // SiteId is left null by this constructor.
            Id = id;
            Value = value;
        }

        /// <summary>
        /// The ID
        /// </summary>
        public long Id { get; set; }

        /// <summary>
        /// The Site ID
        /// </summary>
        public long? SiteId { get; set; }

        /// <summary>
        /// The value as passed into the function
        /// </summary>
        public string Value { get; set; }

        /// <summary>
        /// get the value as a bool
        /// </summary>
        public bool GetBoolValue()
        {
            // Only text that bool.TryParse accepts, such as "true" or "False" in any case, gives
            // true. Null, empty, "1" or "yes" all return false.
            bool retVal = false;
            bool.TryParse(this.Value, out retVal);
            return retVal;
        }
    }
}
