/*
 * Implements IFriendsTaxonomyManager over the service for "FriendsTaxonomyService.svc". Every
 * method forwards a single call and closes the service in a finally block, so the close happens on
 * success and on exception alike. Add is the only method that changes its argument: it stores the
 * Id from the service's result on the caller's FriendTaxonomyData. The explicit
 * ICmsObject.RequestInformation reads and writes the base property.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Community;

namespace Jallavik.Cms.Framework.Services.Community
{
    public class FriendsTaxonomyServiceClient : ServiceClient<IFriendsTaxonomyManager>, IFriendsTaxonomyManager
    {


        [Microsoft.Practices.Unity.InjectionConstructor()]
        public FriendsTaxonomyServiceClient()
            : base("FriendsTaxonomyService.svc")
        {
        }

        /// <summary>
        /// Passes the token to the base along with the same service name as the Unity constructor
        /// above.
        /// </summary>
        public FriendsTaxonomyServiceClient(string authenticationToken)
            : base("FriendsTaxonomyService.svc", authenticationToken)
        {
        }

        public FriendTaxonomyData Add(FriendTaxonomyData friendFolderData)
        {
            try
            {
                var result = this.ServiceInstance.Add(friendFolderData);
                // The caller's object gets the service-assigned Id. It can then be passed to
                // Update or Delete without reading the return value.
                friendFolderData.Id = result.Id;
                return result;
            }
            finally
            {
                this.CloseService();
            }
        }

        public FriendTaxonomyData Update(FriendTaxonomyData friendFolderData)
        {
            try
            {
                return this.ServiceInstance.Update(friendFolderData);
            }
            finally
            {
                this.CloseService();
            }
        }

        public void Delete(long id)
        {
            try
            {
                this.ServiceInstance.Delete(id);
            }
            finally
            {
                this.CloseService();
            }
        }

        public FriendTaxonomyData GetItem(long id)
        {
            try
            {
                return this.ServiceInstance.GetItem(id);
            }
            finally
            {
                this.CloseService();
            }
        }

        public FriendTaxonomyData GetTree(long id, int depth, bool includeItems, PagingInfo pagingInfo)
        {
            try
            {
                // The depth, includeItems and pagingInfo arguments go to the service unchanged.
                // This client neither checks their range nor copies anything back into pagingInfo.
                return this.ServiceInstance.GetTree(id, depth, includeItems, pagingInfo);
            }
            finally
            {
                this.CloseService();
            }
        }

        public FriendTaxonomyData GetUserTaxonomy(long userId)
        {
            try
            {
                return this.ServiceInstance.GetUserTaxonomy(userId);
            }
            finally
            {
                this.CloseService();
            }
        }

        EkRequestInformation ICmsObject.RequestInformation
        {
            get { return base.RequestInformation; }
            set { base.RequestInformation = value; }
        }
    }
}
