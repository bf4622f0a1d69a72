using System.ServiceModel;

namespace Jallavik.Cms.Widget
{
	/// <summary>
	/// IWidgetModel Contract for web services.
	/// </summary>
	[ServiceContract(SessionMode = SessionMode.Allowed)]
	public interface IWidgetModel
	{
		///<summary>
		///Creates an empty widget object.
		///</summary>
		///<param name="controlUrl">the virtual url of the widget on the server.</param>
		///<returns>A new widget data object.</returns>
		[OperationContract]
		bool Create(string controlUrl, long columnId, long order, bool isMinimized, out WidgetData widget);

		///<summary>
		///Updates widget in persistence.
		///</summary>
		///<param name="widget">A widget data object</param>
		///<returns>true, if operation was completed successfully</returns>
		[OperationContract]
		bool Update(WidgetData widget, long columnId, long order, bool isMinimized);

		///<summary>
		///Returns all of the widget
		///</summary>
		///<param name="columnId">The column id that holds the widget.</param>
		///<returns>an array of widget data.</returns>
		[OperationContract]
		WidgetData[] FindAll(long columnId);

		///<summary>
		///Returns the widget object for the given viewModeId
		///</summary>
		///<param name="id">The ID of the widget to look up.</param>
		///<param name="forum">A reference to a WidgetData object that is initialized by this 
		///finder method if results are returned.</param>
		///<returns>true if a widget is found</returns>
		[OperationContract]
		bool FindByID(long id, out WidgetData forum);

		///<summary>
		///Removes a widget from persistence.
		///</summary>
		///<param name="widget">A widgetData object.</param>
		///<returns>Returns true, if remove operation was completed successfully.</returns>
		[OperationContract]
		bool Remove(WidgetData widget);

		/// <summary>
		/// Duplicate the specified widget mapping to a widget list.
		/// </summary>
		/// <param name="input">The widget to duplicate.</param>
		/// <param name="listId">The widget list id which will contain the duplicated widget.</param>
		/// <param name="output">The duplicated widget.</param>
		/// <returns>success or failure.</returns>
		[OperationContract]
		bool Duplicate(WidgetData input, long listId, out WidgetData output);
	}
}
