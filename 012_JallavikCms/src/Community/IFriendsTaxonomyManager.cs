/*
 * Declares the WCF contract for friend taxonomies: add, update, delete and fetch
 * FriendTaxonomyData, read a tree with GetTree, or get a user's taxonomy by user id.
 */
#region

using System.ServiceModel;
using Microsoft.VisualBasic;
using Jallavik.Cms.Common;

#endregion

namespace Jallavik.Cms.Community
{
  #region Using Directives

  using Cms;

  #endregion Using Directives

    [ServiceContract]
    public interface IFriendsTaxonomyManager : ICmsObject
    {
        [OperationContract(Action = "Add")]
        FriendTaxonomyData Add(
            FriendTaxonomyData friendFolderData
            );

        [OperationContract(Action = "Update")]
        FriendTaxonomyData Update(
            FriendTaxonomyData friendFolderData
            );

        [OperationContract(Action = "Delete")]
        void Delete(
            long Id
            );
        
        [OperationContract(Action = "GetItem")]
        FriendTaxonomyData GetItem(
            long id
            );

        /// <summary>
        /// GetTree takes the same arguments as the favorites taxonomy contract: node id, depth,
        /// whether to include items, and paging info.
        /// </summary>
        [OperationContract(Action = "GetTree")]
        FriendTaxonomyData GetTree(
            long id, 
            int depth,
            bool includeItems,
            PagingInfo pagingInfo
            );

        [OperationContract(Action = "GetUserTaxonomy")]
        FriendTaxonomyData GetUserTaxonomy(
            long userId
            );
    }
}
