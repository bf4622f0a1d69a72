/*
 * Puts a permission gate in front of ContentWorkflowInstanceDAL for workflow instances. Add,
 * Update and Delete first check the current user's id with ContentWorkflowUtilities and throw a
 * CmsException on refusal. Only after that do they forward to a DAL built from the base
 * RequestInformation. GetItem and GetList skip the check. GetItem is a GetList call with a single
 * Id filter that returns the first match or null. No fields are kept, so calls may come in any
 * order.
 */
namespace Jallavik.Cms.BusinessObjects.ContentWorkflow
{
    using System.Collections.Generic;
    using System.Linq;

    using Jallavik.Cms.BusinessObjects.ContentWorkflow.DAL;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Contracts.Common;
    using Jallavik.Cms.Contracts.ContentWorkflow;
    using Jallavik.Cms.Instrumentation;

    /// <summary>
    /// Business object behind IContentWorkflowInstanceManager. Every write method follows the same
    /// order: start log, permission check, one DAL call, end log in finally.
    /// </summary>
    public class ContentWorkflowInstance : CmsBusinessObject, IContentWorkflowInstanceManager
    {
        #region Construction
        /// <summary>
        /// No-arg constructor for ContentWorkflowInstance class
        /// </summary>
        private ContentWorkflowInstance() { }

        /// <summary>
        /// Constructor for this class.
        /// </summary>
        /// <param name="requestInformation"></param>
        public ContentWorkflowInstance(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }
        #endregion

        #region IContentWorkflowInstanceManager implementation
        /// <summary>
        /// Adds the particular ContentWorkflowInstance configuration object.
        /// </summary>
        /// <param name="instanceData"></param>
        /// <returns></returns>
        public ContentWorkflowInstanceData Add(ContentWorkflowInstanceData instanceData)
        {
            Log.WriteStartMethod();

            try
            {
                // Here the utilities object is built with its no-argument constructor, and the
                // user id is the only request data passed to the check.
                if (!new ContentWorkflowUtilities().IsAllowed(this.RequestInformation.UserId))
                {
                    throw (new CmsException(GetMessage("lbl Contentworkflow no permission")));
                }

                ContentWorkflowInstanceDAL dal = new ContentWorkflowInstanceDAL(this.RequestInformation);

                // Returns the instance as the DAL gives it back after storing it.
                return dal.Add(instanceData);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Updates the particular ContentWorkflowInstance configuration object.
        /// </summary>
        /// <param name="instanceData"></param>
        /// <returns></returns>
        public ContentWorkflowInstanceData Update(ContentWorkflowInstanceData instanceData)
        {
            Log.WriteStartMethod();

            try
            {
                // Update repeats the permission check from Add. It does not check for instances in
                // process, which the definition manager's Update does.
                if (!new ContentWorkflowUtilities().IsAllowed(this.RequestInformation.UserId))
                {
                    throw (new CmsException(GetMessage("lbl Contentworkflow no permission")));
                }

                ContentWorkflowInstanceDAL dal = new ContentWorkflowInstanceDAL(this.RequestInformation);

                // Returns the DAL's result for the updated instance.
                return dal.Update(instanceData);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Deletes the given ContentWorkflowInstance configuration object.
        /// </summary>
        /// <param name="Id"></param>
        public void Delete(long Id)
        {
            Log.WriteStartMethod();

            try
            {
                // The id is not checked for existence first. The DAL delete receives it as given.
                if (!new ContentWorkflowUtilities().IsAllowed(this.RequestInformation.UserId))
                {
                    throw (new CmsException(GetMessage("lbl Contentworkflow no permission")));
                }

                ContentWorkflowInstanceDAL dal = new ContentWorkflowInstanceDAL(this.RequestInformation);
                dal.Delete(Id);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets a ContentWorkflowInstance object for the given instance id.
        /// </summary>
        /// <param name="Id"></param>
        /// <returns></returns>
        public ContentWorkflowInstanceData GetItem(long Id)
        {
            List<ContentWorkflowInstanceData> lstInstances = null;
            ContentWorkflowInstanceData instanceData = null;

            Log.WriteStartMethod();

            try
            {
                ContentWorkflowInstanceCriteria criteria = new ContentWorkflowInstanceCriteria();
                // The id filter is the only criterion, so at most the rows with that id come back.
                criteria.AddFilter(ContentWorkflowInstanceProperty.Id, CriteriaFilterOperator.EqualTo, Id);
                lstInstances = GetList(criteria);
                // Returns the first match, or null when the list is empty.
                instanceData = lstInstances.Any() ? lstInstances[0] : null;
            }
            finally
            {
                Log.WriteEndMethod();
            }

            return instanceData;
        }

        /// <summary>
        /// Gets a list of ContentWorkflowInstance objects using the given criteria.
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public List<ContentWorkflowInstanceData> GetList(ContentWorkflowInstanceCriteria criteria)
        {
            Log.WriteStartMethod();

            try
            {
                ContentWorkflowInstanceDAL dal = new ContentWorkflowInstanceDAL(this.RequestInformation);
                // Criteria pass through unchanged to the DAL, which decides filtering and paging.
                return dal.GetList(criteria);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }
        #endregion
    }
}
