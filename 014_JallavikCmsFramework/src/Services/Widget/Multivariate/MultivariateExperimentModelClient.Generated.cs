/*
 * Client-side IMultivariateExperimentModel that forwards experiment records to a remote service.
 * An experiment is addressed either by its own id or by the pair of experiment page id and target
 * page id. The Find and Remove overloads accept either form, while the FindBy and RemoveBy methods
 * work on one page id at a time. Each method makes one ServiceInstance call in try/finally, so
 * CloseService runs after every call, including one that fails.
 */
using System.ServiceModel;
using System.Collections.Generic;
namespace Jallavik.Cms.Framework.Services.Widget.Multivariate
{
    using Jallavik.Cms;
    using Jallavik.Cms.Common; 
    using Jallavik.Cms.Framework; 
    using Jallavik.Cms.Widget.Multivariate;
    using Jallavik.Cms.Search;
    using Microsoft.Practices.Unity;

    public class MultivariateExperimentModelClient  : ServiceClient<IMultivariateExperimentModel>, IMultivariateExperimentModel
    {
        /// <summary>
        /// Unity resolves the class through this parameterless constructor.
        /// </summary>
        [InjectionConstructor]
        public MultivariateExperimentModelClient()
            : base("MultivariateExperimentModelService.svc")
        {
        }
        /// <summary>
        /// Forwards an authentication token to the base, along with the same service name.
        /// </summary>
        public MultivariateExperimentModelClient (string authenticationToken)
            : base("MultivariateExperimentModelService.svc", authenticationToken)
        {
        }
        /// <summary>
        /// maxConversions is forwarded unchanged, with no range check made here.
        /// </summary>
        public MultivariateExperimentData Create(long experimentPageID,long targetPageID,int maxConversions)
        {
            try
            {
                return ServiceInstance.Create(experimentPageID,targetPageID,maxConversions);
            }
            finally
            {
                CloseService();
            }
        }
        /// <summary>
        /// Update is keyed by the page pair rather than by an id, and it returns nothing.
        /// </summary>
        public void Update(long experimentPageID,long targetPageID,int maxConversions)
        {
            try
            {
                ServiceInstance.Update(experimentPageID,targetPageID,maxConversions);
            }
            finally
            {
                CloseService();
            }
        }
        public MultivariateExperimentData Find(long id)
        {
            try
            {
                return ServiceInstance.Find(id);
            }
            finally
            {
                CloseService();
            }
        }
        /// <summary>
        /// Pair lookup. The id-only overload is chosen when a single long is passed.
        /// </summary>
        public MultivariateExperimentData Find(long experimentPageID,long targetPageID)
        {
            try
            {
                return ServiceInstance.Find(experimentPageID,targetPageID);
            }
            finally
            {
                CloseService();
            }
        }
        /// <summary>
        /// Returns a list, unlike Find, holding every experiment that shares the given experiment
        /// page id.
        /// </summary>
        public List<MultivariateExperimentData> FindByExperimentPageID(long experimentPageID)
        {
            try
            {
                return ServiceInstance.FindByExperimentPageID(experimentPageID);
            }
            finally
            {
                CloseService();
            }
        }
        /// <summary>
        /// Same as FindByExperimentPageID but matched on the target page id.
        /// </summary>
        public List<MultivariateExperimentData> FindByTargetPageID(long targetPageID)
        {
            try
            {
                return ServiceInstance.FindByTargetPageID(targetPageID);
            }
            finally
            {
                CloseService();
            }
        }
        /// <summary>
        /// Remove mirrors Find: it takes either one id or the experiment and target page pair.
        /// </summary>
        public void Remove(long id)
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
        public void Remove(long experimentPageID,long targetPageID)
        {
            try
            {
                ServiceInstance.Remove(experimentPageID,targetPageID);
            }
            finally
            {
                CloseService();
            }
        }
        /// <summary>
        /// Bulk removals by one page id, on either side of the pair.
        /// </summary>
        public void RemoveByTargetPageID(long targetPageID)
        {
            try
            {
                ServiceInstance.RemoveByTargetPageID(targetPageID);
            }
            finally
            {
                CloseService();
            }
        }
        public void RemoveByExperimentPageID(long experimentPageID)
        {
            try
            {
                ServiceInstance.RemoveByExperimentPageID(experimentPageID);
            }
            finally
            {
                CloseService();
            }
        }
    }
} 
