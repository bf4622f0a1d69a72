/*
 * Loads the notification agent providers once per application domain from the notificationAgent
 * configuration section and shares them as a read-only collection. The static constructor runs
 * Initialize before the class is first used, so a missing section surfaces as a
 * TypeInitializationException wrapping the ConfigurationErrorsException, and the type stays
 * unusable afterwards.
 */
#region Namespaces

using System.Configuration;
using System.Configuration.Provider;
using System.Web;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using System.Web.Configuration;
using Jallavik.Cms.Common;

#endregion

namespace Jallavik.Cms.Notifications.Provider
{
    /// <summary>
    /// Implements the instance manager class instantiating other 
    /// provider instances.
    /// </summary>
    public class NotificationAgentManager
    {
        #region Static Members

        private static NotificationAgentCollection _providers = null;

        static NotificationAgentManager()
        {
            NotificationAgentManager.Initialize();
        }

        private static void Initialize()
        {
            NotificationAgentConfiguration configuration = (NotificationAgentConfiguration)ConfigurationManager.GetSection("notificationAgent");
            if (configuration == null)
            {
                throw new ConfigurationErrorsException("NotificationAgent configuration section is not set correctly.");
            }

            _providers = new NotificationAgentCollection();
            // Each configured provider entry is instantiated as a NotificationAgent and added
            // through NotificationAgentCollection.Add.
            ProvidersHelper.InstantiateProviders(configuration.Providers, (ProviderCollection)_providers, typeof(NotificationAgent));
            // After this, the collection refuses additions, so the provider set is fixed for the
            // rest of the process.
            _providers.SetReadOnly();
        }

        /// <summary>
        /// Returns the collection of notification agents configured in the
        /// <c>notificationAgent</c> section of web.config.
        /// </summary>
        public static NotificationAgentCollection Providers
        {
            get
            {
                return _providers;
            }
        }
        #endregion
    }
}
