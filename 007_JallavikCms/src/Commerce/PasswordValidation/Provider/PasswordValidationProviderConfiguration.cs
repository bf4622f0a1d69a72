using System.Configuration;

namespace Jallavik.Cms.Commerce.PasswordValidation.Provider
{
    /// <summary>
	/// This class attribute is used for the Providers configuration Section
	/// </summary>
    public class PasswordValidationProviderConfiguration : ConfigurationSection
	{
		/// <summary>
		/// Provider For PasswordValidationProviderConfiguration
		/// </summary>
        [ConfigurationProperty("providers")]
		public ProviderSettingsCollection Providers
		{
			get
			{
				return (System.Configuration.ProviderSettingsCollection)base["providers"];
			}
		}

        /// <summary>
        /// If the section omits defaultProvider, this name is looked up, so a provider with exactly
        /// this name must then be configured.
        /// </summary>
        [ConfigurationProperty("defaultProvider",DefaultValue="JallavikPasswordValidationProvider")]
        public string Default
        {
            get { return (string)base["defaultProvider"]; }
            set { base["defaultProvider"] = value; }
        }
    }
}
