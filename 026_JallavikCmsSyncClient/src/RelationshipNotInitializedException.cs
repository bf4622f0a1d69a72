namespace Jallavik.Cms.Sync.Client
{
    /// <summary>
    /// Represents an unintialized 'All Folders' type of relationship.
    /// </summary>
    public class RelationshipNotInitializedException : System.ApplicationException
    {
        /// <summary>
        /// Constructs a new instance of RelationshipNotInitializedException.
        /// </summary>
        /// <param name="message">The message.</param>
        public RelationshipNotInitializedException(string message)
            : base(message)
        {
        }
    }
}
