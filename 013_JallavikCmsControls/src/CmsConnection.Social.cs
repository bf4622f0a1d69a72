/*
 * Passes the social controls' calls to the community APIs, ContentAPI and the activity and
 * micro-message managers. The manager and community API objects are created new on each call, so
 * nothing is kept between calls. Friends and favorites actions arrive as a checked-box item list
 * that ParseFolderItems turns into (kind, id) pairs; each action then keeps the kinds it handles
 * and ignores the rest. Personal folders are taxonomy entries read, created and deleted in the
 * ApplicationAPI's current content language. Friend status and favorite id lookups act for
 * api.UserId, which CmsLogin sets.
 */
namespace Jallavik.Cms.Controls
{
    using System;
    using System.Collections.Generic;
    using System.Collections.Specialized;
    using System.Drawing;
    using System.Web.UI;
    using Jallavik.Cms.Activity;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Community;
    using Jallavik.Cms.Framework.Activity;
    using Jallavik.Cms.Framework.SocialNetworking;

    /// <summary>
    /// The members the social controls call (activity stream, micro-messaging, friends, favorites,
    /// tag cloud, social bar, flagging, rating and messaging). Each hands on to 004's community
    /// APIs and ContentAPI or to 014's activity and micro-message managers, which hold the logic.
    /// A personal folder item list is the comma-separated ids of the checked boxes, each the
    /// control's client id, then "_f" and a folder id, "_i" and an item id, or "_l" and a link id,
    /// an item or link id followed by "_1".
    /// </summary>
    public partial class CmsConnection
    {
        #region Activity stream

        /// <summary>
        /// Activity reads and comment changes each build a new ActivityManager or
        /// ActivityCommentManager for the single call.
        /// </summary>
        public List<ActivityData> GetListForUser(long userId, PagingInfo paging)
        {
            return new ActivityManager().GetListForUser(userId, paging);
        }

        public ActivityData GetActivity(long id)
        {
            return new ActivityManager().GetItem(id);
        }

        public List<ActivityData> GetList(ActivityCriteria criteria, EkEnumeration.ActivityFeedType feedType, long objectId)
        {
            return new ActivityManager().GetList(criteria, feedType, objectId);
        }

        public List<ActivityCommentData> GetActivityCommentList(ActivityCommentCriteria criteria)
        {
            return new ActivityCommentManager().GetList(criteria);
        }

        public void AddComment(ActivityCommentData comment)
        {
            new ActivityCommentManager().Add(comment);
        }

        public void DeleteActivityComment(long id)
        {
            new ActivityCommentManager().Delete(id);
        }

        #endregion

        #region Micro-messages

        /// <summary>
        /// Each micro-message call builds a new MicroMessage manager; posting, listing, searching,
        /// spam checks and replies all happen inside it.
        /// </summary>
        public void AddMicroMessage(MicroMessageData message)
        {
            new MicroMessage().Add(message);
        }

        public List<MicroMessageData> GetUserList(PagingInfo paging, long userId)
        {
            return new MicroMessage().GetUserMessageList(paging, userId);
        }

        public List<MicroMessageData> GetColleagueList(PagingInfo paging, long userId)
        {
            return new MicroMessage().GetColleagueMessageList(paging, userId);
        }

        public List<MicroMessageData> GetTimeLineList(PagingInfo paging, long userId)
        {
            return new MicroMessage().GetTimeLineMessageList(paging, userId);
        }

        public MicroMessageData GetMicroMessage(long id)
        {
            return new MicroMessage().GetItem(id);
        }

        public List<MicroMessageData> GetSearchList(PagingInfo paging, string searchText)
        {
            return new MicroMessage().GetSearchList(paging, searchText);
        }

        public bool IsFullTextSearchInstalled()
        {
            return new MicroMessage().IsFullTextSearchInstalled();
        }

        /// <summary>
        /// The manager makes the decision; the control type, time span and candidate message are
        /// passed straight through, so this can be checked before AddMicroMessage.
        /// </summary>
        public bool IsMicroMessageSpam(EkEnumeration.MicroMessageSpamControlType spamControlType, int spamTimeSpan, MicroMessageData message)
        {
            return new MicroMessage().IsSpam(spamControlType, spamTimeSpan, message);
        }

