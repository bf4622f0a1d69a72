namespace Jallavik.Cms.Common.Behaviors.Content
{
    using System.Data;

    /// <summary>
    /// Interface for providing move capability to Content (Jallavik.Cms.ContentData) and its counterparts.
    /// </summary>
    public interface IMoveBehavior
    {
        /// <summary>
        /// Moves a piece of content to a given folder
        /// </summary>
        /// <param name="id"></param>
        /// <param name="folderId"></param>
        void Move(long id, long folderId, IDbTransaction transaction);

        /// <summary>
        /// Overload that also takes the community override and original-folder flags; the shorter
        /// overload has no way to pass them.
        /// </summary>
        void Move(long id, long folderId, IDbTransaction transaction, bool bCommunityOverride, bool bSetOriginalFolder);
    }
}
