using System.Web.Configuration;
using System.Configuration;

namespace Jallavik.Cms.Commerce.PasswordValidation.Provider
{
	/// <summary>
	/// Provides access to password validation providers defined in the configuration file
	/// </summary>
	internal class PasswordValidationProviderManager
	{
		/// <summary>
		/// This function sets up a default provider using the ASP.NET ProvidersHelper.
		/// </summary>
		static void Initialize()
		{
			// The section name must match the element name registered in the configuration file,
			// or GetSection returns null.
			PasswordValidationProviderConfiguration passwordvalidationprovidersection = (PasswordValidationProviderConfiguration)System.Configuration.ConfigurationManager.GetSection("passwordValidationProvider");

			if (passwordvalidationprovidersection == null)
			{
				throw new ConfigurationErrorsException("PasswordValidationProvider configuration section is not set correctly.");
			}
			_providers = new PasswordValidationProviderCollection();
            // Each configured provider is created and initialized from its settings, and every one
            // must derive from PasswordValidationProvider.
            System.Web.Configuration.ProvidersHelper.InstantiateProviders(passwordvalidationprovidersection.Providers, _providers, typeof(PasswordValidationProvider));
			
			// Freezing the collection keeps the shared static list unchanged for the life of the
			// AppDomain.
			_providers.SetReadOnly();

            // A name that matches no configured provider gives null here rather than an exception.
            _defaultProvider = _providers[passwordvalidationprovidersection.Default];

            // Because of this check, Provider is never null once the type has been initialized.
            if (_defaultProvider == null)
			{
                throw new ConfigurationErrorsException("default provider is not specified.", passwordvalidationprovidersection.ElementInformation.Properties["defaultProvider"].Source, passwordvalidationprovidersection.ElementInformation.Properties["defaultProvider"].LineNumber);
			}

		}

        /// <summary>
		/// Static constructor- calls support functions to create a default provider and available provider list.
		/// </summary>
		static PasswordValidationProviderManager()
        {
			// Any exception thrown here surfaces as TypeInitializationException, and every later
			// use of the type fails the same way until the AppDomain restarts.
			Initialize();
		}

         static PasswordValidationProvider _defaultProvider;

         /// <summary>
         /// This function retrieves the default PasswordValidation Provider. If no default provider is set, this function returns null.
         /// </summary>
         public static PasswordValidationProvider Provider
         {
             get { return _defaultProvider; }
         }

        static PasswordValidationProviderCollection _providers;

		/// <summary>
		/// This function retrieves a collection of available PasswordValidation Providers.
		/// </summary>
		public static PasswordValidationProviderCollection Providers
		{
			get { return _providers; }
		}
    }
}
