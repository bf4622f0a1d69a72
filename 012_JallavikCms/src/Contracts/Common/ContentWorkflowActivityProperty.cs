namespace Jallavik.Cms.Contracts.Common
{
    /// <summary>
    /// The properties of a ContentWorkflowActivity that can be evaluated or sorted against.
    /// </summary>
    public enum ContentWorkflowActivityProperty
    {
        /// <summary>
        /// Activity Id
        /// </summary>
        Id,
        /// <summary>
        /// The user Id
        /// </summary>
        UserId,
        /// <summary>
        /// User Type.
        /// </summary>
        UserType,
        /// <summary>
        /// EscalationUserId
        /// </summary>
        EscalationUserId,
        /// <summary>
        /// Escalation User Type.
        /// </summary>
        EscalationUserType,
        /// <summary>
        /// The definition Id.
        /// </summary>
        DefinitionId,
        /// <summary>
        /// The Activity name.
        /// </summary>
        ActivityName,
        /// <summary>
        /// Approval Order
        /// </summary>
        ApprovalOrder,
        /// <summary>
        /// Allow Edit
        /// </summary>
        AllowEdit,
        /// <summary>
        /// EscalationTimeInterval
        /// </summary>
        EscalationTimeInterval,
        /// <summary>
        /// The step order, by the name the activity manager sorts on.
        /// </summary>
        ActivitySortOrder = ApprovalOrder
    }
}
