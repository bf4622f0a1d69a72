/*
 * Client-side IMultivariateReportModel that forwards hit and conversion records for page variants
 * to a remote reporting service. Records are keyed by id, by page id, or by page id plus variant
 * Guid. Every method is a bare ServiceInstance call with no try/finally or CloseService, so
 * exceptions pass straight to the caller.
 */
using System.ServiceModel;
using System;
using System.Collections.Generic;
namespace Jallavik.Cms.Framework.Services.Widget.Multivariate
{
    using Jallavik.Cms;
    using Jallavik.Cms.Common; 
    using Jallavik.Cms.Framework; 
    using Jallavik.Cms.Widget.Multivariate;
    using Jallavik.Cms.Search;
    using Microsoft.Practices.Unity;

    public class MultivariateReportModelClient  : ServiceClient<IMultivariateReportModel>, IMultivariateReportModel
    {
        /// <summary>
        /// Unity resolves the class through this parameterless constructor.
        /// </summary>
        [InjectionConstructor]
        public MultivariateReportModelClient()
            : base("MultivariateReportModelService.svc")
        {
        }
        public MultivariateReportModelClient (string authenticationToken)
            : base("MultivariateReportModelService.svc", authenticationToken)
        {
        }
        /// <summary>
        /// hits and conversions are sent as given. Update also carries the record id and the
        /// disabled flag.
        /// </summary>
        public MultivariateReportData Create(long pageId,Guid variantGuid,int hits,int conversions)
        {
            return ServiceInstance.Create(pageId,variantGuid,hits,conversions);
        }
        public MultivariateReportData Update(long id,long pageId,Guid variantGuid,int hits,int conversions,bool disabled)
        {
            return ServiceInstance.Update(id,pageId,variantGuid,hits,conversions,disabled);
        }
        public MultivariateReportData FindByID(long id)
        {
            return ServiceInstance.FindByID(id);
        }
        public List<MultivariateReportData> FindByPageID(long pageId)
        {
            return ServiceInstance.FindByPageID(pageId);
        }
        /// <summary>
        /// Looks a single record up by a Guid alone, without a page id.
        /// </summary>
        public MultivariateReportData FindByCombinationGuid(Guid combinationGuid)
        {
            return ServiceInstance.FindByCombinationGuid(combinationGuid);
        }
        public List<MultivariateReportData> FindAll()
        {
            return ServiceInstance.FindAll();
        }
        /// <summary>
        /// IncrementHits and IncrementConversions take no count. AddHits instead sends explicit hit
        /// and conversion counts for the same page and variant.
        /// </summary>
        public void IncrementHits(long pageId,Guid variantGuid)
        {
            ServiceInstance.IncrementHits(pageId,variantGuid);
        }
        public void IncrementConversions(long pageId,Guid variantGuid)
        {
            ServiceInstance.IncrementConversions(pageId,variantGuid);
        }
        public void AddHits(long pageId,Guid variantGuid,int hits,int conversions)
        {
            ServiceInstance.AddHits(pageId,variantGuid,hits,conversions);
        }
        public void Remove(long id)
        {
            ServiceInstance.Remove(id);
        }
        /// <summary>
        /// The answer comes straight from the service, and nothing is cached here.
        /// </summary>
        public bool IsMultivariateAdmin()
        {
            return ServiceInstance.IsMultivariateAdmin();
        }
        /// <summary>
        /// Removes by page id, unlike Remove, which takes a record id.
        /// </summary>
        public void RemoveByPageID(long pageID)
        {
            ServiceInstance.RemoveByPageID(pageID);
        }
    }
} 
