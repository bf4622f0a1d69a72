using System.Configuration;

namespace Jallavik.Cms.Framework.UI.Configuration
{
    /// <summary>
    /// The "registration" element of the "ui" section: the settings of script and style
    /// registration (those IUiConfigurationService gives), as name and value.
    /// </summary>
    public class RegistrationConfigurationCollection : ConfigurationElementCollection
    {
        public new RegistrationConfigurationElement this[string name]
        {
            get { return (RegistrationConfigurationElement)BaseGet(name); }
        }

        protected override ConfigurationElement CreateNewElement()
        {
            return new RegistrationConfigurationElement();
        }

        protected override object GetElementKey(ConfigurationElement element)
        {
            return ((RegistrationConfigurationElement)element).Name;
        }
    }

    /// <summary>
    /// One registration setting.
    /// </summary>
    public class RegistrationConfigurationElement : ConfigurationElement
    {
        [ConfigurationProperty("name", IsRequired = true, IsKey = true)]
        public string Name
        {
            get { return (string)this["name"]; }
        }

        [ConfigurationProperty("value", IsRequired = true)]
        public string Value
        {
            get { return (string)this["value"]; }
        }
    }
}
