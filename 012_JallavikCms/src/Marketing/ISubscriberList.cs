using System.Collections.Generic;
using Jallavik.Cms;
using Jallavik.Cms.Common;
namespace Jallavik.Cms.Marketing
{
    /// <summary>
    /// Mailing lists and their membership. Remove takes isListDelte so that, during a whole-list
    /// delete, the stored subscriber count need not be updated for each member; UpdateListCount
    /// recalculates it instead.
    /// </summary>
    public interface ISubscriberList: ICmsObject
    {
        /// <summary>
        /// Adds new List
        /// </summary>
        /// <param name="listData">List information</param>
        /// <returns>Integer representing Id of added List</returns>
        long Add(ListData listData);

        /// <summary>
        /// Gets List Id for a List
        /// </summary>
        /// <param name="listData">List information</param>
        /// <returns>Integer representing Id of List</returns>
        long GetListIdByName(ListData listData);

        /// <summary>
        /// Gets a List
        /// </summary>
        /// <param name="id">List Id</param>
        /// <returns>List information</returns>
        ListData GetItem(long id);

        /// <summary>
        /// Gets List of List
        /// </summary>
        /// <param name="criteria">Criteria  specifying the search, filter and sorting.</param>
        /// <returns>List of List</returns>
        List<ListData> GetList(Criteria<ListProperty> criteria);

        /// <summary>
        /// Gets List of Lists for a given subscriber
        /// </summary>
        List<ListData> GetListsForSubscriber(long SubscriberId);

        /// <summary>
        /// Gets List of Subscribers for a given list.
        /// </summary>
        /// <param name="id">List id</param>
        /// <returns>List of Subscribers</returns>
        List<SubscriberData> GetSubscribers(long id);

        /// <summary>
        /// Gets List of Subscribers for a given list
        /// </summary>
        /// <returns>List of Subscribers</returns>
        List<SubscriberData> GetSubscribers(SubscriberCriteria criteria);

        /// <summary>
        /// Updates a List
        /// </summary>
        /// <param name="listData">List information</param>
        void Update(ListData listData);

        /// <summary>
        /// Updates a List Count
        /// </summary>
        /// <param name="listId">List ID</param>
        void UpdateListCount(long listId);

        /// <summary>
        /// Deletes a List
        /// </summary>
        /// <param name="id">List Id</param>
        void Delete(long id);

        /// <summary>
        /// Removes List
        /// </summary>
        /// <param name="subscriberid">Subscriber Id</param>        
        /// <param name="id">List Id</param>
        /// <param name="isListDelte">Delete involved with list deletion</param>
        /// //isListDelte is used to determine whether we need to call 
        /// update on the listcount table or not.
        void Remove(long subscriberid, long id, bool isListDelte);

        /// <summary>
        /// Adds User to List
        /// </summary>
        /// <param name="listId">List Id</param>
        /// <param name="userId">User Id</param>
        void AddSubscriberUser(long listId, long userId);

        /// <summary>
        ///  Adds Email to List
        /// </summary>
        /// <param name="listId">List Id</param>
        /// <param name="email">Email</param>
        void AddSubscriberEmail(long listId, string email);

        /// <summary>
        /// Removes User from a List
        /// </summary>
        void RemoveSubscriberUser(long listId, long userId);

        /// <summary>
        ///  Removes Email from List
        /// </summary>
        /// <param name="listId">List Id</param>
        /// <param name="email">Email</param>
        void RemoveSubscriberEmail(long listId, string email);
        /// <summary>
        /// Add subscribers to a list.
        /// </summary>
        /// <param name="listid">List id</param>
        /// <param name="subscriberid">Subscriber id</param>
        void AddSubscrtibertoList(long listid, long subscriberid);
        
    }
}