        public void DeleteMicroMessage(long id)
        {
            new MicroMessage().Delete(id);
        }

        public List<MicroMessageData> GetMicroMessageReplyList(long parentMessageId)
        {
            return new MicroMessage().GetReplyList(parentMessageId);
        }

        /// <summary>
        /// Replies are keyed by the parent message id, the same id GetMicroMessageReplyList reads
        /// them back by.
        /// </summary>
        public void AddMicroMessageReply(long parentMessageId, string messageText)
        {
            new MicroMessage().AddReply(parentMessageId, messageText);
        }

        #endregion

        #region Flagging, rating and messaging markup

        /// <summary>
        /// customParams is ref, so the flagging API can fill or replace the attribute list the
        /// caller passed.
        /// </summary>
        public string GetContentFlaggingString(long contentId, string uniqueId, string showMode, string urlPath, NameValueCollection urlParams, ref CustomAttributeList customParams)
        {
            return new FlaggingAPI().GetContentFlaggingString(contentId, uniqueId, showMode, urlPath, urlParams, ref customParams);
        }

        public string GetMessagingString(string uniqueId, string showMode, string urlPath, NameValueCollection urlParams, ref CustomAttributeList customParams)
        {
            return contentapi.GetMessagingString(uniqueId, showMode, urlPath, urlParams, ref customParams);
        }

        /// <summary>
        /// The arguments are reordered for ecmContentRating, where page comes before key.
        /// </summary>
        public string BuildContentRatingInput(long contentId, string key, Page page, ContentRatingLabels labels, ContentAPI.RatingGraphDisplayType initialGraph, ContentAPI.RatingGraphDisplayType completeGraph, int padding, Color backColor, Color barColor, Color textColor)
        {
            return contentapi.ecmContentRating(contentId, page, key, labels, initialGraph, completeGraph, padding, backColor, barColor, textColor);
        }

        #endregion

        #region Friends

        /// <summary>IsAllowed for the permission and object kinds of 042's enumeration (the colleague permissions).</summary>
        public bool IsAllowed(long id, int language, EkEnumeration.PermissionedAction action, EkEnumeration.PermissionedType type)
        {
            // Returns false without asking the content API when RunTime is false. The permission
            // type is sent as its lower-cased enum name, and the action as its name unchanged.
            return RunTime && contentapi.EkContentRef.IsAllowed(id, language, type.ToString().ToLowerInvariant(), action.ToString());
        }

        public DirectoryUserData[] GetFriendsForUser(long userId, int pageIndex, int pageSize, ref int totalPages, ref int totalUsers, ref int totalPending)
        {
            // Paging totals come back through the ref arguments, and totalPending is filled along
            // with the friend count.
            return new FriendsAPI().GetFriendsForUser(userId, pageIndex, pageSize, ref totalPages, ref totalUsers, ref totalPending);
        }

        public DirectoryAdvancedUserData GetFriendsDirectoryForUser(long userId, long directoryId, int pageIndex, int pageSize, ref int totalPages, ref int totalUsers, ref int totalPending)
        {
            return new FriendsAPI().GetFriendsDirectoryForUser(userId, directoryId, pageIndex, pageSize, ref totalPages, ref totalUsers, ref totalPending);
        }

        public DirectoryUserData[] GetSelectedFriendsForUser(long userId)
        {
            return new FriendsAPI().GetSelectedFriendsForUser(userId);
        }

        public DirectoryUserData[] GetPendingFriendsForUser(long userId, int pageIndex, int pageSize, ref int totalPages, ref int totalUsers)
        {
            return new FriendsAPI().GetPendingFriendsForUser(userId, pageIndex, pageSize, ref totalPages, ref totalUsers);
        }

        /// <summary>Accepts the friend requests that the checked users sent to userId.</summary>
        public void ApproveFriends(long userId, string clientId, string itemList)
        {
            // Only 'i' entries are accepted; folder and link entries are skipped. The checked id
            // is passed first and userId second, matching requests the checked users sent to
            // userId.
            FriendsAPI friends = new FriendsAPI();
            foreach (KeyValuePair<char, long> item in ParseFolderItems(clientId, itemList))
            {
                if (item.Key == 'i')
                {
                    friends.AcceptPendingFriendForUser(item.Value, userId);
                }
            }
        }

