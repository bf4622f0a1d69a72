namespace Jallavik.Cms.Common.Behaviors.Content
{
    /// <summary>
    /// Interface for providing decline capability to Content (Jallavik.Cms.ContentData) and its counterparts.
    /// </summary>
    public interface IDeclineBehavior
    {
        /// <summary>
        /// Declines content with a given Id
        /// </summary>
        /// <param name="Id">Content to decline</param>
        void Decline(long Id, string reason);
    }
}
