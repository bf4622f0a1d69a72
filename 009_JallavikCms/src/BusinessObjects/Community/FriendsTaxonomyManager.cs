/*
 * Manages a user's friend-grouping taxonomy nodes. Add, update, move and delete proceed only when
 * the caller is an admin or owns the node. Reads return null unless the caller may view the
 * owner's profile. Reads go through GetFriendFolderData, which loads a TaxonomyData through
 * EkContent and copies it recursively into FriendTaxonomyData, optionally attaching each node's
 * friends from the friends manager. Writes use a lazily created data-access object that needs
 * RequestInformation to be set. After an update or delete, each strategy in the "FriendsTaxonomy"
 * strategy list is notified.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Community;
using Jallavik.Cms.Content;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.User;
using System.Collections.Generic;
using System.Linq;
using EK = Jallavik.Cms;
using Jallavik.Cms.Extensibility;

namespace Jallavik.Cms.BusinessObjects.Community
{
    using System.Collections.Generic;
    using Jallavik.Cms.Instrumentation;
    using Common;

    public class FriendsTaxonomyManager : CmsBusinessObject, IFriendsTaxonomyManager
    {
        #region Members

        /// <summary>
        /// Stays null until the friendsFolderDal property first needs it, so constructing the
        /// manager touches no data access.
        /// </summary>
        private FriendsTaxonomyDal _friendsFolderDal = null;
        private IFriendsManager _friendManager = null; 

        #endregion

        #region Constructor

        public FriendsTaxonomyManager() : base()
        {
        }

        public FriendsTaxonomyManager(EkRequestInformation requestInformation) : base (requestInformation)
        {
        }

        #endregion

        #region Private Properties

        /// <summary>
        /// Creates the data-access object on first access and reuses it for the life of this
        /// manager. If RequestInformation is still null at that point it throws
        /// InvalidObjectException, so request information must be in place before any read, write
        /// or permission check.
        /// </summary>
        private FriendsTaxonomyDal friendsFolderDal
        {
            get
            {
                if(_friendsFolderDal == null)
                {
                    if(this.RequestInformation == null)
                        throw new InvalidObjectException("RequestInformation property must be set before using class.");

                    _friendsFolderDal = new FriendsTaxonomyDal(RequestInformation);
                }

                return _friendsFolderDal;
            }
        }

        /// <summary>
        /// Obtained from ObjectFactory on first use and cached; only LoadFriendTaxonomy uses it, to
        /// fetch the friends filed under each node.
        /// </summary>
        IFriendsManager FriendManager
        {
            get
            {
                if (_friendManager == null)
                    _friendManager = ObjectFactory.GetFriendsManager();

                return _friendManager;
            }
        }
    #endregion

        #region IFriendsTaxonomyManager Members

        /// <summary>
        /// Permission is checked against the parent, not the new node, so the caller must own the
        /// target parent or be an admin. The same instance is returned with its Id filled from the
        /// data-access layer.
        /// </summary>
        public FriendTaxonomyData Add(FriendTaxonomyData friendFolderData)
        {
            Log.WriteStartMethod();
            try
            {
                // Zero is rejected because a new node has to hang under an existing friends
                // taxonomy, normally the user's root.
                if (friendFolderData.ParentId == 0)
                    throw new CmsException("A valid ParentId is required.  This ID should be the root Friends Taxonomy for the corresponding User. Use FriendTaxonomyManager.GetUserFolder to getthis value.");

                if (!(ValidateTaxonomyForCurrentUser(friendFolderData.ParentId)))
                    throw new CmsException(GetMessage("com: user does not have permission"));

                friendFolderData.Id = friendsFolderDal.Add(friendFolderData);
                return friendFolderData;
            }
            finally
            {
                Log.WriteEndMethod();
            }

        }

        public FriendTaxonomyData Update(FriendTaxonomyData data)
        {
            Log.WriteStartMethod();
            try
            {
                // Ownership is checked on the node as currently stored, identified by data.Id.
                if (!(this.ValidateTaxonomyForCurrentUser(data.Id)))
                    throw new CmsException(GetMessage("com: user does not have permission"));

                // The stored parent is compared with the requested one; a difference means the
                // call is a move, not just a rename or description change.
                if (this.GetItem(data.Id).ParentId != data.ParentId) //if the parent of the friends taxonomy is being changed, we need to clone it first
                {
                    if (!IsParentValidRelative(data.ParentId, data.Id)) // check to see if parent given is a child of the user's root folder
                        throw new CmsException("friend was not moved");
                    EkContent taxManager = new EkContent(RequestInformation);
                    // The node is cloned under the new parent, and data.Id is replaced by the
                    // clone's id. The following data-access update and the strategy notification
                    // therefore act on the clone, and the caller sees the new id in the returned
                    // object.
                    data.Id = taxManager.CloneTaxonomy(data.Id, data.ParentId, 0, -1, true, true);
                }
                friendsFolderDal.Update(data);
                OnAfterUpdateFriendTaxonomy(data);
                return data;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Strategies are notified only after the data-access delete returns, so an exception from
        /// the delete skips notification.
        /// </summary>
        public void Delete(long id)
        {
            Log.WriteStartMethod();
            try
            {
                if(!(ValidateTaxonomyForCurrentUser(id)))
                    throw new CmsException(GetMessage("com: user does not have permission"));

                friendsFolderDal.Delete(id);
                OnAfterDeleteFriendTaxonomy(id);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Returns null rather than throwing when the caller may not view the owner's profile.
        /// </summary>
        public FriendTaxonomyData GetItem(long id)
        {
            Log.WriteStartMethod();
            DirectoryContentRequest contentReq = new DirectoryContentRequest();

            if (this.CanViewTaxonomy(id) == false)
                return null;

            try
            {
                contentReq.DirectoryId = id;
                contentReq.BookMark = EkEnumeration.CommunityType.Friend;
                contentReq.UserId = RequestInformation.UserId;
                contentReq.GetItems = true;
                contentReq.Depth = 1;
                contentReq.CurrentPage = 1;
                // Depth, page and page size only shape the LoadTaxonomy request. The friend items
                // are fetched separately in LoadFriendTaxonomy by taxonomy id, so this paging does
                // not limit them.
                contentReq.PageSize = 1;
                // The language is set only for a positive content language; otherwise the request
                // keeps its default.
                if (this.RequestInformation.ContentLanguage > 0) { contentReq.DirectoryLanguage = this.RequestInformation.ContentLanguage; }
            
                return GetFriendFolderData(contentReq);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Depth and includeItems are passed straight into the load request, so includeItems false
        /// returns the node structure with no friend lists.
        /// </summary>
        public FriendTaxonomyData GetTree(long id, int depth, bool includeItems, PagingInfo pagingInfo)
        {
            Log.WriteStartMethod();
            DirectoryContentRequest contentReq = new DirectoryContentRequest();

            if (this.CanViewTaxonomy(id) == false)
                return null;

            try
            {
                contentReq.DirectoryId = id;
                contentReq.BookMark = EkEnumeration.CommunityType.Friend;
                contentReq.UserId = RequestInformation.UserId;
                contentReq.GetItems = includeItems;
                contentReq.Depth = depth;
                if (this.RequestInformation.ContentLanguage > 0) { contentReq.DirectoryLanguage = this.RequestInformation.ContentLanguage; }
            
                return GetFriendFolderData(contentReq);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Visibility is checked against the given user's profile directly, since no node id is
        /// known yet.
        /// </summary>
        public FriendTaxonomyData GetUserTaxonomy(long userId)
        {
            Log.WriteStartMethod();
            DirectoryContentRequest contentReq = new DirectoryContentRequest();

            if (this.CanViewUsersTaxonomy(userId) == false)
                return null;

            try
            {
                // DirectoryId 0 combined with a user id asks for that user's root friends
                // taxonomy; IsParentValidRelative uses the same request to find the root.
                contentReq.DirectoryId = 0;
                contentReq.BookMark = EkEnumeration.CommunityType.Friend;
                contentReq.UserId = userId;
                contentReq.GetItems = true;
                contentReq.CurrentPage = 1;
                if (this.RequestInformation.ContentLanguage > 0) { contentReq.DirectoryLanguage = this.RequestInformation.ContentLanguage; }
            
                return GetFriendFolderData(contentReq);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }
        #endregion

        #region Private Methods

        /// <summary>
        /// Returns null when LoadTaxonomy finds nothing. The request is passed by ref, so GetItems
        /// is read from it after the load.
        /// </summary>
        private FriendTaxonomyData GetFriendFolderData(DirectoryContentRequest req)
        {
            FriendTaxonomyData friedTaxData = null;
            TaxonomyData taxData = null;

            taxData = new EkContent(RequestInformation).LoadTaxonomy(ref req);

            if (taxData != null)
            {
                friedTaxData = new FriendTaxonomyData
                {
                    Id = taxData.Id,
                    Description = taxData.Description,
                    Name = taxData.Name,
                    ParentId = taxData.ParentId,

                };

                LoadFriendTaxonomy(friedTaxData, taxData, req.GetItems);
            }

            return friedTaxData;
        }

        /// <summary>
        /// Walks the loaded tree depth first, mirroring each child into ChildTaxonomies before
        /// recursing. When includeItems is set, it issues one GetList query per node filtered by
        /// that node's id, so the number of queries grows with the size of the tree.
        /// </summary>
        private void LoadFriendTaxonomy(FriendTaxonomyData friendtaxData, TaxonomyData taxData, bool includeItems )
        {
            if (taxData.Taxonomy != null)
            {
                foreach (TaxonomyData childTax in taxData.Taxonomy)
                {
                    FriendTaxonomyData childTaxData = new FriendTaxonomyData()
                    {
                        Id = childTax.Id,
                        Description = childTax.Description,
                        Name = childTax.Name,
                        ParentId = childTax.ParentId
                    };
                    friendtaxData.ChildTaxonomies.Add(childTaxData);

                    LoadFriendTaxonomy(childTaxData, childTax, includeItems);
                }
            }
            if (includeItems)
            {
                FriendsCriteria criteria = new FriendsCriteria();
                criteria.AddFilter(FriendsProperty.TaxonomyId, CriteriaFilterOperator.EqualTo, friendtaxData.Id);
                friendtaxData.Items = this.FriendManager.GetList(criteria);
            }
        }

        /// <summary>
        /// Loaded from ObjectFactory once per manager instance and reused for every later
        /// notification.
        /// </summary>
        protected List<FriendsTaxonomyStrategy> FriendsTaxonomyStrategyList
        {
            get
            {
                if (_friendsTaxonomyStrategyList == null)
                {
                    _friendsTaxonomyStrategyList = ObjectFactory.GetStrategyList<FriendsTaxonomyStrategy>("FriendsTaxonomy");
                }
                return _friendsTaxonomyStrategyList;
            }
        }
        private List<FriendsTaxonomyStrategy> _friendsTaxonomyStrategyList = null;

        /// <summary>
        /// Each strategy gets its own CmsEventArgs built from the deleted id and the current
        /// request.
        /// </summary>
        protected void OnAfterDeleteFriendTaxonomy(long id)
        {
            foreach (FriendsTaxonomyStrategy strategy in FriendsTaxonomyStrategyList)
            {
                CmsEventArgs args = new CmsEventArgs(id, this.RequestInformation);
                strategy.OnAfterDeleteFriendTaxonomy(id, args);
            }
        }

        protected void OnAfterUpdateFriendTaxonomy(FriendTaxonomyData friendTaxonomyData)
        {
            foreach (FriendsTaxonomyStrategy strategy in FriendsTaxonomyStrategyList)
            {
                CmsEventArgs args = new CmsEventArgs(friendTaxonomyData.Id, this.RequestInformation);
                strategy.OnAfterUpdateFriendTaxonomy(friendTaxonomyData, args);
            }
        }

        /// <summary>
        /// The root is loaded for the owner of the node being moved, not for the caller. Both the
        /// proposed parent and the node must have that root in their ancestor chains, which rules
        /// out moving into another user's tree. The parent's chain must also not contain the node.
        /// Example: with root R holding A holding B, moving A under B fails, because B's chain
        /// includes A.
        /// </summary>
        private bool IsParentValidRelative(long parentTaxonomyId, long taxonomyId) // used to tell if a taxonomy has an invalid parent (guaranteeing that the operation fails)
        {
            EkContent ademgr = new EkContent(RequestInformation);
            long ownerId = friendsFolderDal.GetUserTaxonomyOwner(taxonomyId);
            DirectoryContentRequest contentReq = new DirectoryContentRequest();
            contentReq.DirectoryId = 0;
            contentReq.BookMark = Jallavik.Cms.Common.EkEnumeration.CommunityType.Friend;
            contentReq.UserId = ownerId;
            contentReq.GetItems = false;
            contentReq.CurrentPage = 1;
            if (this.RequestInformation.ContentLanguage > 0) { contentReq.DirectoryLanguage = this.RequestInformation.ContentLanguage; }
            TaxonomyData friendRootTaxonomy =  ademgr.LoadTaxonomy(ref contentReq);
            if (friendRootTaxonomy == null)
                return false;
            TaxonomyBaseData[] parentTaxonomies = ademgr.GetTaxonomyRecursiveToParent(parentTaxonomyId, 0, 1);
            TaxonomyBaseData[] taxonomies = ademgr.GetTaxonomyRecursiveToParent(taxonomyId, 0, 1);
            if (!(parentTaxonomies.Any(x => x.Id == friendRootTaxonomy.Id)))
                return false;
            if (!(taxonomies.Any(x => x.Id == friendRootTaxonomy.Id)))
                return false;
            if (parentTaxonomies.Any(x => x.Id == taxonomyId)) // is the parent for the taxonomy a child of the taxonomy being moved
                return false;
            return true; // if we get through all the checks, the parent must be valid for the move
        }

        /// <summary>
        /// An admin passes without the ownership lookup; everyone else must be the recorded owner.
        /// </summary>
        private bool ValidateTaxonomyForCurrentUser(long taxonomyId)
        {
            bool isValid = false;

            //Check if the user is the taxonomy owner
            if (this.IsAdmin() || (this.IsUserTaxonomyOwner(this.RequestInformation.UserId, taxonomyId)))
                isValid = true;

            return isValid;
        }

        private bool IsUserTaxonomyOwner(long userId, long taxonomyId)
        {
            long taxOwner = friendsFolderDal.GetUserTaxonomyOwner(taxonomyId);

            return (userId == taxOwner);
        }

        /// <summary>
        /// Whether a node may be viewed reduces to whether its owner's profile may be viewed by the
        /// current user.
        /// </summary>
        private bool CanViewTaxonomy(long taxonomyId)
        {
            long taxOwnerId = friendsFolderDal.GetUserTaxonomyOwner(taxonomyId);

            return CanViewUsersTaxonomy(taxOwnerId);
        }

        private bool CanViewUsersTaxonomy(long userId)
        {
            // The owner is passed first and the viewer, the current user, second.
            return friendsFolderDal.CanViewUserProfile(userId, this.RequestInformation.UserId);
        }

        #endregion

    }
}
