/*
 * Client-side IPageModel that forwards page creation, copying, retrieval and saving to a remote
 * page service, along with the check-out, check-in, revert, publish and delete steps. Each method
 * makes one ServiceInstance call inside try/finally, so CloseService runs afterwards even when the
 * call throws. The Boolean each method returns comes straight from the service. Where a method has
 * out parameters, it first assigns a fresh instance, and the service call then assigns the out
 * argument again.
 */
using System;
using System.ComponentModel;
using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Exceptions;
using Jallavik.Cms.PageBuilder;
using Microsoft.Practices.Unity;
namespace Jallavik.Cms.Framework.Services.PageBuilder
{
    /// <summary>
    /// Hidden from IntelliSense in other assemblies while remaining public.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class PageModelClient  : ServiceClient<IPageModel>, IPageModel, ICmsObject
    {
        /// <summary>
        /// Unity resolves the class through this parameterless constructor.
        /// </summary>
        [InjectionConstructor]
        public PageModelClient()
            : base("PageModelService.svc")
        {
        }
        public PageModelClient (string authenticationToken)
            : base("PageModelService.svc", authenticationToken)
        {
        }
        /// <summary>
        /// Forwards every argument in order. imageMeta is optional for callers and is passed to the
        /// service whether it is given or not.
        /// </summary>
        public Boolean Create(String title,Int64 folderid,String aliasname,Int32 languageid,Int64 wireframeid,String metaInfoXml,String summary, out PageData pageinfo, Boolean isAllowToSearch, String imageMeta = "")
        {
            try
            {
                // This is a placeholder only: the service call below assigns pageinfo through its
                // out argument, so callers receive what the service sets.
                pageinfo = new PageData ();
                return ServiceInstance.Create(title,folderid,aliasname,languageid,wireframeid,metaInfoXml,summary,out pageinfo,isAllowToSearch, imageMeta);
            }
            finally
            {
                CloseService();
            }
        }
        /// <summary>
        /// Same flow as Create but without isAllowToSearch or imageMeta, and it calls the service's
        /// CreateMasterLayout.
        /// </summary>
        public Boolean CreateMasterLayout(String title,Int64 folderid,String aliasname,Int32 languageid,Int64 wireframeid,String metaInfoXml,String summary, out PageData pageinfo)
        {
            try
            {
                pageinfo = new PageData ();
                return ServiceInstance.CreateMasterLayout(title,folderid,aliasname,languageid,wireframeid,metaInfoXml,summary,out pageinfo);
            }
            finally
            {
                CloseService();
            }
        }
        public Boolean Save(PageData pageinfo)
        {
            try
            {
                return ServiceInstance.Save(pageinfo);
            }
            finally
            {
                CloseService();
            }
        }
        public Boolean CheckIn(PageData pageinfo)
        {
            try
            {
                return ServiceInstance.CheckIn(pageinfo);
            }
            finally
            {
                CloseService();
            }
        }
        /// <summary>
        /// CheckOut, CheckIn, Revert and Publish each send the whole PageData and return the
        /// service's Boolean unchanged.
        /// </summary>
        public Boolean CheckOut(PageData pageinfo)
        {
            try
            {
                return ServiceInstance.CheckOut(pageinfo);
            }
            finally
            {
                CloseService();
            }
        }
        public Boolean Revert(PageData pageinfo)
        {
            try
            {
                return ServiceInstance.Revert(pageinfo);
            }
            finally
            {
                CloseService();
            }
        }
        public Boolean Publish(PageData pageinfo)
        {
            try
            {
                return ServiceInstance.Publish(pageinfo);
            }
            finally
            {
                CloseService();
            }
        }
        /// <summary>
        /// Only contentdata gets a placeholder here. pageinfo is assigned solely by the service
        /// call's out argument, and that call is enough for C#'s rule that out parameters are
        /// assigned before a normal return.
        /// </summary>
        public Boolean Get(Int64 id, out PageData pageinfo, out ContentBase contentdata, Boolean preview)
        {
            try
            {
                contentdata = new ContentBase ();
                return ServiceInstance.Get(id,out pageinfo,out contentdata,preview);
            }
            finally
            {
                CloseService();
            }
        }
        /// <summary>
        /// This overload returns the page without content data. Its pageinfo placeholder is
        /// replaced by the call's out argument.
        /// </summary>
        public Boolean Get(Int64 id, out PageData pageinfo, Boolean preview)
        {
            try
            {
                pageinfo = new PageData ();
                return ServiceInstance.Get(id,out pageinfo,preview);
            }
            finally
            {
                CloseService();
            }
        }
        public Boolean Delete(PageData pageinfo)
        {
            try
            {
                return ServiceInstance.Delete(pageinfo);
            }
            finally
            {
                CloseService();
            }
        }
        /// <summary>
        /// input is sent as is. The copy arrives in output, and the service call overwrites
        /// output's placeholder.
        /// </summary>
        public Boolean Copy(PageData input,Int64 folderid,String aliasname,Int32 languageid,Int64 wireframeid,String metaInfoXml,String summary, out PageData output, Boolean isAllowToSearch)
        {
            try
            {
                output = new PageData ();
                return ServiceInstance.Copy(input,folderid,aliasname,languageid,wireframeid,metaInfoXml,summary,out output,isAllowToSearch);
            }
            finally
            {
                CloseService();
            }
        }
        /// <summary>
        /// Passes the inherited RequestInformation through ICmsObject for both get and set.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get
            { 
                return RequestInformation; 
            }
            set 
            { 
                RequestInformation = value; 
            }
        }
    }
}