        /// <summary>Moves the checked friends ("friends") or favorite content ("favs") into directory directoryId.</summary>
        public void MoveItems(long userId, string clientId, string itemList, long directoryId, string kind)
        {
            // Each entry is routed by kind. An 'i' entry goes to the friends API when kind is
            // exactly "friends", and to the favorites API for any other kind. An 'f' entry
            // re-parents the personal folder under directoryId whatever kind is. 'l' entries are
            // not moved here; MoveFavoritelink moves them.
            foreach (KeyValuePair<char, long> item in ParseFolderItems(clientId, itemList))
            {
                if (item.Key == 'i' && kind == "friends")
                {
                    new FriendsAPI().MoveFriendForUser(item.Value, userId, directoryId);
                }
                else if (item.Key == 'i')
                {
                    new FavoritesAPI().MoveContentFavoriteForUser(item.Value, userId, directoryId);
                }
                else if (item.Key == 'f')
                {
                    // A folder that cannot be read (null) is skipped without error.
                    TaxonomyData folder = ReadPersonalFolder(item.Value);
                    if (folder != null)
                    {
                        folder.TaxonomyParentId = directoryId;
                        contentapi.UpdateTaxonomy(folder);
                    }
                }
            }
        }

        /// <summary>
        /// True, with the name in duplicateName, when a checked folder has the name of a folder that
        /// directory directoryId already holds; moving it there would make two of one name.
        /// </summary>
        public bool BookmarkFolderExists(long userId, long folderId, string clientId, string itemList, long directoryId, ref string duplicateName)
        {
            // The target is read one level deep, and its Taxonomy children are the names compared.
            // A missing target, or one with no child list, means no clash.
            TaxonomyData target = ReadPersonalFolder(directoryId);
            if (target == null || target.Taxonomy == null)
            {
                return false;
            }
            foreach (KeyValuePair<char, long> item in ParseFolderItems(clientId, itemList))
            {
                // Only 'f' entries are checked; items, links and folders that cannot be read are
                // skipped.
                TaxonomyData moved = item.Key == 'f' ? ReadPersonalFolder(item.Value) : null;
                if (moved == null)
                {
                    continue;
                }
                foreach (TaxonomyData existing in target.Taxonomy)
                {
                    // Names match ignoring case (ordinal), and a child with the moved folder's own
                    // id is no clash, so a folder already in the target does not report itself.
                    // Example: the target holds 'Work' (id 5). Moving folder 9 named 'work'
                    // returns true with duplicateName 'work'; moving folder 5 finds no clash.
                    if (existing.TaxonomyId != moved.TaxonomyId && string.Equals(existing.TaxonomyName, moved.TaxonomyName, StringComparison.OrdinalIgnoreCase))
                    {
                        duplicateName = moved.TaxonomyName;
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>Adds a personal folder (a directory under parentId) in the current language.</summary>
        public void AddPersonalFolder(long parentId, string name, string description)
        {
            // The new folder takes the current content language, the same one ReadPersonalFolder
            // reads with.
            TaxonomyData folder = new TaxonomyData();
            folder.TaxonomyParentId = parentId;
            folder.TaxonomyName = name;
            folder.TaxonomyDescription = description;
            folder.TaxonomyLanguage = api.ContentLanguage;
            contentapi.CreateTaxonomy(folder);
        }

        public void EditPersonalFolder(long folderId, string name, string description)
        {
            // The folder is read first so that the update sends back its other fields as stored; a
            // folder that cannot be read is left alone.
            TaxonomyData folder = ReadPersonalFolder(folderId);
            if (folder != null)
            {
                folder.TaxonomyName = name;
                folder.TaxonomyDescription = description;
                contentapi.UpdateTaxonomy(folder);
            }
        }

        /// <summary>
        /// Depth 1 brings the folder with its immediate children in its Taxonomy list, which
        /// BookmarkFolderExists relies on. Callers treat a null result as a missing folder.
        /// </summary>
        private TaxonomyData ReadPersonalFolder(long folderId)
        {
            TaxonomyRequest request = new TaxonomyRequest();
            request.TaxonomyId = folderId;
            request.TaxonomyLanguage = api.ContentLanguage;
            request.Depth = 1;
            return contentapi.ReadTaxonomy(ref request);
        }

        /// <summary>
        /// RemovePersonalFolderItems for the friends and favorites lists (their item lists name
        /// checked boxes): "friends" drops the checked friends and folders, "favorites" the checked
        /// content, links and folders, "pending" declines the checked requests, "sent" withdraws the
        /// checked invitations and "updatefriends" makes the checked friends the selected ones.
        /// False for any other action.
        /// </summary>
        private bool RemoveFriendsAndFavoritesItems(long userId, string clientId, string itemList, string action)
        {
            // Any action outside the five names returns false before any API object is created or
            // the list is parsed.
            if (action != "friends" && action != "favorites" && action != "pending" && action != "sent" && action != "updatefriends")
            {
                return false;
            }
            FriendsAPI friends = new FriendsAPI();
            FavoritesAPI favorites = new FavoritesAPI();
            List<KeyValuePair<char, long>> items = ParseFolderItems(clientId, itemList);
            if (action == "updatefriends")
            {
                // updatefriends replaces the selected set with the checked 'i' ids. Each selected
                // friend that is checked is removed from chosen and kept; each one not checked is
                // deleted; whatever is left in chosen is added. Example: selected {1,2}, checked
                // {2,3} gives 1 deleted, 2 kept and 3 added. A null selected list counts as empty.
                List<long> chosen = items.FindAll(i => i.Key == 'i').ConvertAll(i => i.Value);
                foreach (DirectoryUserData selected in friends.GetSelectedFriendsForUser(userId) ?? new DirectoryUserData[0])
                {
                    if (!chosen.Remove(selected.Id))
                    {
                        friends.DeleteSelectedFriendForUser(selected.Id, userId);
                    }
                }
                chosen.ForEach(id => friends.AddSelectedFriendForUser(id, userId));
                return true;
            }
            foreach (KeyValuePair<char, long> item in items)
            {
                // For the other actions, 'f' deletes the personal folder and 'l' the favorite
                // link, whatever the action. Any other entry, 'i' or any other letter, is handled
                // by the action; "friends" falls to the last branch and removes the friendship.
                if (item.Key == 'f')
                {
                    // The delete request names the folder in the current content language.
                    TaxonomyRequest folder = new TaxonomyRequest();
                    folder.TaxonomyId = item.Value;
                    folder.TaxonomyLanguage = api.ContentLanguage;
                    contentapi.DeleteTaxonomy(folder);
                }
                else if (item.Key == 'l')
                {
                    favorites.DeleteFavoriteLink(item.Value);
                }
                else if (action == "favorites")
                {
                    favorites.DeleteContentFavoriteForUser(item.Value, userId);
                }
                else if (action == "pending")
                {
                    friends.DeletePendingFriendRequest(item.Value, userId);
                }
                else if (action == "sent")
                {
                    friends.DeleteSentFriendRequest(item.Value, userId);
                }
                else
                {
                    friends.DeleteFriendForUser(item.Value, userId);
                }
            }
            return true;
        }

        /// <summary>The kind ('f', 'i' or 'l') and id of each checked box in a personal folder item list.</summary>
        internal static List<KeyValuePair<char, long>> ParseFolderItems(string clientId, string itemList)
        {
            List<KeyValuePair<char, long>> items = new List<KeyValuePair<char, long>>();
            // A null list counts as empty, and empty pieces between commas are dropped.
            foreach (string entry in (itemList ?? string.Empty).Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
            {
                // An entry that starts with the client id plus '_' loses that prefix; any other
                // entry loses only leading underscores and is parsed as it stands.
                string rest = entry.StartsWith(clientId + "_") ? entry.Substring(clientId.Length + 1) : entry.TrimStart('_');
                // Fewer than two characters left cannot hold a kind letter and a digit, so the
                // entry is skipped.
                if (rest.Length < 2)
                {
                    continue;
                }
                // The kind is the first character and the id the digits up to the next '_'. With
                // clientId ctl1, 'ctl1_i42_1' leaves 'i42_1' and gives ('i', 42), and 'ctl1_f7'
                // gives ('f', 7). 'other_f7' stays whole; its 'ther' fails to parse, so it is
                // skipped.
                string digits = rest.Substring(1).Split('_')[0];
                long id;
                if (long.TryParse(digits, out id))
                {
                    // The kind letter is not checked here; each caller keeps only the letters it
                    // handles.
                    items.Add(new KeyValuePair<char, long>(rest[0], id));
                }
            }
            return items;
        }

        #endregion

        #region Favorites

        public TaxonomyData GetFavoritesDirectoryForUser(long userId, long directoryId, int pageIndex, int pageSize, ref int totalPages, ref int totalFavorites)
        {
            return new FavoritesAPI().GetFavoritesDirectoryForUser(userId, directoryId, pageIndex, pageSize, ref totalPages, ref totalFavorites);
        }

        public List<UriFavorite> GetUriFavoritesForUser(long userId, long directoryId, int pageIndex, int pageSize, ref int totalPages, ref int linkCount)
        {
            // A directory's links are paged like the other favorites lists; linkCount returns
            // their total.
            return new FavoritesAPI().GetAllFavoriteLink(userId, directoryId, pageIndex, pageSize, ref totalPages, ref linkCount);
        }

        public DirectoryContentData[] GetFavoritesForUser(long userId, int pageIndex, int pageSize, ref int totalPages, ref int totalFavorites)
        {
            return new FavoritesAPI().GetContentFavoritesForUser(userId, pageIndex, pageSize, ref totalPages, ref totalFavorites);
        }

        /// <summary>Moves the checked links ("_l" items) from directory sourceId to directory targetId.</summary>
        public void MoveFavoritelink(string itemList, string clientId, long sourceId, long targetId, string kind)
        {
            // Only 'l' entries move; each goes from sourceId to targetId through one shared
            // FavoritesAPI.
            FavoritesAPI favorites = new FavoritesAPI();
            foreach (KeyValuePair<char, long> item in ParseFolderItems(clientId, itemList))
            {
                if (item.Key == 'l')
                {
                    favorites.MoveFavoriteLink(item.Value, sourceId, targetId);
                }
            }
        }

        public long AddFavoriteLink(long userId, long directoryId, int languageId, string name, string link, string description)
        {
            // Returns the id the favorites API gives the new link.
            return new FavoritesAPI().AddFavoriteLink(userId, directoryId, languageId, name, link, description);
        }

        public void DeleteFavoritesItem(long contentId, long userId)
        {
            new FavoritesAPI().DeleteContentFavoriteForUser(contentId, userId);
        }

        #endregion

        #region Social bar and tag cloud

        public UserData GetUserData(long userId)
        {
            return new UserAPI().GetUserById(userId, false, false);
        }

        public EkEnumeration.FriendStatus GetFriendStatus(long userId)
        {
            // The status is between userId and the current user, api.UserId, which CmsLogin
            // updates.
            return new FriendsAPI().GetFriendStatus(userId, api.UserId);
        }

        public CommunityGroupData GetCommunityGroupData(long groupId)
        {
            return new CommunityGroupAPI().GetCommunityGroupByID(groupId);
        }

        public bool IsContentFavorite(long contentId)
        {
            return new FavoritesAPI().IsMyContentFavorite(contentId);
        }

        public ContentBase GetContentByID(long contentId)
        {
            return contentapi.EkContentRef.LoadContent(contentId, false);
        }

        public string GetContentTitle(long contentId)
        {
            return api.GetContentTitle(contentId);
        }

        /// <summary>
        /// Looked up by name and URI for the current user, api.UserId.
        /// </summary>
        public long GetFavoriteId(string name, string uri)
        {
            return new FavoritesAPI().GetFavoriteId(name, uri, api.UserId);
        }

        public TagData[] GetTagsForObject(long objectId, EkEnumeration.CMSObjectTypes objectType)
        {
            return new TagsAPI().GetTagsForObject(objectId, objectType);
        }

        /// <summary>
        /// totalTags comes back through the ref argument.
        /// </summary>
        public Jallavik.Cms.Community.TagCloud GetTagCloud(TagCloudRequestData request, ref int totalTags)
        {
            return new TagsAPI().GetTagCloud(request, ref totalTags);
        }

        #endregion
    }
}
