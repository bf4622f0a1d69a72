/*
 * Declares the WCF contract for favorite items: create and update a FavoriteItemData, delete or
 * fetch one, and list those matching a FavoriteItemCriteria.
 */
#region

using System.Collections.Generic;
using System.ServiceModel;
using Microsoft.VisualBasic;
using Jallavik.Cms.Common;

#endregion

namespace Jallavik.Cms.Community
{
    #region Using Directives

    using Jallavik.Cms;

    #endregion Using Directives

    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(FavoriteItemData))]
    [ServiceKnownType(typeof(FavoriteItemCriteria))]
    [ServiceKnownType(typeof(FavoriteItemProperty))]
    [ServiceKnownType(typeof(FavoriteType))]
    [ServiceKnownType(typeof(Collection))]
    public interface IFavoriteManager : ICmsObject
    {
        [OperationContract(Action = "Add")]
        FavoriteItemData Add(
            FavoriteItemData favoriteItemData
            );

        [OperationContract(Action = "Update")]
        FavoriteItemData Update(
            FavoriteItemData favoriteItemData
            );

        /// <summary>
        /// Delete and GetItem need the FavoriteType as well as the id, so an id alone does not pick
        /// out a favorite.
        /// </summary>
        [OperationContract(Action = "Delete")]
        void Delete(
            long id,
            FavoriteType type
            );

        [OperationContract(Action = "GetItem")]
        FavoriteItemData GetItem(
            long id,
            FavoriteType type
            );

        [OperationContract(Action = "GetList")]
        List<FavoriteItemData> GetList(
            FavoriteItemCriteria criteria
            );

        /// <summary>
        /// Published as GetListInternal to keep operation names unique. Because criteria is ref,
        /// the service's changes to it travel back to the caller.
        /// </summary>
        [OperationContract(Action = "GetListInternal", Name = "GetListInternal")]
        List<FavoriteItemData> GetListRef(
            ref FavoriteItemCriteria criteria
            );
    }
}
