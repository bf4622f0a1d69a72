namespace Jallavik.Cms.Contracts.ContentWorkflow
{
    using System.Collections.Generic;

    /// <summary>
    /// Defines the methods of a DAL that implement the operation needed for the core business entity.
    /// </summary>
    public interface IContentWorkflowDefinitionDAL
    {
        /// <summary>
        /// Creates an object.
        /// </summary>
        /// <param name="definitionData">The object to create.</param>
        /// <returns>The Newlt created object.</returns>
        ContentWorkflowDefinitionData Add(ContentWorkflowDefinitionData definitionData);

        /// <summary>
        /// Updates an object.
        /// </summary>
        /// <param name="definitionData">The object to update.</param>
        /// <returns>The updated object.</returns>
        ContentWorkflowDefinitionData Update(ContentWorkflowDefinitionData definitionData);

        /// <summary>
        /// Deletes an object.
        /// </summary>
        /// <param name="definitionId">The ID of the object to delete.</param>
        void Delete(long definitionId);

        /// <summary>
        /// Gets Content Workflow Definition
        /// </summary>
        /// <param name="criteria">The Content Workflow Definition criteria.</param>
        /// <returns>Content Workflow Definition list.</returns>
        List<ContentWorkflowDefinitionData> GetList(ContentWorkflowDefinitionCriteria criteria);

    }
}
