using System.Configuration;

namespace Jallavik.Cms.Commerce.KPI.Provider
{
    /// <summary>
	/// This class attribute is used for the Providers configuration Section
	/// </summary>
	public class KPIProviderConfiguration : ConfigurationSection
	{
		/// <summary>
		/// Provider For KPIProviderConfiguration
		/// </summary>
        [ConfigurationProperty("providers")]
		public ProviderSettingsCollection Providers
		{
			get
			{
				// This section has no default provider; callers choose a provider by name from
				// this collection.
				return (System.Configuration.ProviderSettingsCollection)base["providers"];
			}
		}
	}
}
