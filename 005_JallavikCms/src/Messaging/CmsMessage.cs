namespace Jallavik.Cms.Messaging
{
    using Jallavik.Cms;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Extensibility;
    using Jallavik.Cms.Instrumentation;
    using Jallavik.Cms.Messaging.DataIO;
    using System;
    using System.Collections.Generic;

    /// <summary>
    /// Business object for message templates: checks permissions and validates data before calling
    /// the data layer, and runs the registered strategies after updates and deletes.
    /// </summary>
    public class CmsMessage : CmsBusinessObject, ICmsMessage
    {
        private CmsMessageDal _dalInstance;

        public CmsMessage() : base() { }

        public CmsMessage(EkRequestInformation requestInformation) : base(requestInformation) { }

        /// <summary>
        /// The data layer is created on first use because RequestInformation may be set after
        /// construction; using it while that is still null throws.
        /// </summary>
        private CmsMessageDal CmsMessageDal
        {
            get
            {
                if (_dalInstance == null)
                {
                    if (RequestInformation == null)
                    {
                        throw new InvalidObjectException("RequestInformation property must be set before using class.");
                    }
                    else
                    {
                        _dalInstance = new CmsMessageDal(RequestInformation);
                    }
                }
                return _dalInstance;
            }
        }

        /// <summary>
        /// Adds a new CmsMessageData object.
        /// </summary>
        /// <param name="message">An item of type CmsMessageData</param>
        /// <returns>An item of type CmsMessageData with its id, DateCreated, and DateModified set.</returns>
        /// <exception cref="PermissionItemNotFoundException">Thrown when the role 'message manager' does not exist.</exception>
        /// <exception cref="UnauthorizedAccessException">Thrown when the user does not have permission to manage messages.</exception>
        /// <exception cref="ValidationException">Thrown when CmsMessageData shares one or more unique properties with an existing soon.</exception>
        public CmsMessageData Add(CmsMessageData message)
        {
            Log.WriteStartMethod();
            try
            {
                // Checking permission before validation means an unauthorized caller gets
                // UnauthorizedAccessException even when the data is also invalid.
                ValidatePermissions(EkEnumeration.CmsRoleIds.UpdateCmsMessages);
                ValidateDataObject(message);
                CmsMessageDal.Add(message);
                return message;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Updates an existing CmsMessage.
        /// </summary>
        /// <param name="message">An item of type CmsMessage that has been updated. Keep in mind that each object's properties are going to determine what gets replaced in the persistence layer.</param>
        /// <returns>An item of type CmsMessage with its DateModified property reset</returns>
        /// <exception cref="PermissionItemNotFoundException">Thrown when the role 'message manager' does not exist.</exception>
        /// <exception cref="UnauthorizedAccessException">Thrown when the user does not have permission to manage messages.</exception>
        /// <exception cref="ValidationException">Thrown when CmsMessageData has invalid settings.</exception>
        public CmsMessageData Update(CmsMessageData message)
        {
            Log.WriteStartMethod();
            try
            {
                ValidatePermissions(EkEnumeration.CmsRoleIds.UpdateCmsMessages);
                ValidateDataObject(message);
                CmsMessageDal.Update(message);

                // Strategies run only after the update has been stored; an exception thrown by a
                // strategy reaches the caller even though the change is already saved.
                OnAfterUpdate(message);
                return message;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Delete an existing CmsMessage.
        /// </summary>
        /// <param name="id">Id of item of type CmsMessage that is to be deleted</param>
        /// <exception cref="PermissionItemNotFoundException">Thrown when the role 'message manager' does not exist.</exception>
        /// <exception cref="UnauthorizedAccessException">Thrown when the user does not have permission to 
        /// manage messages..</exception>
        public void Delete(long id)
        {
            Log.WriteStartMethod();
            try
            {
                ValidatePermissions(EkEnumeration.CmsRoleIds.UpdateCmsMessages);
                CmsMessageDal.Delete(id);
                OnAfterDelete(id);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Looks up the message in the request's content language first and falls back to the
        /// default content language; returns null if neither exists.
        /// </summary>
        public CmsMessageData GetItem(long id)
        {
            Log.WriteStartMethod();
            try
            {
                CmsMessageCriteria criteria = new CmsMessageCriteria();
                criteria.AddFilter(CmsMessageProperty.Id, CriteriaFilterOperator.EqualTo, id);
                criteria.AddFilter(CmsMessageProperty.LanguageId, CriteriaFilterOperator.EqualTo, RequestInformation.ContentLanguage);
                List<CmsMessageData> messageList = GetList(criteria);
                if (messageList.Count > 0)
                {
                    return messageList[0];
                }
                else
                {
                    criteria = new CmsMessageCriteria();
                    criteria.AddFilter(CmsMessageProperty.Id, CriteriaFilterOperator.EqualTo, id);
                    criteria.AddFilter(CmsMessageProperty.LanguageId, CriteriaFilterOperator.EqualTo, RequestInformation.DefaultContentLanguage);
                    messageList = GetList(criteria);
                    if (messageList.Count > 0)
                    {
                        return messageList[0];
                    }

                    return null;
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets the currently defined message for the Taxonomy, Group, User, or
        /// View level.
        /// </summary>
        /// <param name="id">The ID of the item to look up.</param>
        /// <returns>A collection of items of type CmsMessageData.</returns>
        public CmsMessageDataCollection GetItemCollection(long id)
        {
            Log.WriteStartMethod();
            try
            {
                CmsMessageCriteria criteria = new CmsMessageCriteria();
                criteria.AddFilter(CmsMessageProperty.Id, CriteriaFilterOperator.EqualTo, id);
                return new CmsMessageDataCollection(GetList(criteria), RequestInformation.DefaultContentLanguage);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets the default message for the Taxonomy, Group, User, or
        /// View level given a site ID and message type ID.
        /// </summary>
        /// <param name="messageTypeId">The MessageTypeTypeId to look up.</param>
        /// <returns>A collection of items of type CmsMessageData.</returns>
        /// <remarks>The site ID will be the site ID from the Request</remarks>
        public CmsMessageDataCollection GetDefaultItemByType(long messageTypeId)
        {
            Log.WriteStartMethod();
            try
            {
                // The site id is read through the data layer, which the documentation says comes
                // from the request.
                long siteId = CmsMessageDal.GetSiteId();
                return GetDefaultItemByType(messageTypeId, siteId);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets the default message for the Taxonomy, Group, User, or
        /// View level given a site ID and message type ID.
        /// </summary>
        /// <param name="messageTypeId">The MessageTypeTypeId to look up.</param>
        /// <param name="siteId">The site Id to look up.</param>
        /// <returns>A collection of items of type CmsMessageData.</returns>
        public CmsMessageDataCollection GetDefaultItemByType(long messageTypeId, long siteId)
        {
            Log.WriteStartMethod();
            try
            {
                CmsMessageCriteria criteria = new CmsMessageCriteria();
                // Sets the total-record count to 1000 before the query so the result is not
                // limited to a small first page.
                criteria.PagingInfo.TotalRecords = 1000;

                criteria.AddFilter(CmsMessageProperty.IsDefault, CriteriaFilterOperator.EqualTo, true);
                criteria.AddFilter(CmsMessageProperty.MessageTypeId, CriteriaFilterOperator.EqualTo, messageTypeId);
                // Site 0 holds the shared messages, fetched together with the site's own messages
                // so they can serve as fallbacks.
                criteria.AddFilter(CmsMessageProperty.SiteId, CriteriaFilterOperator.In, new long[] { siteId, 0 });
                var results = GetList(criteria);
                CmsMessageDataCollection returnValue = new CmsMessageDataCollection(RequestInformation.DefaultContentLanguage);

                // For each language the site-specific default wins; a shared message is kept only
                // when the site has none in that language. For example, with site 5 having English
                // and site 0 having English and French, the result holds site 5 English and site 0
                // French.
                foreach (CmsMessageData message in results)
                {
                    if (message.SiteId == siteId)
                    {
                        returnValue.Add(message);
                    }
                    else if (message.SiteId == 0 && results.Find(find => find.SiteId == siteId && find.LanguageId == message.LanguageId) == null)
                    {
                        returnValue.Add(message);
                    }
                }

                return returnValue;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Returns a list of CmsMessageData objects that meet the criteria.
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public List<CmsMessageData> GetList(Criteria<CmsMessageProperty> criteria)
        {
            Log.WriteStartMethod();
            try
            {
                return CmsMessageDal.GetList(criteria);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// The ref form of the interface method only passes the criteria through; the reference
        /// itself is never reassigned.
        /// </summary>
        List<CmsMessageData> ICmsMessage.GetListRef(ref Criteria<CmsMessageProperty> criteria)
        {
            return GetList(criteria);
        }

        /// <summary>
        /// Strategies registered under "CmsMessage" are loaded once per instance and cached for
        /// later events.
        /// </summary>
        protected List<CmsMessageStrategy> TodoListStrategyList
        {
            get
            {
                if (_todoListStrategyList == null)
                {
                    _todoListStrategyList = ObjectFactory.GetStrategyList<CmsMessageStrategy>("CmsMessage");
                }
                return _todoListStrategyList;
            }
        }
        protected List<CmsMessageStrategy> _todoListStrategyList;

        protected void OnAfterDelete(long id)
        {
            foreach (CmsMessageStrategy todo in TodoListStrategyList)
            {
                // A new event argument is built for each strategy, so one strategy's changes to it
                // are not seen by the next.
                CmsEventArgs args = new CmsEventArgs(id, RequestInformation);
                todo.OnAfterDelete(id, args);
            }
        }

        protected void OnAfterUpdate(CmsMessageData cmsMessageData)
        {
            foreach (CmsMessageStrategy todo in TodoListStrategyList)
            {
                CmsEventArgs args = new CmsEventArgs(cmsMessageData.Id, RequestInformation);
                todo.OnAfterUpdate(cmsMessageData, args);
            }
        }
    }
}
