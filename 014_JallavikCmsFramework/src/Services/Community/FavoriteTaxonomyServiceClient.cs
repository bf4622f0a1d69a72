/*
 * Implements IFavoriteTaxonomyManager by forwarding each call to the service instance that
 * ServiceClient sets up for "FavoriteTaxonomyService.svc". Every method wraps its one forwarded
 * call in try/finally and calls CloseService in the finally block. The close therefore runs
 * whether the remote call returns or throws. Add also writes the returned Id back onto the
 * caller's object. The explicit RequestInformation property reads and writes the base class's
 * value.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Community;

namespace Jallavik.Cms.Framework.Services.Community
{
    public class FavoriteTaxonomyServiceClient : ServiceClient<IFavoriteTaxonomyManager>, IFavoriteTaxonomyManager
    {


        /// <summary>
        /// The attribute marks this constructor as the one Unity uses when it builds the client, so
        /// a resolved client starts without an authentication token.
        /// </summary>
        [Microsoft.Practices.Unity.InjectionConstructor()]
        public FavoriteTaxonomyServiceClient()
            : base("FavoriteTaxonomyService.svc")
        {
        }

        public FavoriteTaxonomyServiceClient(string authenticationToken)
            : base("FavoriteTaxonomyService.svc", authenticationToken)
        {
        }

        public FavoriteTaxonomyData Add(FavoriteTaxonomyData favoriteTaxonomyData)
        {
            try
            {
                var result = this.ServiceInstance.Add(favoriteTaxonomyData);
                // The returned object is not assumed to be the instance passed in, so the new Id
                // is copied onto the caller's object. Code that keeps only its own reference still
                // sees the assigned Id.
                favoriteTaxonomyData.Id = result.Id;
                return result;
            }
            finally
            {
                this.CloseService();
            }
        }

        public FavoriteTaxonomyData Update(FavoriteTaxonomyData favoriteTaxonomyData)
        {
            try
            {
                return this.ServiceInstance.Update(favoriteTaxonomyData);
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

        public FavoriteTaxonomyData GetTree(long id, int depth, bool includeItems, PagingInfo pagingInfo)
        {
            try
            {
                return this.ServiceInstance.GetTree(id, depth, includeItems, pagingInfo);
            }
            finally
            {
                this.CloseService();
            }
        }

        public FavoriteTaxonomyData GetItem(long id)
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

        public FavoriteTaxonomyData GetUserTaxonomy(long userId)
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
