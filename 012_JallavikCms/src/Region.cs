/*
 * Holds a country code, country name and region as public fields, each also returned by a matching
 * get method.
 */
using System;

using Jallavik.Cms.Workarea.Framework.Attributes;
using Jallavik.Cms.Common;
using Microsoft.Practices.EnterpriseLibrary.Validation;

namespace Jallavik.Cms
{
    [Serializable()]
    public class Region
    {
        public String countryCode;

        public String countryName;

        public String region;

        /// <summary>
        /// Leaves all three fields null; the three-argument constructor copies its arguments as
        /// given, null included.
        /// </summary>
        public Region()
        {

        }
        public Region(String countryCode, String countryName, String region)
        
        {
            this.countryCode = countryCode;
            this.countryName = countryName;
            this.region = region;
        }

        public String getcountryCode()
        {
            return countryCode;
        }

        public String getcountryName()
        {
            return countryName;
        }

        public String getregion()
        {
            return region;
        }

    }
}
