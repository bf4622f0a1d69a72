using System.Collections.Generic;
using System.ServiceModel;

namespace Jallavik.Cms.Widget
{
	/// <summary>
	/// IWidgetSettingsModel Interface for Service Client.
	/// </summary>
	[ServiceContract(SessionMode = SessionMode.Allowed)]
	public interface IWidgetSettingsModel
	{
		/// <summary>
		/// Set the setting value for the specified key and widget id.
		/// If the widget does not have a value for the given key then it is created.  If the key already
		/// has a value, then it is overwritten.
		/// </summary>
		/// <param name="widgetId">The widget id.</param>
		/// <param name="key">The setting's key.</param>
		/// <param name="value">The new value.</param>
		[OperationContract]
		void Set(long widgetId, string key, string value);

		/// <summary>
		/// Returns the widget setting with the assoicated key.
		/// </summary>
		/// <param name="widgetId">The widget id.</param>
		/// <param name="key">The setting key for the property.</param>
		/// <param name="value">The value of the widget setting.</param>
		[OperationContract]
		bool Get(long widgetId, string key, out string value);


		/// <summary>
		/// Finds all widget settings for the given widget id.
		/// </summary>
		/// <param name="widgetId">The widget id.</param>
		/// <returns>A dictionary of key to value pairs representing each setting for the widget.</returns>
		[OperationContract]
		Dictionary<string, string> FindAll(long widgetId);
	}
}
