using System;
using System.Collections.Generic;
using Microsoft.VisualBasic;
using System.ServiceModel;

namespace Jallavik.Cms.Messaging
{
    using Jallavik.Cms.Common;

    /// <summary>
    /// Members reach callers through WCF, so each Action string is part of the wire contract and
    /// renaming one breaks existing clients even when the C# name is unchanged.
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(CmsMessageData))]
    [ServiceKnownType(typeof(CmsMessageDataCollection))]
    [ServiceKnownType(typeof(Criteria<CmsMessageProperty>))]
    [ServiceKnownType(typeof(CmsMessageCriteria))]
    [ServiceKnownType(typeof(Collection))]
    public interface ICmsMessage : ICmsObject
    {
        #region CURD operation
        /// <summary>
        /// This method adds a new message
        /// </summary>
        /// <param name="message">Instance of CmsMessageData containing CmsMessage data.  This type MUST have an Id of 0, indicating it is a new instance</param>
        /// <returns>A CmsMessageData that represents the CmsMessage that was added including the Id</returns>
        [OperationContract(Action = "Add")]
        CmsMessageData Add(CmsMessageData message);
        /// <summary>
        /// Update and the other members here keep their Action names, which must stay distinct
        /// within this contract.
        /// </summary>
        [OperationContract(Action = "Update")]
        CmsMessageData Update(CmsMessageData message);
        /// <summary>
        /// Delete takes only the message id.
        /// </summary>
        [OperationContract(Action = "Delete")]
        void Delete(long id);
        /// <summary>
        /// GetItem returns a single message, while GetItemCollection below returns a collection for
        /// the same id.
        /// </summary>
        [OperationContract(Action = "GetItem")]
        CmsMessageData GetItem(long id);
        /// <summary>
        /// Returns a CmsMessageDataCollection rather than one item for the given id.
        /// </summary>
        [OperationContract(Action = "GetItemCollection")]
        CmsMessageDataCollection GetItemCollection(long id);
        /// <summary>
        /// Without a site, this overload is addressed on the wire by the plain
        /// "GetDefaultItemByType" action.
        /// </summary>
        [OperationContract(Action = "GetDefaultItemByType")]
        CmsMessageDataCollection GetDefaultItemByType(long messageTypeId);
        /// <summary>
        /// WCF forbids two operations with the same name, so this overload gets its own Name and
        /// Action; callers on the wire must use "GetDefaultItemByType2".
        /// </summary>
        [OperationContract( Action = "GetDefaultItemByType2", Name="GetDefaultItemByType2")]
        CmsMessageDataCollection GetDefaultItemByType(long messageTypeId, long siteId);
        #endregion

        /// <summary>
        /// Takes the criteria by value, so paging or count changes the service makes to it are not
        /// returned through this operation.
        /// </summary>
        [OperationContract(Action = "GetList")]
        List<CmsMessageData> GetList(Criteria<CmsMessageProperty> criteria);
        /// <summary>
        /// Exposed as "GetListInternal" because WCF cannot carry a second GetList name; the ref
        /// parameter returns the service's updates to the criteria.
        /// </summary>
        [OperationContract(Action = "GetListInternal" , Name="GetListInternal")]
        List<CmsMessageData> GetListRef(ref Criteria<CmsMessageProperty> criteria);
    }
}
