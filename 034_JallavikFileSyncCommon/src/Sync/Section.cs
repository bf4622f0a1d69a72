/*
 * Gives typed access to the public certificate, service and endpoint collections read from the
 * application configuration. GetSection is the entry point used by EndPointUtil.
 */
using System;
using System.Configuration;

namespace Jallavik.FileSync.Common.Sync
{
    /// <summary>
    /// Maps the jallavik.serviceModel configuration section.
    /// </summary>
    [Serializable]
    public class Section : ConfigurationSection
    {
        public static Section GetSection()
        {
            // ConfigurationManager returns null when the section is not declared, and EndPointUtil
            // checks for that. A section of another type makes the cast throw.
            Section section = (Section)ConfigurationManager.GetSection("jallavik.serviceModel");
            return section;
        }



        /// <summary>
        /// The element name must match the configuration file exactly.
        /// </summary>
        [ConfigurationProperty("publickCertKeys")]
        public PublicCertificateCollection PublicCertificates
        {
            get
            {
                return (this["publickCertKeys"] as PublicCertificateCollection);
            }
        }

        [ConfigurationProperty("services")]
        public ServiceCollection Services
        {
            get
            {
                return (this["services"] as ServiceCollection);
            }
        }

        [ConfigurationProperty("endPoints")]
        public EndPointCollection EndPoints
        {
            get
            {
                return (this["endPoints"] as EndPointCollection);
            }
        }
    }
}
