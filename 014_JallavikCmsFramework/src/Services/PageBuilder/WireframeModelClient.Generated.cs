/*
 * Client-side IWireframeModel that forwards wireframe creation, update, removal and lookups to a
 * remote wireframe service, along with the links between a wireframe and widget types. Every
 * method here is a single ServiceInstance call with no try/finally and no CloseService call. If
 * the call throws, the exception reaches the caller unchanged and nothing else runs in this class.
 * Return values, including the arrays and the Boolean from Remove, are passed back exactly as the
 * service returns them.
 */
using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.PageBuilder;
using Jallavik.Cms.Widget;
using Microsoft.Practices.Unity;
using System.ComponentModel;
using System.ServiceModel;
using System;
namespace Jallavik.Cms.Framework.Services.PageBuilder
{
    /// <summary>
    /// Hidden from IntelliSense in other assemblies while remaining public.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class WireframeModelClient  : ServiceClient<IWireframeModel>, IWireframeModel
    {
        /// <summary>
        /// Unity resolves the class through this parameterless constructor.
        /// </summary>
        [InjectionConstructor]
        public WireframeModelClient()
            : base("WireframeModelService.svc")
        {
        }
        public WireframeModelClient (string authenticationToken)
            : base("WireframeModelService.svc", authenticationToken)
        {
        }
        /// <summary>
        /// Five Create overloads vary by whether a master layout id, a template id or a template
        /// name is sent. The path, thumbnail file and description are common to all of them.
        /// </summary>
        public WireframeData Create(String path,String thumbnailfile,String description,Int64 masterlayoutid)
        {
            return ServiceInstance.Create(path,thumbnailfile,description,masterlayoutid);
        }
        public WireframeData Create(String path,String thumbnailfile,String description)
        {
            return ServiceInstance.Create(path,thumbnailfile,description);
        }
        /// <summary>
        /// templateId sits second, right after path, while masterlayoutid comes last. With an Int64
        /// and three strings, the argument positions decide which overload is bound.
        /// </summary>
        public WireframeData Create(String path,Int64 templateId,String thumbnailfile,String description)
        {
            return ServiceInstance.Create(path,templateId,thumbnailfile,description);
        }
        public WireframeData Create(String path,String thumbnailfile,String description,String templatename)
        {
            return ServiceInstance.Create(path,thumbnailfile,description,templatename);
        }
        public WireframeData Create(String path,Int64 templateId,String thumbnailfile,String description,String templatename)
        {
            return ServiceInstance.Create(path,templateId,thumbnailfile,description,templatename);
        }
        public void Update(WireframeData wireframe)
        {
            ServiceInstance.Update(wireframe);
        }
        public Boolean Remove(Int64 id)
        {
            return ServiceInstance.Remove(id);
        }
        public WireframeData FindByID(Int64 id)
        {
            return ServiceInstance.FindByID(id);
        }
        public WireframeData FindByPageID(Int64 pageId)
        {
            return ServiceInstance.FindByPageID(pageId);
        }
        public WireframeData FindByTemplateID(Int64 templateId)
        {
            return ServiceInstance.FindByTemplateID(templateId);
        }
        /// <summary>
        /// FindAll takes no filter; FindByFolderID narrows the array to one folder id.
        /// </summary>
        public WireframeData[] FindAll()
        {
            return ServiceInstance.FindAll();
        }
        public WireframeData[] FindByFolderID(Int64 folderId)
        {
            return ServiceInstance.FindByFolderID(folderId);
        }
        /// <summary>
        /// The association calls take a wireframe id and a widget type id.
        /// RemoveAllWidgetTypeAssociations clears by wireframe id alone, and
        /// GetAssociatedWidgetTypes reads back the current set.
        /// </summary>
        public void AddWidgetTypeAssociation(Int64 wireframeId,Int64 widgetTypeId)
        {
            ServiceInstance.AddWidgetTypeAssociation(wireframeId,widgetTypeId);
        }
        public void RemoveWidgetTypeAssociation(Int64 wireframeId,Int64 widgetTypeId)
        {
            ServiceInstance.RemoveWidgetTypeAssociation(wireframeId,widgetTypeId);
        }
        public void RemoveAllWidgetTypeAssociations(Int64 wireframeId)
        {
            ServiceInstance.RemoveAllWidgetTypeAssociations(wireframeId);
        }
        public WidgetTypeData[] GetAssociatedWidgetTypes(Int64 wireframeId)
        {
            return ServiceInstance.GetAssociatedWidgetTypes(wireframeId);
        }
    }
}
