// Stand-in for Microsoft.Practices.Unity.Configuration (Unity 2.x): loading a section into a container.
namespace Microsoft.Practices.Unity.Configuration
{
    public static class UnityContainerExtensions
    {
        /// <summary>
        /// Applies the named container of the section to this container.
        /// </summary>
        public static IUnityContainer LoadConfiguration(this IUnityContainer container, UnityConfigurationSection section, string containerName)
        {
            return section.Configure(container, containerName);
        }
    }
}
