using System;
using System.ServiceModel;

namespace Jallavik.Cms.Widget
{
	/// <summary>
	/// IWidgetListContainerModel Contract for web services.
	/// </summary>
	[ServiceContract(SessionMode = SessionMode.Allowed)]
	public interface IWidgetListContainerModel
	{
		///<summary>
		///Creates an empty widget list container object.
		///</summary>
		///<param name="id">the page or template id the widget model is attached to.</param>
		///<returns>A new widget data object.</returns>
		[OperationContract(Name = "CreateById")]
		bool Create(Int64 id, out WidgetListContainerData widgetListContainer);

		///<summary>
		///Creates an empty widget list container object.
		///</summary>
		///<param name="anonymousId">the anonymousID of the widget model is attached to.</param>
		///<returns>A new widget data object.</returns>
		[OperationContract(Name = "CreateByGuid")]
		bool Create(Guid anonymousId, out WidgetListContainerData widgetListContainer);

		///<summary>
		///Returns all of the widget containers
		///</summary>
		///<returns>A array of widget list data objects. Containing all of the widget lists, and widgets.</returns>
		[OperationContract]
		WidgetListContainerData[] FindAll();

		///<summary>
		///Returns the widget object for the given viewModeId
		///</summary>
		///<param name="id">The ID of the widget to look up.</param>
		///<param name="widgetListContainer">A reference to a WidgetListContainerData object that is initialized by this 
		///finder method if results are returned.</param>
		///<returns>true if a widget list container is found</returns>
		[OperationContract]
		bool FindByID(Int64 id, out WidgetListContainerData widgetListContainer);

		///<summary>
		///Removes the container, all list and all widgets with the given id.
		///</summary>
		///<param name="id">The id of the container to remove.</param>
		///<returns>Returns true, if remove operation was completed successfully.</returns>
		[OperationContract]
		bool Remove(Int64 id);

		///<summary>
		///Duplicate the specified widget list container mapping the new data to the new id.
		///</summary>
		///<param name="input">A widget list container object to be duplicated.</param>
		///<param name="output">The duplicated widget list container.</param>
		///<returns>Returns true, if duplicate operation was completed successfully.</returns>
		[OperationContract]
		bool Duplicate(WidgetListContainerData input, out WidgetListContainerData output);

		/// <summary>
		/// Determine if the license has enabled personalization.
		/// </summary>
		/// <returns>True, if the license has the personalization feature enabled.</returns>
		[OperationContract]
		bool IsLicenseEnabled();
	}
}
