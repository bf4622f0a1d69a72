/*
 * Groups the Unity section and the framework section under one configuration section group, and
 * exposes each by the name it has within the group: unitySection and frameworkSection.
 */
using System.Configuration;
using Microsoft.Practices.Unity.Configuration;

namespace Jallavik.Cms
{
    public class FrameworkConfigurationGroup : ConfigurationSectionGroup
    {
        [ConfigurationProperty("unitySection")]
        public UnityConfigurationSection UnitySection
        {
            get { return (UnityConfigurationSection)Sections["unitySection"]; }
        }

        [ConfigurationProperty("frameworkSection")]
        public FrameworkConfigurationSection FrameworkSection
        {
            get { return (FrameworkConfigurationSection)Sections["frameworkSection"]; }
        }
    }
}
