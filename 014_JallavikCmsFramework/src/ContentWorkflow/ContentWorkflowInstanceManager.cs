/*
 * Manages content workflow instances through add, update, delete, item and list calls, forwarding
 * each to an instance service. The service is created from RequestInformation the first time
 * InstanceService is read and reused after that. These methods have no try and catch, so failures
 * reach the caller without being logged here.
 */
using Jallavik.Cms.Contracts.ContentWorkflow;
using Jallavik.Cms.Framework;
using static Jallavik.Cms.ObjectFactory;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.ContentWorkflow
{
    /// <summary>
    /// Provides access to contentworkflow instances
    /// </summary>
    public class ContentWorkflowInstanceManager : CmsApi<ContentWorkflowInstanceManager>
    {
        /// <summary>
        /// Null until InstanceService is first read, then shared by all methods.
        /// </summary>
        private IContentWorkflowInstanceManager _instanceService;

        public ContentWorkflowInstanceManager()
            : base()
        {
        }

        public ContentWorkflowInstanceManager(Jallavik.Cms.Framework.ApiAccessMode mode)
            : base(mode)
        {
        }

        protected IContentWorkflowInstanceManager InstanceService
        {
            get
            {
                if (_instanceService == null)
                {
                    // ObjectFactory is called only once per manager.
                    _instanceService = ObjectFactory.GetContentWorkflowInstanceManager(RequestInformation);
                }
                return _instanceService;
            }
        }

        public ContentWorkflowInstanceData Add(ContentWorkflowInstanceData instanceData)
        {
            return InstanceService.Add(instanceData);
        }

        public ContentWorkflowInstanceData Update(ContentWorkflowInstanceData instanceData)
        {
            return InstanceService.Update(instanceData);
        }

        /// <summary>
        /// The id is not checked here before it is forwarded to the service.
        /// </summary>
        public void Delete(long Id)
        {
            InstanceService.Delete(Id);
        }

        public ContentWorkflowInstanceData GetItem(long Id)
        {
            return InstanceService.GetItem(Id);
        }

        public List<ContentWorkflowInstanceData> GetList(ContentWorkflowInstanceCriteria criteria)
        {
            return InstanceService.GetList(criteria);
        }
    }
}
