/*
 * Client-side IPageAssociation that forwards page association updates, listing and deletion to a
 * remote service. Each call closes the service in a finally block afterwards. Pages are addressed
 * by id plus language, and list queries return the paging total on the caller's criteria.
 */
using System.ComponentModel;
using System.ServiceModel;
namespace Jallavik.Cms.Framework.Services.PageBuilder
{
    using Jallavik.Cms;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Framework;
    using Jallavik.Cms.PageBuilder;
    using Jallavik.Cms.Search;
    using System.Collections.Generic;
    using Microsoft.Practices.Unity;

    /// <summary>
    /// Hides the class from IntelliSense outside its assembly. It stays public and usable.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class PageAssociationServiceClient  : ServiceClient<IPageAssociation>, IPageAssociation, ICmsObject
    {
        /// <summary>
        /// Unity uses this constructor when it resolves the class.
        /// </summary>
        [InjectionConstructor]
        public PageAssociationServiceClient()
            : base("PageAssociationService.svc")
        {
        }
        public PageAssociationServiceClient (string authenticationToken)
            : base("PageAssociationService.svc", authenticationToken)
        {
        }

        /// <summary>
        /// Sends the page id, the language and the whole object list to the service in one call.
        /// </summary>
        public void Update(long pageId, int pageLanguage, System.Collections.Generic.List<Jallavik.Cms.PageBuilder.ObjectData> objects)
        {
            try
            {
                ServiceInstance.Update(pageId,pageLanguage,objects);
            }
            finally
            {
                CloseService();
            }
        }
        public List<PageAssociationData> GetList(Criteria<PageAssociationProperty> criteria)
        {
            try
            {
                // The local copy lets the ref call hand back a different criteria object. Only its
                // PagingInfo.TotalRecords is copied onto the caller's criteria, so both need a
                // non-null PagingInfo.
                var requestCriteria = criteria;
                var result = ServiceInstance.GetListRef(ref requestCriteria);
                criteria.PagingInfo.TotalRecords = requestCriteria.PagingInfo.TotalRecords;
                return result;
            }
            finally
            {
                CloseService();
            }
        }
        /// <summary>
        /// Explicit ref member routed through GetList. The ref argument itself is never reassigned.
        /// </summary>
        List<PageAssociationData> IPageAssociation.GetListRef(ref Criteria<PageAssociationProperty> criteria)
        {
            return this.GetList(criteria);
        }
        /// <summary>
        /// Deletion is keyed by the same page id and language pair that Update uses.
        /// </summary>
        public void Delete(long pageId, int pageLanguage)
        {
            try
            {
                ServiceInstance.Delete(pageId,pageLanguage);
            }
            finally
            {
                CloseService();
            }
        }
        #region "ICmsObject Members"
        /// <summary>
        /// Passes the inherited RequestInformation through the ICmsObject interface for both get
        /// and set.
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
        #endregion
    }
}
