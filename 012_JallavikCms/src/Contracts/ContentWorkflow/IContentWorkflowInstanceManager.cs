namespace Jallavik.Cms.Contracts.ContentWorkflow

{
    using System.Collections.Generic;
    using System.ServiceModel;

    /// <summary>
    /// Defines the business layer class operation for the core business entity
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(ContentWorkflowInstanceData))]
    [ServiceKnownType(typeof(ContentWorkflowInstanceCriteria))]
    public interface IContentWorkflowInstanceManager : ICmsObject
    {
        /// <summary>
        /// Creates an object.
        /// </summary>
        /// <param name="InstanceData">The object to create.</param>
        /// <returns>The Newlt created object.</returns>
        [OperationContract(Action = "Add")]
        ContentWorkflowInstanceData Add(ContentWorkflowInstanceData InstanceData);

        /// <summary>
        /// Updates an object.
        /// </summary>
        /// <param name="InstanceData">The object to update.</param>
        /// <returns>The updated object.</returns>
        [OperationContract(Action = "Update")]
        ContentWorkflowInstanceData Update(ContentWorkflowInstanceData InstanceData);

        /// <summary>
        /// Deletes an object.
        /// </summary>
        /// <param name="Id">The ID of the object to delete.</param>
        [OperationContract(Action = "Delete")]
        void Delete(long Id);

        /// <summary>
        /// Gets an object.
        /// </summary>
        /// <param name="Id">The ID of the object to get.</param>
        /// <returns>The requested object.</returns>
        [OperationContract(Action = "GetItem")]
        ContentWorkflowInstanceData GetItem(long Id);

        /// <summary>
        /// Gets the list.
        /// </summary>
        /// <param name="Criteria">An IContentWorkflowInstanceCriteria object containing the criteria with which to query.</param>
        /// <returns>A list of objects representing the results of the query.</returns>
        [OperationContract(Action = "GetList")]
        List<ContentWorkflowInstanceData> GetList(ContentWorkflowInstanceCriteria Criteria);
    }
}
