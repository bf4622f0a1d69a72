namespace Jallavik.Cms.Common.Behaviors.Content
{
    using System.Data;

    /// <summary>
    /// Interface for providing deletion capability to Content (Jallavik.Cms.ContentData) and its counterparts.
    /// </summary>
    public interface IDeleteBehavior
    {
        /// <summary>
        /// Deletes content with a given Id
        /// </summary>
        /// <param name="id"></param>
        void Delete(long id, IDbTransaction transaction);
    }
}
