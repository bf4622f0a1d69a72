namespace Jallavik.Cms.Security
{
    using System.Security.Cryptography;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.User;

    /// <summary>
    /// This contract carries no ServiceContract attribute, so it is an in-process interface only
    /// and is not exposed as a service.
    /// </summary>
    public interface ICmsSecurity : ICmsObject
    {
        /// <summary>
        /// Indicates whether a user is allowed to message a group.
        /// </summary>
        /// <param name="CommunityGroupId">The identifier of the group.</param>
        /// <param name="UserId">The identifier of the user.</param>
        bool CanSendMessageToGroup(long CommunityGroupId, long UserId);
    }
}
