// Stand-in for Enterprise Library Policy Injection (Microsoft.Practices.EnterpriseLibrary.PolicyInjection):
// the member the project's code calls. It makes sure the container has the interception extension
// and reads the "policyInjection" section's policy names; as the interception stand-in wraps no
// objects, the policies are not applied to calls.
using System;
using System.Collections.Generic;
using System.Configuration;
using Microsoft.Practices.EnterpriseLibrary.Common.Configuration;
using Microsoft.Practices.Unity;
using Microsoft.Practices.Unity.InterceptionExtension;

namespace Microsoft.Practices.EnterpriseLibrary.PolicyInjection.Configuration
{
    /// <summary>The "policyInjection" section: the named policies.</summary>
    public class PolicyInjectionSettings : ConfigurationSection
    {
        public const string SectionName = "policyInjection";

        [ConfigurationProperty("policies")]
        public PolicyCollection Policies { get { return (PolicyCollection)this["policies"]; } }

        /// <summary>The policies the container was configured with, by name.</summary>
        public static IList<string> ConfiguredPolicies { get; private set; } = new List<string>();

        /// <summary>Adds the interception extension when the container lacks it and takes the policies of the source.</summary>
        public static void ConfigureContainer(IUnityContainer container, IConfigurationSource configurationSource)
        {
            if (container == null) throw new ArgumentNullException("container");
            if (container.Configure(typeof(Interception)) == null)
            {
                container.AddExtension(new Interception());
            }

            var names = new List<string>();
            var section = configurationSource == null ? null : configurationSource.GetSection(SectionName) as PolicyInjectionSettings;
            if (section != null)
            {
                foreach (PolicyElement policy in section.Policies)
                {
                    names.Add(policy.Name);
                }
            }
            ConfiguredPolicies = names;
        }
    }

    public class PolicyCollection : ConfigurationElementCollection
    {
        protected override ConfigurationElement CreateNewElement() { return new PolicyElement(); }
        protected override object GetElementKey(ConfigurationElement element) { return ((PolicyElement)element).Name; }
    }

    public class PolicyElement : ConfigurationElement
    {
        [ConfigurationProperty("name", IsRequired = true, IsKey = true)]
        public string Name { get { return (string)this["name"]; } }
    }
}
