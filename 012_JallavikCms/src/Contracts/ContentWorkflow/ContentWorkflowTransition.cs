namespace Jallavik.Cms.Contracts.ContentWorkflow
{
    using System;

    /// <summary>
    /// Defines a transition between content workflow activities.
    /// </summary>
    [Serializable]
    public class ContentWorkflowTransition : IContentWorkflowTransition
    {
        /// <summary>
        /// Gets or sets the name of the transition.
        /// </summary>
        public string TransitionName
        {
            // Name shown for the move from one activity to another.
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the bookmark name.
        /// </summary>
        public string BookmarkName
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the destination of the transition.
        /// </summary>
        public string Destination
        {
            // The target activity of this transition, as a plain string.
            get;
            set;
        }
    }
}
