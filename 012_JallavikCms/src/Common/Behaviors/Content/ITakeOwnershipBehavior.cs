namespace Jallavik.Cms.Common.Behaviors.Content
{
    using System.Data;

    /// <summary>
    /// Interface for providing folder ownership capabilities to Content (Jallavik.Cms.ContentData) and its counterparts.
    /// </summary>
    public interface ITakeOwnershipBehavior
    {
        /// <summary>
        /// Sets the ownership of the content to the folder owner.
        /// </summary>
        /// <param name="id">Id of the content</param>
        /// <param name="userId">User id of the content's folder owner</param>
        /// <param name="transaction">Transaction of this request.</param>
        void TakeOwnershipForAdmin(long id, long userId, IDbTransaction transaction);
    }
}
