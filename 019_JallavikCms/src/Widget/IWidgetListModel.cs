using System.ServiceModel;

namespace Jallavik.Cms.Widget
{
	/// <summary>
	/// IWidgetListModel Contract for web services.
	/// </summary>
	[ServiceContract(SessionMode = SessionMode.Allowed)]
	public interface IWidgetListModel
	{
		///<summary>
		///Creates an empty widget list data object.
		///</summary>
		///<returns>A new widget list data object.</returns>
		[OperationContract]
		bool Create(long containerId, out WidgetListData widgetList);

		/// <summary>
		/// Indicate the widget list container the widget list is attached to.
		/// This is typically used to update lists when a page restore is needed.
		/// </summary>
		/// <param name="containerId">The container holding the widgets.</param>
		/// <returns>Returns true, if update operation was completed successfully.</returns>
		[OperationContract]
		bool Update(long id, long containerId);

		///<summary>
		///Returns all of the widget containers
		///</summary>
		///<param name="containerId">The container to find all list in.</param>
		///<returns>An array of widget list data objects. Containing all of the widget in the container.</returns>
		[OperationContract]
		WidgetListData[] FindAll(long containerId);

		///<summary>
		///Returns the widget object for the given viewModeId.
		///</summary>
		///<param name="id">The ID of the widget to look up.</param>
		///<param name="widgetList">A reference to a widget list data object that is initialized by this 
		///finder method if results are returned.</param>
		///<returns>true if a widget list is found</returns>
		[OperationContract]
		bool FindByID(long id, out WidgetListData widgetList);

		///<summary>
		///Removes a all widgets from the list, then remvoes the list from persistence.
		///</summary>
		///<param name="id">The id of the list to remove.</param>
		///<returns>Returns true, if remove operation was completed successfully.</returns>
		[OperationContract]
		bool Remove(long id);

		/// <summary>
		/// Duplicate the widget list container mapping the duplicated lists to the supplied containerId.
		/// </summary>
		/// <param name="input">The list to be mapped to the container id.</param>
		/// <param name="containerId">The container id to attach to.</param>
		/// <param name="output">The duplicated widget list.</param>
		/// <returns>Returns true, if duplicate operation was completed successfully.</returns>
		[OperationContract]
		bool Duplicate(WidgetListData input, long containerId, out WidgetListData output);
	}
}
