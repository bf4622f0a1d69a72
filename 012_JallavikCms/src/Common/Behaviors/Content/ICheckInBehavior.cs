namespace Jallavik.Cms.Common.Behaviors.Content
{
    using System.Data;

    /// <summary>
    /// Interface for providing check-in capability to Content (Jallavik.Cms.ContentData) and its counterparts.
    /// </summary>
    public interface ICheckInBehavior
    {
        /// <summary>
        /// Checks in the content for a given Id
        /// </summary>
        /// <param name="id"></param>
        /// <param name="assetFileName"></param>
        void CheckIn(long id, string assetFileName, IDbTransaction transaction);

        /// <summary>
        /// Overload without an asset file name, for content that has no asset to check in.
        /// </summary>
        void CheckIn(long id, IDbTransaction transaction);
    }
}
