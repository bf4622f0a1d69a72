/*
 * Reads the JallavikServiceConfiguration section of the application config. The section holds a
 * required collection of named, typed service provider elements and the name of the default
 * service.
 */
namespace Jallavik.Sync.SyncServices
{
    using Microsoft.Practices.EnterpriseLibrary.Common.Configuration;
    using Microsoft.Practices.Unity;    // was Microsoft.Practices.ObjectBuilder
    using System.Configuration;

    /// <summary>
    /// Class to read in the ServiceConfiguription that contains a collection of other Services.
    /// </summary>
    internal class JallavikServiceSettings : SerializableConfigurationSection
    {
        public const string SectionName = "JallavikServiceConfiguration";

        private const string serviceProviderProperty = "serviceProviders";
        private const string defaultServiceProperty = "defaultService";

        /// <summary>
        /// Each element in serviceProviders is read as JallavikServiceData, so its name and type
        /// come from NameTypeConfigurationElement and its Enabled flag is required.
        /// </summary>
        [ConfigurationProperty(serviceProviderProperty, IsRequired = true)]
        public NameTypeConfigurationElementCollection<JallavikServiceData, JallavikServiceData> JallavikServiceProviders
        {
            get { return (NameTypeConfigurationElementCollection<JallavikServiceData, JallavikServiceData>)base[serviceProviderProperty]; }
        }

        /// <summary>
        /// Both properties are marked required, so loading fails if either attribute is missing.
        /// </summary>
        [ConfigurationProperty(defaultServiceProperty, IsRequired = true)]
        public string DefaultService
        {
            get { return (string)base[defaultServiceProperty]; }
        }
    }
}
