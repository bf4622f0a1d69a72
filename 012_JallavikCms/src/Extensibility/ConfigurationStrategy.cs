/*
 * Defines Before and After hooks for adding, deleting and updating site configuration, each given
 * the site variables Hashtable and a CmsEventArgs; all bodies are empty.
 */
namespace Jallavik.Cms.Extensibility
{
	using System.Collections;

	/// <summary>
	/// Handles site configuration events for strategies
	/// </summary>
	public abstract class ConfigurationStrategy : StrategyBase
	{
		public ConfigurationStrategy() { }

		/// <summary>
		/// Hashtable is a reference type, so entries an override changes are seen by whoever holds
		/// the same table.
		/// </summary>
		public virtual void OnBeforeAddConfiguration(Hashtable siteVars, CmsEventArgs eventArgs) { }
		public virtual void OnAfterAddConfiguration(Hashtable siteVars, CmsEventArgs eventArgs) { }

		public virtual void OnBeforeDeleteConfiguration(Hashtable siteVars, CmsEventArgs eventArgs) { }
		public virtual void OnAfterDeleteConfiguration(Hashtable siteVars, CmsEventArgs eventArgs) { }

		public virtual void OnBeforeUpdateConfiguration(Hashtable siteVars, CmsEventArgs eventArgs) { }
		public virtual void OnAfterUpdateConfiguration(Hashtable siteVars, CmsEventArgs eventArgs) { }
	}
}
