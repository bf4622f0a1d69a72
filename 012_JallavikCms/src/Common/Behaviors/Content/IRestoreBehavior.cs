namespace Jallavik.Cms.Common.Behaviors.Content
{
    using System;

    /// <summary>
    /// Interface for providing restore capability to Content (Jallavik.Cms.ContentData) and its counterparts.
    /// </summary>
    public interface IRestoreBehavior
    {
        /// <summary>
        /// Restores content with a given Id
        /// </summary>
        /// <param name="Id">Content to restore</param>
        /// <param name="versionId">Version to restore</param>
        void Restore(long Id, long versionId);
    }
}
