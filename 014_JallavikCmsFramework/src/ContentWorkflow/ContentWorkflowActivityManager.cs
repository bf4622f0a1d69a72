using Jallavik.Cms.Contracts.ContentWorkflow;
using Jallavik.Cms.Framework;
using static Jallavik.Cms.ObjectFactory;

namespace Jallavik.Cms.Framework.ContentWorkflow
{
    /// <summary>
    /// Provides access to content workflow activities.
    /// </summary>
    public class ContentWorkflowActivityManager : CmsApi<ContentWorkflowActivityManager>
    {
        /// <summary>
        /// Holds the backend activity service, created on first use by ActivityService.
        /// </summary>
        private IContentWorkflowActivityManager _activityService;
        /// <summary>
        /// Created from RequestInformation on first access and reused for every later call on this
        /// instance.
        /// </summary>
        protected IContentWorkflowActivityManager ActivityService
        {
            get
            {
                if (_activityService == null)
                {
                    _activityService = ObjectFactory.GetContentWorkflowActivityManager(RequestInformation);
                }
                return _activityService;
            }
        }

        public ContentWorkflowActivityManager()
            : base()
        {
        }

        public ContentWorkflowActivityManager(Jallavik.Cms.Framework.ApiAccessMode mode)
            : base(mode)
        {
        }

        /// <summary>
        /// Takes and returns whole lists, so a batch is handed to the service in one call. Unlike
        /// the community managers, these calls are not wrapped in try/catch, so failures reach the
        /// caller without being logged here.
        /// </summary>
        public System.Collections.Generic.List<ContentWorkflowActivityData> Add(System.Collections.Generic.List<ContentWorkflowActivityData> lstActivityData)
        {
            return ActivityService.Add(lstActivityData);
        }

        public System.Collections.Generic.List<ContentWorkflowActivityData> Update(System.Collections.Generic.List<ContentWorkflowActivityData> lstActivityData)
        {
            return ActivityService.Update(lstActivityData);
        }

        public void Delete(long activityId)
        {
            ActivityService.Delete(activityId);
        }

        /// <summary>
        /// The id is passed to the service as given.
        /// </summary>
        public ContentWorkflowActivityData GetItem(long definitionId)
        {
            return ActivityService.GetItem(definitionId);
        }

        public System.Collections.Generic.List<ContentWorkflowActivityData> GetList(ContentWorkflowActivityCriteria criteria)
        {
            return ActivityService.GetList(criteria);
        }

        /// <summary>
        /// Synchronizes Advanced Activity Definitions to Basic.
        /// </summary>
        /// <param name="definitionId">Id of the parent workflow definition</param>
        public void SyncAdvancedActivitiestoBasic(long definitionId)
        {
            ActivityService.SyncAdvancedActivitiestoBasic(definitionId);
        }

        /// <summary>
        /// This will update all necessary tables on the CMS item to reflect a new approval
        /// </summary>
        /// <param name="contentworkflowActivityData">The workflow data used to update the cms tables</param>
        public void UpdateCMSItemApproval(ContentWorkflowActivityData contentworkflowActivityData)
        {
            ActivityService.UpdateCMSItemApproval(contentworkflowActivityData);
        }
    }
}
