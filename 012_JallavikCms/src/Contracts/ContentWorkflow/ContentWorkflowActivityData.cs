namespace Jallavik.Cms.Contracts.ContentWorkflow
{
    using System;
    using Jallavik.Cms.Contracts.Common;
    using Newtonsoft.Json;

    /// <summary>
    /// Defines an activity of a content workflow definition.
    /// </summary>
    [Serializable]
    [JsonObject]
    public class ContentWorkflowActivityData : CmsData<ContentWorkflowActivityData>
    {
        /// <summary>
        /// Gets or sets the id of the assigned user or group.
        /// </summary>
        public long UserId { get; set; }

        /// <summary>
        /// Gets or sets the kind of the assigned user.
        /// </summary>
        public ContentWorkflowUserType UserType { get; set; }

        /// <summary>
        /// Gets or sets the id of the escalation target.
        /// </summary>
        public long EscalationObjectId { get; set; }

        /// <summary>
        /// Gets or sets the kind of the escalation target.
        /// </summary>
        public ContentWorkflowUserType EscalationUserType { get; set; }

        /// <summary>
        /// Gets or sets the workflow definition identifier.
        /// </summary>
        public long DefinitionId { get; set; }

        /// <summary>
        /// Gets or sets the name of the activity.
        /// </summary>
        public string ActivityName { get; set; }

        /// <summary>
        /// Gets or sets the approval order.
        /// </summary>
        public int ApprovalOrder { get; set; }

        /// <summary>
        /// Gets or sets whether editing is allowed.
        /// </summary>
        public bool AllowEdit { get; set; }

        /// <summary>
        /// Gets or sets the escalation time interval.
        /// </summary>
        public int EscalationTimeInterval { get; set; }
    }
}
