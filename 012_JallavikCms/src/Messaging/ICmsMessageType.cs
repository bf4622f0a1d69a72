using System;
using System.Collections.Generic;
using System.ServiceModel;

namespace Jallavik.Cms.Messaging
{
    /// <summary>
    /// Interface for the MessageType Business Logic Layer.
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    public interface ICmsMessageType : ICmsObject
    {
        /// <summary>
        /// This method adds a new messageType
        /// </summary>
        /// <param name="messageType">Instance of CmsMessageTypeData containing MessageType data.  This type MUST have an Id of 0, indicating it is a new instance</param>
        /// <returns>A CmsMessageTypeData that represents the messageType that was added including the Id</returns>
        [OperationContract(Action = "Add")]
        CmsMessageTypeData Add(CmsMessageTypeData messageType);
        /// <summary>
        /// This method updates an existing messageType
        /// </summary>
        /// <param name="messageType">Instance of CmsMessageTypeData containing MessageType data</param>
        /// <returns>A CmsMessageTypeData that represents the messageType that was updated</returns>
        [OperationContract(Action="Update")]
        CmsMessageTypeData Update(CmsMessageTypeData messageType);
        /// <summary>
        /// This method deletes an message type from the system
        /// </summary>
        /// <param name="id">ID of the message type to delete</param>
        [OperationContract(Action = "Delete")]
        void Delete(long id);
        /// <summary>
        /// This method retrieves an message type from the database
        /// </summary>
        /// <param name="id">ID of the message type to Get</param>
        /// <returns>A CmsMessageTypeData object that represents the message type to find</returns>
        [OperationContract(Action = "GetItem")]
        CmsMessageTypeData GetItem(long id);
        /// <summary>
        /// Gets the message type list.
        /// </summary>
        /// <param name="criteria">The order by criteria.</param>
        /// <returns>A list of message type</returns>
        [OperationContract(Action = "GetList")]
        List<CmsMessageTypeData> GetList(CmsMessageTypeCriteria criteria);
        /// <summary>
        /// This method gets a list of message type from database based upon the criteria
        /// </summary>
        /// <param name="criteria">The order by criteria</param>
        /// <returns>A list of message type found</returns>
        [OperationContract(Action = "GetListInternal" , Name="GetListInternal")]
        List<CmsMessageTypeData> GetListRef(ref CmsMessageTypeCriteria criteria);
        /// <summary>
        /// Returns the token strings as plain strings for one message type id.
        /// </summary>
        [OperationContract(Action = "GetTokenList")]
        List<String> GetTokenList(long messageTypeId);
    }
}
