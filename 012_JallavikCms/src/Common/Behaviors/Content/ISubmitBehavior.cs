namespace Jallavik.Cms.Common.Behaviors.Content
{
    using System.Data;

    /// <summary>
    /// Interface for providing Submit-for-publish capability to Content (Jallavik.Cms.ContentData) and its counterparts.
    /// </summary>
    public interface ISubmitBehavior
    {
        /// <summary>
        /// Submit a content item for publish
        /// </summary>
        /// <param name="id">Id of the content</param>
        /// <param name="folderId">Folder Id content is going into</param>
        /// <param name="transaction">DB Transaction</param>
        void Submit(long id, long folderId, IDbTransaction transaction);

        /// <summary>
        /// Submit a content item for publish
        /// </summary>
        /// <param name="id">Id of the content</param>
        /// <param name="folderId">Folder Id content is going into</param>
        /// <param name="oldFolderId">Folder ID the content is leaving</param>
        /// <param name="firstLink">HREF to the preview</param>
        /// <param name="transaction">DB Transaction</param>
        void Submit(long id, long folderId, long oldFolderId, string firstLink, IDbTransaction transaction);
    }
}
