#region using
using System.ServiceModel;
using Jallavik.Cms;
using Jallavik.Cms.Common;
#endregion using

namespace Jallavik.Cms.Common
{
    /// <summary>
    /// The interface supported by WireframeDataAccess class.
    /// </summary>
    /// <remarks>
    /// This class is used for CRUD operations for wireframe.
    /// </remarks>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    public interface IWireframeModel
    {
        /// <summary>
        /// Creates a new wireframe associated with masterlayout
        /// </summary>
        /// <param name="path"></param>
        /// <param name="thumbnailfile"></param>
        /// <param name="description"></param>
        /// <param name="masterlayoutid"></param>
        /// <returns>object of WireframeData</returns>
        [OperationContract(Name = "CreateWithMasterLayout")]
        Jallavik.Cms.PageBuilder.WireframeData Create(string path, string thumbnailfile, string description, long masterlayoutid);

        /// <summary>
        /// Creates a new with just the path and thumbnail.
        /// </summary>
        /// <param name="path"></param>
        /// <param name="thumbnailfile"></param>
        /// <returns>object of WireframeData</returns>
        [OperationContract(Name = "Create")]
        Jallavik.Cms.PageBuilder.WireframeData Create(string path, string thumbnailfile, string description);

        /// <summary>
        /// Creates a new associated with template
        /// </summary>
        /// <param name="path"></param>
        /// <param name="thumbnailfile"></param>
        /// <param name="templateId"></param>
        /// <returns>object of WireframeData</returns>
        [OperationContract(Name = "CreateWithTemplateId")]
        Jallavik.Cms.PageBuilder.WireframeData Create(string path, long templateId, string thumbnailfile, string description);

        /// <summary>
        /// Creates a new associated with template
        /// </summary>
        /// <param name="path"></param>
        /// <param name="thumbnailfile"></param>
        /// <param name="templatename"></param>
        /// <returns>object of WireframeData</returns>
        [OperationContract(Name = "CreateWithTemplateName")]
        Jallavik.Cms.PageBuilder.WireframeData Create(string path, string thumbnailfile, string description, string templatename);

        /// <summary>
        /// Creates a new associated with template
        /// </summary>
        /// <param name="path"></param>
        /// <param name="thumbnailfile"></param>
        /// <param name="templatename"></param>
        /// <returns>object of WireframeData</returns>
        [OperationContract(Name = "CreateWithTemplateIdAndName")]
        Jallavik.Cms.PageBuilder.WireframeData Create(string path, long templateId, string thumbnailfile, string description, string templatename);

        /// <summary>
        /// Updates existing wireframe
        /// </summary>
        /// <param name="wireframe">Wireframe data</param>
        [OperationContract]
        void Update(Jallavik.Cms.PageBuilder.WireframeData wireframe);

        /// <summary>
        /// Removes wireframe by Id
        /// </summary>
        /// <param name="id">Wireframe Id</param>
        /// <returns>true if deletion is success otherwise false</returns>
        [OperationContract]
        bool Remove(long id);

        /// <summary>
        /// Returns the wire frame data for the page with container contents included.
        /// </summary>
        /// <param name="id">Wireframe ID</param>
        /// <returns>Wireframe data with container contents included</returns>
        [OperationContract]
        Jallavik.Cms.PageBuilder.WireframeData FindByID(long id);

        /// <summary>
        /// Returns the wire frame assigned to the page with container contents included.
        /// </summary>
        /// <param name="pageId">page ID</param>
        /// <returns>Wireframe data with container contents included</returns>
        [OperationContract]
        Jallavik.Cms.PageBuilder.WireframeData FindByPageID(long pageId);

        /// <summary>
        /// Returns wireframe for the specified template id
        /// </summary>
        /// <param name="templateId">Template id</param>
        /// <returns>object of WireframeData</returns>
        [OperationContract]
        Jallavik.Cms.PageBuilder.WireframeData FindByTemplateID(long templateId);

        /// <summary>
        /// Gets a array of WireframeData
        /// </summary>
        /// <returns>A one dimensional array of WireframeData objects</returns>
        [OperationContract]
        Jallavik.Cms.PageBuilder.WireframeData[] FindAll();

        /// <summary>
        /// Returns wireframe for the specified folder id
        /// </summary>
        /// <param name="folderId">folder id</param>
        /// <returns>object of WireframeData</returns>
        [OperationContract]
        Jallavik.Cms.PageBuilder.WireframeData[] FindByFolderID(long folderId);

        // widgettype

        /// <summary>
        /// Adds an association between the specified wireframe to specified widget types.
        /// </summary>
        /// <param name="wireframeId">The wireframe id</param>
        /// <param name="widgetTypeId">The widget type id to add</param>
        [OperationContract]
        void AddWidgetTypeAssociation(long wireframeId, long widgetTypeId);

        /// <summary>
        /// Removes widget type association with the wireframe
        /// </summary>
        /// <param name="wireframeId">The wireframe id</param>
        /// <param name="widgetTypeId">The widget type id to remove</param>
        [OperationContract]
        void RemoveWidgetTypeAssociation(long wireframeId, long widgetTypeId);

        /// <summary>
        /// Removes all widget type associations to the wireframe
        /// </summary>
        /// <param name="wireframeId">The wireframe id</param>
        [OperationContract]
        void RemoveAllWidgetTypeAssociations(long wireframeId);

        /// <summary>
        /// Returns widget types of the specified wireframe
        /// </summary>
        /// <param name="wireframeId">The wireframe id</param>
        /// <returns>An array of widget type data.</returns>
        [OperationContract]
        Jallavik.Cms.Widget.WidgetTypeData[] GetAssociatedWidgetTypes(long wireframeId);
    }
}
