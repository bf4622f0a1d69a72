/*
 * Client-side ITemplateModel that forwards template creation, update, removal, lookups and
 * thumbnail generation to a remote template service. Each method makes one ServiceInstance call in
 * try/finally, so CloseService runs afterwards whether the call returns or throws. The four Create
 * overloads share base arguments: path, type, subtype, thumbnail file and description. They differ
 * only in whether a master layout id, a template name or both are added. Each is forwarded to the
 * service overload with the same parameter list.
 */
using System;
using System.Collections.Generic;
using System.ServiceModel;
using System.ComponentModel;
using Jallavik.Cms;
using Jallavik.Cms.Common;
using Microsoft.Practices.Unity;
namespace Jallavik.Cms.Framework.Services.PageBuilder
{
    /// <summary>
    /// Hidden from IntelliSense in other assemblies while remaining public.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class TemplateModelClient  : ServiceClient<ITemplateModel>, ITemplateModel
    {
        /// <summary>
        /// Unity builds the client through this constructor, which passes only the service name.
        /// </summary>
        [InjectionConstructor]
        public TemplateModelClient()
            : base("TemplateModelService.svc")
        {
        }
        /// <summary>
        /// Also forwards an authentication token to the base, along with the same service name.
        /// </summary>
        public TemplateModelClient (string authenticationToken)
            : base("TemplateModelService.svc", authenticationToken)
        {
        }
        /// <summary>
        /// Base overload: no master layout id and no template name are sent.
        /// </summary>
        public TemplateData Create(String path,EkEnumeration.TemplateType type,EkEnumeration.TemplateSubType subType,String thumbnailfile,String description)
        {
            try
            {
                return ServiceInstance.Create(path,type,subType,thumbnailfile,description);
            }
            finally
            {
                CloseService();
            }
        }
        /// <summary>
        /// Adds masterLayoutID to the base arguments.
        /// </summary>
        public TemplateData Create(String path,EkEnumeration.TemplateType type,EkEnumeration.TemplateSubType subType,String thumbnailfile,String description,Int64 masterLayoutID)
        {
            try
            {
                return ServiceInstance.Create(path,type,subType,thumbnailfile,description,masterLayoutID);
            }
            finally
            {
                CloseService();
            }
        }
        /// <summary>
        /// Adds templateName instead of a master layout id. An Int64 sixth argument binds the
        /// previous overload and a string binds this one. Passing both goes to the last overload.
        /// </summary>
        public TemplateData Create(String path,EkEnumeration.TemplateType type,EkEnumeration.TemplateSubType subType,String thumbnailfile,String description,String templateName)
        {
            try
            {
                return ServiceInstance.Create(path,type,subType,thumbnailfile,description,templateName);
            }
            finally
            {
                CloseService();
            }
        }
        public TemplateData Create(String path,EkEnumeration.TemplateType type,EkEnumeration.TemplateSubType subType,String thumbnailfile,String description,Int64 masterLayoutID,String templateName)
        {
            try
            {
                return ServiceInstance.Create(path,type,subType,thumbnailfile,description,masterLayoutID,templateName);
            }
            finally
            {
                CloseService();
            }
        }
        /// <summary>
        /// Returns nothing, so a failed update reaches the caller only if ServiceInstance throws,
        /// and CloseService runs before the exception leaves.
        /// </summary>
        public void Update(TemplateData template)
        {
            try
            {
                ServiceInstance.Update(template);
            }
            finally
            {
                CloseService();
            }
        }
        public void Remove(Int64 id)
        {
            try
            {
                ServiceInstance.Remove(id);
            }
            finally
            {
                CloseService();
            }
        }
        /// <summary>
        /// The three Find methods each return a single TemplateData, keyed by template id, master
        /// layout id or content id.
        /// </summary>
        public TemplateData FindByID(Int64 id)
        {
            try
            {
                return ServiceInstance.FindByID(id);
            }
            finally
            {
                CloseService();
            }
        }
        public TemplateData FindByMasterLayoutID(Int64 masterlayoutid)
        {
            try
            {
                return ServiceInstance.FindByMasterLayoutID(masterlayoutid);
            }
            finally
            {
                CloseService();
            }
        }
        public TemplateData FindByContentID(Int64 contentid)
        {
            try
            {
                return ServiceInstance.FindByContentID(contentid);
            }
            finally
            {
                CloseService();
            }
        }
        /// <summary>
        /// Two GenerateThumbnail overloads take either a file name or a master layout id. Overload
        /// resolution picks by argument type, string or Int64, and both return the service's string
        /// as is.
        /// </summary>
        public string GenerateThumbnail(string Filename)
        {
            try
            {
                return ServiceInstance.GenerateThumbnail(Filename);
            }
            finally
            {
                CloseService();
            }
        }
        public string GenerateThumbnail(Int64 MasterLayoutID)
        {
            try
            {
                return ServiceInstance.GenerateThumbnail(MasterLayoutID);
            }
            finally
            {
                CloseService();
            }
        }
    }
}
