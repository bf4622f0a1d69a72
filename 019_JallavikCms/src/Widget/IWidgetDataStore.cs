namespace Jallavik.Cms.Widget
{
	/// <summary>
	/// IWidgetDataStore interface to allow WidgetData model to save properties.
	/// </summary>
	public interface IWidgetDataStore
	{
		/// <summary>
		/// Read-only; the only member this store interface requires.
		/// </summary>
		object getDefault { get; }
	}
}
