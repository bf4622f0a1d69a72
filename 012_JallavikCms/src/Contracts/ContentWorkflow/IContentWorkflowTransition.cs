namespace Jallavik.Cms.Contracts.ContentWorkflow
{
    /// <summary>
    /// Represents a transition for a content workflow definition
    /// </summary>
    internal interface IContentWorkflowTransition
    {
        /// <summary>
        /// Represents the name of the transition
        /// </summary>
        string TransitionName
        {
            // Name, bookmark and destination are independent strings. Nothing here checks them for
            // null, empty or duplicate values.
            get;
            set;
        }

        /// <summary>
        /// Represents the bookmark name for the transition
        /// </summary>
        string BookmarkName
        {
            get;
            set;
        }

        /// <summary>
        /// Represents the destination (state) name for the transition
        /// </summary>
        string Destination
        {
            // The destination state is held only as text, with no link to an activity object
            // enforced.
            get;
            set;
        }
    }
}
