namespace Jallavik.Cms.Contracts.ContentWorkflow
{
    using System.Collections.Generic;

    /// <summary>
    /// Defines the methods of a DAL that implement the operation needed for the core business entity.
    /// </summary>
    public interface IContentWorkflowActivityDAL
    {
        /// <summary>
        /// Creates an object.
        /// </summary>
        /// <param name="lstActivityData">The object to create.</param>
        /// <returns>The Newlt created object.</returns>
        List<ContentWorkflowActivityData> Add(List<ContentWorkflowActivityData> lstActivityData);

        /// <summary>
        /// Updates an object.
        /// </summary>
        /// <param name="lstActivityData">The object to update.</param>
        /// <returns>The updated object.</returns>
        List<ContentWorkflowActivityData> Update(List<ContentWorkflowActivityData> lstActivityData);

        /// <summary>
        /// Deletes an object.
        /// </summary>
        /// <param name="activityId">The ID of the object to delete.</param>
        void Delete(long activityId);

        /// <summary>
        /// Gets Content Workflow Activity
        /// </summary>
        /// <param name="criteria">The Content Workflow Activity criteria.</param>
        /// <returns>Content Workflow Activity list.</returns>
        List<ContentWorkflowActivityData> GetList(ContentWorkflowActivityCriteria criteria);

    }
}
