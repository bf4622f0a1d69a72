namespace Jallavik.Cms.Contracts.ContentWorkflow
{
    using System.Collections.Generic;
    using System.ServiceModel;

    /// <summary>
    /// Defines the business layer class operation for the core business entity
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(ContentWorkflowActivityData))]
    [ServiceKnownType(typeof(ContentWorkflowActivityCriteria))]
    public interface IContentWorkflowActivityManager : ICmsObject
    {
        /// <summary>
        /// Creates an object.
        /// </summary>
        /// <param name="lstDefinitionData">The object to create.</param>
        /// <returns>The Newlt created object.</returns>
        [OperationContract(Action = "Add")]
        List<ContentWorkflowActivityData> Add(List<ContentWorkflowActivityData> lstDefinitionData);

        /// <summary>
        /// Updates an object.
        /// </summary>
        /// <param name="lstDefinitionData">The object to update.</param>
        /// <returns>The updated object.</returns>
        [OperationContract(Action = "Update")]
        List<ContentWorkflowActivityData> Update(List<ContentWorkflowActivityData> lstDefinitionData);

        /// <summary>
        /// Deletes an object.
        /// </summary>
        /// <param name="ActivityId">The ID of the object to delete.</param>
        [OperationContract(Action = "Delete")]
        void Delete(long ActivityId);

        /// <summary>
        /// Gets an object.
        /// </summary>
        /// <param name="ActivityId">The ID of the object to get.</param>
        /// <returns>The requested object.</returns>
        [OperationContract(Action = "GetItem")]
        ContentWorkflowActivityData GetItem(long ActivityId);

        /// <summary>
        /// Gets the list.
        /// </summary>
        /// <param name="criteria">An IContentWorkflowActivityCriteria object containing the criteria with which to query.</param>
        /// <returns>A list of objects representing the results of the query.</returns>
        [OperationContract(Action = "GetList")]
        List<ContentWorkflowActivityData> GetList(ContentWorkflowActivityCriteria criteria);

        /// <summary>
        /// To sync the Advanced Activities of the workflow definition to Basic Activities of the workflow definition
        /// </summary>
        /// <param name="definitionId">Definition Id</param>
        [OperationContract(Action = "SyncAdvancedActivitiestoBasic")]
        void SyncAdvancedActivitiestoBasic(long definitionId);

        /// <summary>
        /// To Update CMS Item Approval based on activity to User In Workflow
        /// </summary>
        /// <param name="contentworkflowActivityData">The workflow activity.</param>
        [OperationContract(Action = "UpdateCMSItemApproval")]
        void UpdateCMSItemApproval(ContentWorkflowActivityData contentworkflowActivityData);

    }
}
