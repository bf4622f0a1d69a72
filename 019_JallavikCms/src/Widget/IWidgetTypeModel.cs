using System.ServiceModel;
using Jallavik.Cms.Common;
using Jallavik.Cms.Personalization;

namespace Jallavik.Cms.Widget
{
	/// <summary>
	/// IWidgetTypeModel Contract for web services.
	/// </summary>
	[ServiceContract(SessionMode = SessionMode.Allowed)]
	public interface IWidgetTypeModel
	{
		///<summary>
		///Create a new widget type
		///</summary>
		///<param name="widgetType">The created widget type</param>
		///<returns>True if the widget type was created</returns>
		[OperationContract(Name = "Create")]
		bool Create(string title, string buttonText, string controlUrl, string settings, bool active, out WidgetTypeData widgetType);

		///<summary>
		///Create a new widget type
		///</summary>
		///<param name="widgetType">The created widget type</param>
		///<returns>True if the widget type was created</returns>
		[OperationContract(Name = "CreateWithScope")]
		bool Create(string title, string buttonText, string controlUrl, string settings, bool active, WidgetSpaceScope scope, out WidgetTypeData widgetType);


		///<summary>
		///Updates an existing widget type
		///</summary>
		///<param name="id">The ID of the widget type to update</param>
		///<returns>True if the update if successful.  Throws an exception otherwise</returns>
		[OperationContract]
		bool Update(long id, string title, string buttonText, string controlUrl, string settings, bool active);

		///<summary>
		///Get all the widget types
		///</summary>
		///<returns>A list of all widget types</returns>
		[OperationContract(Name = "FindAll")]
		WidgetTypeData[] FindAll();

		///<summary>
		///Get all the widget types for a widget space
		///</summary>
		///<param name="widgetSpaceID">The widget space id.</param>
		///<returns>A list of all widget types for the given widget space.</returns>
		[OperationContract(Name = "FindAllInWidgetSpace")]
		WidgetTypeData[] FindAll(long widgetSpaceID);

		///<summary>
		///Get all the widget types for a context scope
		///</summary>
		///<param name="scope">The scope to query - the values allowed for scope are
		/// WidgetSpaceScope.Admin, WidgetSpaceScope.User and WidgetSpaceScope.Universal
		/// These can be combined in a meaningful way.</param>
		///<returns>A list of all widget types for a scope</returns>
		[OperationContract(Name="FindAllInScope")]
		WidgetTypeData[] FindAll(WidgetSpaceScope scope);

		///<summary>
		///Get all the widget types for a context scope that are targeted to groups
		///</summary>
		///<param name="scope">The scope to query - the values allowed for scope are
		/// WidgetSpaceScope.Admin, WidgetSpaceScope.User and WidgetSpaceScope.Universal
		/// These can be combined in a meaningful way.</param>
		///<returns>A list of all widget types for a scope and role</returns>
		[OperationContract(Name = "FindAllInScopeForRole")]
		WidgetTypeData[] FindAll(WidgetSpaceScope scope, Jallavik.Cms.Common.EkEnumeration.CmsRoleIds [] roles);
				

		///<summary>
		///Find a widget type via its ID
		///</summary>
		///<param name="id">The ID of the widget type</param>
		///<returns>The widget type</returns>
		[OperationContract]
		bool FindByID(long id, out WidgetTypeData widgetType);

		///<summary>
		///Find a widget type via its control's URL
		///</summary>
		///<param name="url">The URL of the widget type control</param>
		///<returns>The widget type</returns>
		[OperationContract]
		bool FindByControlURL(string url, out WidgetTypeData widgetType);


		///<summary>
		///Removes an existing widget type
		///</summary>
		///<param name="id">The ID of the widget type to remove</param>
		///<returns>True if the delete was successful.  Throws an exception otherwise.</returns>
		[OperationContract]
		bool Remove(long id);

		///<summary>
		///Looks in the widget directory and will create a widget type for each widget directory.
		///</summary>
		[OperationContract(Name="SyncWidgetsVirtualPath")]
		void SyncWidgetsDirectory(string virtualPath);

		///<summary>
		///Looks in the default widget directory and will create a widget type for each widget.
		///</summary>
		[OperationContract]
		void SyncWidgetsDirectory();


		#region Wireframe setup
		///<summary>
		///For the given aggregator type id, the aggregator will get a distinctly version of 
		///all the widgets.
		///</summary>
		[OperationContract(Name = "ResetWireframeWidgetAssociations")]
		void ResetWireframeWidgetAssociations(long wireframeId);
		#endregion
	}
}
