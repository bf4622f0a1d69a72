/*
 * Holds the two Unity container names that DependencyContainer.LoadDefaultContainer and
 * LoadChildContainer read. Both default to an empty string, which those methods treat as no named
 * container.
 */
using System.Configuration;

namespace Jallavik.Cms
{
    public class FrameworkConfigurationSection : ConfigurationSection
    {
        [ConfigurationProperty("defaultContainer", DefaultValue = "")]
        public string DefaultContainer
        {
            get { return (string)this["defaultContainer"]; }
            set { this["defaultContainer"] = value; }
        }

        [ConfigurationProperty("childContainer", DefaultValue = "")]
        public string ChildContainer
        {
            get { return (string)this["childContainer"]; }
            set { this["childContainer"] = value; }
        }
    }
}
