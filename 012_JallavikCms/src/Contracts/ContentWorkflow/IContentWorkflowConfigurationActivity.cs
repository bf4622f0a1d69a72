namespace Jallavik.Cms.Contracts.ContentWorkflow
{
    using System.Collections.Generic;

    /// <summary>
    /// Represents a content workflow activity configuration object
    /// </summary>
    internal interface IContentWorkflowConfigurationActivity
    {
        /// <summary>
        /// Represents the name of the activity
        /// </summary>
        string ActivityName
        {
            get;
            set;
        }

        /// <summary>
        /// Represents the transitions defined for an activity
        /// </summary>
        List<ContentWorkflowTransition> Transitions
        {
            // The setter lets callers replace the whole transition list. Nothing in this contract
            // rules out a null list or duplicate transitions.
            get;
            set;
        }
    }
}
