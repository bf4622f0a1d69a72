namespace Jallavik.Cms.Messaging
{
    using System;
    using System.Collections.Generic;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.DataIO;
    using Jallavik.Cms.Content;
    using Jallavik.Cms.Instrumentation;
    using Jallavik.Cms.Messaging.DataIO;

    /// <summary>
    /// Concrete class for the Messaging module.
    /// This class provides access to message type functions available through Jallavik's CMS.
    /// </summary>
    public class CmsMessageType : CmsBusinessObject, ICmsMessageType
    {
        private CmsMessageTypeDal _dalInstance;

        public CmsMessageType() : base() { }

        public CmsMessageType(EkRequestInformation requestInformation) : base(requestInformation) { }

        /// <summary>
        /// The data layer is created on first use because RequestInformation may be set after
        /// construction; using it before that throws.
        /// </summary>
        private CmsMessageTypeDal CmsMessageTypeDal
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
                        _dalInstance = new CmsMessageTypeDal(RequestInformation);
                    }
                }
                return _dalInstance;
            }
        }

        /// <summary>
        /// Adds a new CmsMessageTypeData object.
        /// </summary>
        /// <param name="messageType">An item of type CmsMessageTypeData</param>
        /// <returns>An item of type CmsMessageTypeData with its id, DateCreated, and DateModified set.</returns>
        /// <exception cref="UnauthorizedAccessException">Thrown when the user does not have permission to manage messages types.</exception>
        /// <exception cref="ValidationException">Thrown when CmsMessageTypeData shares one or more unique properties with an existing soon.</exception>
        public CmsMessageTypeData Add(CmsMessageTypeData messageType)
        {
            // The permission check takes no role here, unlike CmsMessage, which asks for the role
            // that manages messages.
            ValidatePermissions();
            ValidateDataObject(messageType);
            // Add and Update both call Save; the data layer decides whether to insert or update,
            // and Add runs no strategies.
            CmsMessageTypeDal.Save(messageType);
            return messageType;
        }

        /// <summary>
        /// Updates an existing CmsMessageType.
        /// </summary>
        /// <param name="messageType">An item of type CmsMessageType that has been updated. Keep in mind that each object's properties are going to determine what gets replaced in the persistence layer.</param>
        /// <returns>An item of type CmsMessageType with its DateModified property reset</returns>
        /// <exception cref="UnauthorizedAccessException">Thrown when the user does not have permission to manage messages types.</exception>
        /// <exception cref="ValidationException">Thrown when CmsMessageTypeData has invalid settings.</exception>
        public CmsMessageTypeData Update(CmsMessageTypeData messageType)
        {
            ValidatePermissions();
            ValidateDataObject(messageType);
            CmsMessageTypeDal.Save(messageType);
            OnAfterUpdate(messageType);
            return messageType;
        }

        /// <summary>
        /// Delete an existing CmsMessageDataType.
        /// </summary>
        /// <remarks>This method will fail if there are any messages defined for the message type.</remarks>
        /// <param name="id">Id of item of type CmsMessageType that is to be deleted</param>
        /// <exception cref="UnauthorizedAccessException">Thrown when the user does not have permission to 
        /// manage messages types.</exception>
        public void Delete(long id)
        {
            ValidatePermissions();
            // The documentation says this fails while messages of this type still exist;
            // strategies then do not run because the exception comes first.
            CmsMessageTypeDal.Delete(id);
            OnAfterDelete(id);
        }

        /// <summary>
        /// Gets a message type by ID.
        /// </summary>
        /// <param name="id">ID of the message type to look up.</param>
        /// <returns>CmsMessageType Object</returns>
        public CmsMessageTypeData GetItem(long id)
        {
            // Returns null rather than throwing when no message type has this id.
            CmsMessageTypeCriteria criteria = new CmsMessageTypeCriteria();
            criteria.AddFilter(CmsMessageTypeProperty.Id, CriteriaFilterOperator.EqualTo, id);
            List<CmsMessageTypeData> result = GetList(criteria);
            if (result.Count > 0)
            {
                return result[0];
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Ups back a list of CmsMessageDataType objects using the specified criteria.
        /// </summary>
        /// <param name="criteria">Criteria to be used in retrieving the list of CmsMessageTypeData objects.</param>
        /// <returns>A list of CmsMessageTypeData objects that match the specified criteria.</returns>
        public List<CmsMessageTypeData> GetList(CmsMessageTypeCriteria criteria)
        {
            return CmsMessageTypeDal.GetList(criteria);
        }

        List<CmsMessageTypeData> ICmsMessageType.GetListRef(ref CmsMessageTypeCriteria criteria)
        {
            return GetList(criteria);
        }

        /// <summary>
        /// The type id is cast straight to the email message type enum, so an id with no enum
        /// member is still passed to the token map.
        /// </summary>
        public List<string> GetTokenList(long messageTypeId)
        {
            return MessageTypeTokenMap.GetTokens((EkEnumeration.EmailMessageTypes)messageTypeId);
        }

        protected List<Jallavik.Cms.Extensibility.CmsMessageTypeStrategy> TodoListStrategyList
        {
            get
            {
                if (_todoListStrategyList == null)
                {
                    // Strategies registered under "CmsMessageType" are loaded once per instance
                    // and cached for later events.
                    _todoListStrategyList = Jallavik.Cms.ObjectFactory.GetStrategyList<Jallavik.Cms.Extensibility.CmsMessageTypeStrategy>("CmsMessageType");
                }
                return _todoListStrategyList;
            }
        }
        protected List<Jallavik.Cms.Extensibility.CmsMessageTypeStrategy> _todoListStrategyList;

        protected void OnAfterDelete(long id)
        {
            foreach (Jallavik.Cms.Extensibility.CmsMessageTypeStrategy todo in TodoListStrategyList)
            {
                Jallavik.Cms.Extensibility.CmsEventArgs args = new Jallavik.Cms.Extensibility.CmsEventArgs(id, RequestInformation);
                todo.OnAfterDelete(id, args);
            }
        }

        protected void OnAfterUpdate(CmsMessageTypeData cmsMessageTypeData)
        {
            foreach (Jallavik.Cms.Extensibility.CmsMessageTypeStrategy todo in TodoListStrategyList)
            {
                Jallavik.Cms.Extensibility.CmsEventArgs args = new Jallavik.Cms.Extensibility.CmsEventArgs(cmsMessageTypeData.Id, RequestInformation);
                todo.OnAfterUpdate(cmsMessageTypeData, args);
            }
        }
    }
}
