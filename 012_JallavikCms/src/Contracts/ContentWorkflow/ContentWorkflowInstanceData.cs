namespace Jallavik.Cms.Contracts.ContentWorkflow
{
    using System;

    /// <summary>
    /// Defines a running instance of a content workflow.
    /// </summary>
    [Serializable]
    public class ContentWorkflowInstanceData : CmsData<ContentWorkflowInstanceData> 
    {
        /// <summary>
        /// Gets or sets the user identifier of the current approver.
        /// </summary>
        /// <value>The approver id.</value>
        public long ApproverId
        {
            // Current approver's user id at this point of the instance.
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the content identifier.
        /// </summary>
        /// <value>The associated content ID.</value>
        public long ContentId
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the name of the current state.
        /// </summary>
        /// <value>The name of the current state.</value>
        public string CurrentState
        {
            // Name of the state the instance is now in; PreviousState holds the state before it.
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the date and time since this transition was last modified.
        /// </summary>
        /// <value>The date the transition was last modified.</value>
        public DateTime DateModified
        {
            // Both dates default to DateTime.MinValue when never set.
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the date and time this workflow transition was started.
        /// </summary>
        /// <value>The date the transition was started.</value>
        public DateTime DateStarted
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the workflow definition identifier.
        /// </summary>
        /// <value>The workflow definition identifier.</value>
        public long DefinitionId
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the unique identifier of the workflow transition.
        /// </summary>
        /// <value>The unique identifier of the workflow transition.</value>
        public Guid InstanceId
        {
            // Identifies one running instance, unlike DefinitionId, which is shared by all
            // instances of a definition.
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the name of the previous state.
        /// </summary>
        /// <value>The name of the previous state.</value>
        public string PreviousState
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the status of this content workflow.
        /// </summary>
        /// <value>The status.</value>
        public string Status
        {
            // A free text status; this class puts no rule on its values.
            get;
            set;
        }

        /// <summary>
        /// Gets or sets whether the history has been escalated.
        /// </summary>
        public bool IsEscalated
        {
            // Defaults to false until the instance is escalated.
            get;
            set;
        }
    }
}
