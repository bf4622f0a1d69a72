namespace Jallavik.Cms.Contracts.ContentWorkflow
{
    using System;
    using System.Collections.Generic;

    /// <summary>
    /// Defines an activity of a configured content workflow.
    /// </summary>
    [Serializable]
    public class ContentWorkflowConfigurationActivity : IContentWorkflowConfigurationActivity
    {
        /// <summary>
        /// Gets or sets the name of the activity.
        /// </summary>
        public string ActivityName
        {
            // Transitions elsewhere name activities as their Destination.
            get;
            set;
        }

        /// <summary>
        /// Gets or sets whether a user is assigned to the activity.
        /// </summary>
        public bool AssignUser
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the transitions leaving the activity.
        /// </summary>
        public List<ContentWorkflowTransition> Transitions
        {
            // Not created here, so it stays null until a caller assigns it; an empty list means no
            // transition leaves the activity.
            get;
            set;
        }
    }
}
