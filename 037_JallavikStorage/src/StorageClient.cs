/*
 * Builds a Unity container once from the "unity.storage" configuration section and publishes the
 * StorageContext it resolves as a static entry point.
 */
namespace Jallavik.Storage
{
    using System.Configuration;
    using Microsoft.Practices.Unity;
    using Microsoft.Practices.Unity.Configuration;

    public class StorageClient
    {
        private static readonly IUnityContainer _container;
        private static readonly StorageContext _context;

        /// <summary>
        /// Runs on first use of StorageClient. An exception here surfaces as
        /// TypeInitializationException, and the type stays unusable afterwards.
        /// </summary>
        static StorageClient()
        {
            var section = (UnityConfigurationSection)ConfigurationManager.GetSection("unity.storage");
            _container = new UnityContainer();
            _container.LoadConfiguration(section, "storageContainer");
            _context = _container.Resolve<StorageContext>();
        }

        public static StorageContext Context { get { return _context; } }
    }
}
