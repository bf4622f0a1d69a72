namespace Jallavik.Cms.Contracts.ContentWorkflow
{
    using System.Collections.Generic;
    using System.ServiceModel;

    /// <summary>
    /// Defines the business layer class operation for the core business entity
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(ContentWorkflowDefinitionData))]
    [ServiceKnownType(typeof(ContentWorkflowDefinitionCriteria))]
    public interface IContentWorkflowDefinitionManager : ICmsObject
    {
        /// <summary>
        /// Creates an object.
        /// </summary>
        /// <param name="DefinitionData">The object to create.</param>
        /// <returns>The Newlt created object.</returns>
        [OperationContract(Action = "Add")]
        ContentWorkflowDefinitionData Add(ContentWorkflowDefinitionData DefinitionData);

        /// <summary>
        /// Updates an object.
        /// </summary>
        /// <param name="DefinitionData">The object to update.</param>
        /// <returns>The updated object.</returns>
        [OperationContract(Action = "Update")]
        ContentWorkflowDefinitionData Update(ContentWorkflowDefinitionData DefinitionData);

        /// <summary>
        /// Deletes an object.
        /// </summary>
        /// <param name="DefinitionId">The ID of the object to delete.</param>
        [OperationContract(Action = "Delete")]
        void Delete(long DefinitionId);

        /// <summary>
        /// Gets an object.
        /// </summary>
        /// <param name="DefinitionId">The ID of the object to get.</param>
        /// <returns>The requested object.</returns>
        [OperationContract(Action = "GetItem")]
        ContentWorkflowDefinitionData GetItem(long DefinitionId);

        /// <summary>
        /// Gets the list.
        /// </summary>
        /// <param name="criteria">An IContentWorkflowDefinitionCriteria object containing the criteria with which to query.</param>
        /// <returns>A list of objects representing the results of the query.</returns>
        [OperationContract(Action = "GetList")]
        List<ContentWorkflowDefinitionData> GetList(ContentWorkflowDefinitionCriteria criteria);

        /// <summary>
        /// Checks whether workflow is inherited or not.
        /// </summary>
        /// <param name="objectId">Object Id.</param>
        /// <param name="objectType">Object Type. 1 - Content, 2 - Folder</param>
        /// <returns>True (If Inheriting from Parent) or False (If Not Inheriting from Parent).</returns>
        [OperationContract(Action = "IsHerited")]
        bool IsInherited(long objectId, string objectType);
    }
}
