/*
 * Wraps IFavoriteManager calls for FavoritesService.svc. Each public method makes one call on
 * ServiceInstance and runs CloseService in a finally block. Add copies the returned Id back onto
 * the caller's object. GetList copies the record total back onto the caller's criteria, and the
 * interface's GetListRef goes through GetList.
 */
namespace Jallavik.Cms.Framework.Services.Community
{
    using System;
    using System.Collections.Generic;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Community;
    using Microsoft.Practices.Unity;

    public class FavoritesServiceClient : ServiceClient<IFavoriteManager>, IFavoriteManager
    {
        /// <summary>
        /// Unity's constructor: service path only, no token.
        /// </summary>
        [InjectionConstructor]
        public FavoritesServiceClient() : 
                base("FavoritesService.svc")
        {
        }

        public FavoritesServiceClient(String authenticationToken) : 
                base("FavoritesService.svc", authenticationToken)
        {
        }

        public FavoriteItemData Add(FavoriteItemData favoriteItemData)
        {
            try
            {
                // The service result must be non-null. Its Id is copied onto favoriteItemData so
                // that the caller's instance carries it.
                var data = this.ServiceInstance.Add(favoriteItemData);

                favoriteItemData.Id = data.Id;

                return data;
            }
            finally
            {
                this.CloseService();
            }
        }

        public FavoriteItemData Update(FavoriteItemData favoriteItemData)
        {
            try
            {
                return this.ServiceInstance.Update(favoriteItemData);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Favorites are addressed by id together with a FavoriteType, so the same id with a
        /// different type names a different favorite. GetItem below follows the same rule.
        /// </summary>
        public void Delete(Int64 id, FavoriteType type)
        {
            try
            {
                this.ServiceInstance.Delete(id, type);
            }
            finally
            {
                this.CloseService();
            }
        }

        public FavoriteItemData GetItem(Int64 id, FavoriteType type)
        {
            try
            {
                return this.ServiceInstance.GetItem(id, type);
            }
            finally
            {
                this.CloseService();
            }
        }

        public List<FavoriteItemData> GetList(FavoriteItemCriteria criteria)
        {
            try
            {
                // Keeps the caller's reference intact while GetListRef is free to reassign
                // outCriteria.
                var outCriteria = criteria;

                var results = this.ServiceInstance.GetListRef(ref outCriteria);

                // Only the total moves back. With a service total of 12,
                // criteria.PagingInfo.TotalRecords becomes 12; any other changes on outCriteria
                // are not seen by the caller.
                criteria.PagingInfo.TotalRecords = outCriteria.PagingInfo.TotalRecords;

                return results;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Drops the ref semantics: the caller's variable is not reassigned, but its
        /// PagingInfo.TotalRecords is updated through GetList.
        /// </summary>
        List<FavoriteItemData> IFavoriteManager.GetListRef(ref FavoriteItemCriteria criteria)
        {
            return this.GetList(criteria);
        }

        /// <summary>
        /// Explicit ICmsObject view of the inherited RequestInformation.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get { return RequestInformation; }
            set { RequestInformation = value; }
        }
    }
}
