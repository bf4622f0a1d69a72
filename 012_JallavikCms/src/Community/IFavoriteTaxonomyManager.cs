/*
 * Declares the WCF contract for favorites taxonomies: add, update, delete and fetch
 * FavoriteTaxonomyData, read a tree from a node, or get a user's taxonomy by user id.
 */
#region

using System.ServiceModel;
using Microsoft.VisualBasic;
using Jallavik.Cms.Common;

#endregion

namespace Jallavik.Cms.Community
{
    #region Using Directives

    using Jallavik.Cms;

    #endregion Using Directives

    [ServiceContract]
    public interface IFavoriteTaxonomyManager :ICmsObject
    {
        [OperationContract(Action = "Add")]
        FavoriteTaxonomyData Add(
            FavoriteTaxonomyData favoriteFolderData
            );

        [OperationContract(Action = "Update")]
        FavoriteTaxonomyData Update(
            FavoriteTaxonomyData favoriteFolderData
            );

        [OperationContract(Action = "Delete")]
        void Delete(
            long id
            );

        [OperationContract(Action = "GetItem")]
        FavoriteTaxonomyData GetItem(
            long id
            );

        /// <summary>
        /// GetTree starts from the node with the given id and is limited by depth and pagingInfo;
        /// includeItems chooses whether items come along.
        /// </summary>
        [OperationContract(Action = "GetTree")]
        FavoriteTaxonomyData GetTree(
            long id,
            int depth,
            bool includeItems,
            PagingInfo pagingInfo
            );

        [OperationContract(Action = "GetUserTaxonomy")]
        FavoriteTaxonomyData GetUserTaxonomy(
            long userId
            );

    }
}
