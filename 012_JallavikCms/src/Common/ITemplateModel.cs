#region using

using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.PageBuilder;
using System;
using System.ServiceModel;

#endregion using

namespace Jallavik.Cms.Common
{
    /// <summary>
    /// The interface supported by Template Data Access.
    /// </summary>
    /// <remarks>
    /// This class is used for CRUD operations for Template.
    /// </remarks>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    public interface ITemplateModel
    {
        /// <summary>
        /// Creates a new template
        /// </summary>
        /// <param name="path">Master layout path </param>
        /// <param name="type">Template Type</param>
        /// <returns>New Template Data</returns>
        [OperationContract(Name = "Create")]
        TemplateData Create(string path, EkEnumeration.TemplateType type, EkEnumeration.TemplateSubType subType, string thumbnailfile, String description);

        /// <summary>
        /// Creates the new template with master layout
        /// </summary>
        /// <param name="path">Physical path of the file path</param>
        /// <param name="type">Template type: one of EkEnumeration.TemplateType</param>
        /// <param name="thumbnailfile">full path to JPG thumbnail file that represents design</param>
        /// <param name="masterLayoutID">ID of the master layout file</param>
        /// <param name="description">"Embedded style sheet (designWidth:900px;designHeight:500px;);"</param>
        /// <returns>Template data</returns>
        [OperationContract(Name = "CreateWithMasterLayout")]
        TemplateData Create(String path, EkEnumeration.TemplateType type, EkEnumeration.TemplateSubType subType, String thumbnailfile, String description, long masterLayoutID);

        /// <summary>
        /// Creates the new template with template name
        /// </summary>
        /// <param name="path">Physical path of the file path</param>
        /// <param name="type">Template type: one of EkEnumeration.TemplateType</param>
        /// <param name="thumbnailfile">full path to JPG thumbnail file that represents design</param>
        /// <param name="description">"Embedded style sheet (designWidth:900px;designHeight:500px;);"</param>
        /// <param name="templateName">Template Name</param>
        /// <returns>Template data</returns>
        [OperationContract(Name = "CreateWithTemplateName")]
        TemplateData Create(String path, EkEnumeration.TemplateType type, EkEnumeration.TemplateSubType subType, String thumbnailfile, String description, String templateName);

        /// <summary>
        /// Creates new template with templatename and masterlayout
        /// </summary>
        /// <param name="path">Physical path of the file path</param>
        /// <param name="type">Template type: one of EkEnumeration.TemplateType</param>
        /// <param name="thumbnailfile">full path to JPG thumbnail file that represents design</param>
        /// <param name="masterLayoutID">ID of the master layout file</param>
        /// <param name="description">"Embedded style sheet (designWidth:900px;designHeight:500px;);"</param>
        /// <param name="templateName">Template Name</param>
        /// <returns>Template data</returns>
        [OperationContract(Name = "CreateWithMasterLayoutAndTemplateName")]
        TemplateData Create(String path, EkEnumeration.TemplateType type, EkEnumeration.TemplateSubType subType, String thumbnailfile, String description, long masterLayoutID, string templateName);


        /// <summary>
        /// Updates existing template
        /// </summary>
        /// <param name="template">Template data</param>
        [OperationContract]
        void Update(TemplateData template);

        /// <summary>
        /// Removes template by Id
        /// </summary>
        /// <param name="id">Template ID</param>
        [OperationContract]
        void Remove(long id);

        /// <summary>
        /// Gets template by Id
        /// </summary>
        /// <param name="id">Template ID</param>
        /// <returns>Template data</returns>
        [OperationContract]
        TemplateData FindByID(long id);

        /// <summary>
        /// Gets template by master layout id
        /// </summary>
        /// <param name="masterlayoutid">master layout ID of this template</param>
        /// <returns>Template data</returns>
        [OperationContract]
        TemplateData FindByMasterLayoutID(long masterlayoutid);

        /// <summary>
        /// Gets template by content id
        /// </summary>
        /// <param name="contentid">Content id of template</param>
        /// <returns>Template data</returns>
        [OperationContract]
        TemplateData FindByContentID(long contentid);

        /// <summary>
        /// Generates a thumbnail image for the template
        /// </summary>
        /// <param name="Filename"> Input file name</param>
        /// <returns>file name of the thumbnail file</returns>
        [OperationContract(Name = "GenerateThumbnailForTemplate")]
        string GenerateThumbnail(string Filename);

        /// <summary>
        /// Generates a thumbnail image for the masterlayout
        /// </summary>
        /// <param name="MasterLayoutID"> Input masterlayout id</param>
        /// <returns>file name of the thumbnail file</returns>
        [OperationContract(Name = "GenerateThumbnailForMasterLayout")]
        string GenerateThumbnail(long MasterLayoutID);
    }
}
