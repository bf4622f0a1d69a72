/*
 * Maps the "ui" configuration section, exposing its "controls" and "registration" child elements
 * as typed collections read from the base section's property bag.
 */
using System.Configuration;
using System.Security.AccessControl;

namespace Jallavik.Cms.Framework.UI.Configuration
{
    public class UiConfigurationSection : ConfigurationSection
    {
        [ConfigurationProperty("controls")]
        public ControlConfigurationCollection Controls
        {
            get
            {
                return (ControlConfigurationCollection)this["controls"];
            }
        }
        /// <summary>
        /// The attribute name and the indexer key below must both be "registration".
        /// </summary>
        [ConfigurationProperty("registration")]
        public RegistrationConfigurationCollection Registration
        {
            get
            {
                return (RegistrationConfigurationCollection)this["registration"];
            }
        }
    }

}
