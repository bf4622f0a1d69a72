using System.Configuration;

namespace Jallavik.Cms.Commerce.Inventory.Provider
{
    /// <summary>
	/// This class attribute is used for the Providers configuration Section
	/// </summary>
    public class InventoryProviderConfiguration : ConfigurationSection
	{
		/// <summary>
		/// Provider For InventoryProviderConfiguration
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
        /// This provider name is used when defaultProvider is absent, so it must exist among the
        /// providers.
        /// </summary>
        [ConfigurationProperty("defaultProvider",DefaultValue="JallavikInventoryProvider")]
        public string Default
        {
            get { return (string)base["defaultProvider"]; }
            set { base["defaultProvider"] = value; }
        }
    }
}
