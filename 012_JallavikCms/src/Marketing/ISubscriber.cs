namespace Jallavik.Cms.Marketing
{
    using System.Collections.Generic;
    using Jallavik.Cms;
    using Jallavik.Cms.Common;

    /// <summary>
    /// Subscriber records, which can come from direct entry, CMS users or an outside provider. The
    /// Add overloads return the subscriber id. The overload with updateData and addNewData decides
    /// whether an existing subscriber's data is overwritten or only extended.
    /// </summary>
    public interface ISubscriber : ICmsObject
    {
        /// <summary>
        /// Adds new Subscriber
        /// </summary>
        /// <param name="subscriber">Subsriber information</param>
        /// <returns>Integer representing Id of added Subscriber</returns>
        long Add(SubscriberData subscriber);
        /// <summary>
        /// Adds new Subscriber to selected list
        /// </summary>
        /// <param name="subscriber">Subscriber information</param>
        /// <param name="listId"> list Id to be </param>
        long Add(SubscriberData subscriber, long listId);
        /// <summary>
        /// Adds new Subscriber
        /// </summary>
        /// <param name="subscriber">Subsriber information</param>
        /// <param name="customFields">Custom Fields</param>
        /// <param name="listId">List Id</param>
        long Add(SubscriberData subscriber, List<SubscriberCustomFieldData> customFields, long listId);
        /// <summary>
        /// Adds new Subscriber to list
        /// </summary>
        /// <param name="subscriber">Subscriber information</param>
        /// <param name="customFields">Custom Fields</param>
        /// <param name="listIds"> list Id to be </param>
        /// <param name="updateData">Update data flag if subscriber already exists</param>
        /// <param name="addNewData">Add new data flag if subscriber already exists</param>
        long Add(SubscriberData subscriber, List<SubscriberCustomFieldData> customFields, List<long> listIds, bool updateData, bool addNewData);
        /// <summary>
        /// Imports Cms users to subscriber
        /// </summary>
        /// <param name="cmsUserId">Cms user's Id</param>
        /// <returns>Integer representing Id of added Subscriber</returns>
        long AddCmsUser(long cmsUserId);
        /// <summary>
        /// Imports Cms Users to subscriber and to the list
        /// </summary>
        /// <param name="cmsUserId">Cms user's Id</param>
        long ImportCmsUser(long cmsUserId);
        /// <summary>
        /// Adds from provider into new subscriber
        /// </summary>
        /// <param name="uniqueId">user's unique Id</param>
        /// <param name="provider">user's provider</param>
        /// <returns>Added subscriber Id</returns>
        long AddFromProvider(string uniqueId, string provider);
        /// <summary>
        /// Imports from provider into new subscriber
        /// </summary>
        /// <param name="uniqueId">user's unique Id</param>
        /// <param name="provider">user's provider</param>
        /// <returns>Added subscriber Id</returns>
        long ImportFromProvider(string uniqueId, string provider);
        /// <summary>
        /// Updates a Subscriber
        /// </summary>
        /// <param name="subscriberData">Subscriber information</param>
        void Update(SubscriberData subscriberData);
        /// <summary>
        /// Deletes a Subscriber
        /// </summary>
        /// <param name="id">Subscriber Id</param>
        void Delete(long id);
        /// <summary>
        /// Gets a Subscriber
        /// </summary>
        /// <param name="id">Subscriber Id</param>
        /// <returns>Subscriber information</returns>
        SubscriberData GetItem(long id);

        /// <summary>
        /// Gets List of Subscribers
        /// </summary>
        /// <param name="criteria">Subscriber Cirteria</param>
        /// <returns>List of Subscribers</returns>
        List<SubscriberData> GetList(SubscriberCriteria criteria);

        /// <summary>
        /// Unsubscribe.
        /// </summary>
        /// <param name="email">Subscriber's Email</param>
        /// <param name="doNotContact">Do not send emails</param>
        void Unsubscribe(string email, bool doNotContact);

        /// <summary>
        /// Synchronizes subscriber data with user work table, if subscriber is ekuser.
        /// </summary>
        /// <param name="id">Subscriber Id</param>
        void Synchronize(long id);


        /// <summary>
        /// Gets subscriber by provider and unique id.
        /// </summary>
        /// <param name="provider">provider</param>
        /// <param name="uniqueId">unique id</param>
        SubscriberData GetItem(string provider, string uniqueId);

        /// <summary>
        /// Gets list of all the subscribers for provided provider
        /// </summary>
        List<SubscriberData> GetList(string provider, SubscriberCriteria criteria);

        /// <summary>
        /// Gets all the CustomerDb in the system.
        /// </summary>
        /// <remarks>Unbound providers are also returned if any exist.</remarks>
        List<string> GetProviderList();

        /// <summary>
        /// Gets subscriber by email
        /// </summary>
        /// <returns>Subscriber</returns>
        SubscriberData GetSubscriberByEmail(string email);

        /// <summary>
        /// Converts an jallavik user into a subscriber
        /// </summary>
        /// <returns>Subscriber</returns>
        SubscriberData ConvertToSubscriber(UserData user);

        /// <summary>
        /// Gets list of custom data fields related to a given subscriber.
        /// </summary>
        /// <returns>List of custom data fields associated with subscriber</returns>
        List<SubscriberCustomFieldData> GetCustomFields(long subscriberId);

        /// <summary>
        /// Save a custom attribute for a subscriber
        /// </summary>
        /// <returns>id</returns>
        long SaveCustomField(long subscriberId, string customFieldName, object value);

        /// <summary>
        /// Save a custom attri
        /// </summary>
        long SaveCustomField(long subscriberId, string customFieldName, object value, bool updateData, bool addNewData);

        /// <summary>
        /// Saves a custom attribute for a subscriber
        /// </summary>
        /// <returns>id</returns>
        long SaveCustomField(long subscriberId, long customFieldId, object value);

        /// <summary>
        /// Saves a custom field of a subscriber
        /// </summary>
        long SaveCustomField(long subscriberId, long customFieldId, object value, bool updateData, bool addNewData);

        /// <summary>
        /// Deletes a custom Subscriber attribute
        /// </summary>
        void DeleteCustomField(long subscriberId, string customFieldName);

        /// <summary>
        /// Deletes a custom Subscriber attribute
        /// </summary>
        void DeleteCustomField(long subscriberId, long customFieldId);

        /// <summary>
        /// Associate subscriber to visitor
        /// </summary>
        void AssociateSubscriberToVisitor(long subscriberId, string visitorId);
    }
}
