namespace Jallavik.Cms.Common.Behaviors.Content
{
    using System.Data;

    /// <summary>
    /// Interface for providing copy capability to Content (Jallavik.Cms.ContentData) and its counterparts.
    /// </summary>
    public interface ICopyBehavior
    {
        /// <summary>
        /// Copies content with a given Id into a Folder
        /// </summary>
        /// <param name="id">Content ID</param>
        /// <param name="targetFolderID">Folder ID targeted to receive the copy</param>
        long Copy(long id, int languageId, long targetFolderID, bool setPublished, bool communityOverride, IDbTransaction transaction);
    }
}
