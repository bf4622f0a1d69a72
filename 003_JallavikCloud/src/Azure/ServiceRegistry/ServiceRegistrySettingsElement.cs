/*
 * Lets a WCF configuration file attach a Service Bus ServiceRegistrySettings behavior to an
 * endpoint. WCF reads BehaviorType to learn what the element produces, then calls CreateBehavior,
 * which copies the discoveryMode and displayName attributes onto a new behavior.
 */
using System;
using System.Configuration;
using System.ServiceModel.Configuration;
using System.ServiceModel.Description;
using Microsoft.ServiceBus;

namespace Jallavik.Cloud.Azure.ServiceRegistry
{
    public class ServiceRegistrySettingsElement : BehaviorExtensionElement
    {
        public override Type BehaviorType
        {
            get { return typeof(ServiceRegistrySettings); }
        }

        protected override object CreateBehavior()
        {
            // Each call builds a fresh behavior, so values are copied at creation time and later
            // changes to this element do not reach behaviors already built.
            var behavior = new ServiceRegistrySettings();
            behavior.DiscoveryMode = this.DiscoveryMode;
            behavior.DisplayName = this.DisplayName;
            return behavior;
        }

        /// <summary>
        /// When discoveryMode is left out of configuration, the element reports
        /// DiscoveryType.Private.
        /// </summary>
        [ConfigurationProperty("discoveryMode", DefaultValue=DiscoveryType.Private)]
        public DiscoveryType DiscoveryMode
        {
            get { return (DiscoveryType)base["discoveryMode"]; }
            set { base["discoveryMode"] = value; }
        }

        [ConfigurationProperty("displayName")]
        public string DisplayName
        {
            get { return (string)base["displayName"]; }
            set { base["displayName"] = value; }
        }
    }
}
