namespace Jallavik.Cms.Contracts.Common
{
    /// <summary>
    /// The properties of a ContentWorkflowInstance that can be evaluated or sorted against.
    /// </summary>
    public enum ContentWorkflowInstanceProperty
    {
        /// <summary>
        /// Instance Id
        /// </summary>
        Id,
        /// <summary>
        /// Definition Id
        /// </summary>
        DefinitionId,
        /// <summary>
        /// The Content Id
        /// </summary>
        ContentId,
        /// <summary>
        /// Approver Id
        /// </summary>
        ApproverId,
        /// <summary>
        /// Instance Id
        /// </summary>
        InstanceId,
        /// <summary>
        /// Current State
        /// </summary>
        CurrentState,
        /// <summary>
        /// Previous State
        /// </summary>
        PreviousState,
        /// <summary>
        /// Workflow Status
        /// </summary>
        Status,
        /// <summary>
        /// Date Started
        /// </summary>
        DateStarted,
        /// <summary>
        /// DateModified
        /// </summary>
        DateModified,
        /// <summary>
        /// Is Escalated
        /// </summary>
        IsEscalated
    }
}
