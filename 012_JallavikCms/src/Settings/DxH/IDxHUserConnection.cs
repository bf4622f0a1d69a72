namespace Jallavik.Cms.Settings.DxH
{
    using System;
    using System.Collections.Generic;
    using System.ServiceModel;
    using Jallavik.Cms.Common;

    /// <summary>
    /// DXH User Connection Manager Contract.
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(DxHUserConnectionData))]
    [ServiceKnownType(typeof(DxHUserConnectionCriteria))]
    [ServiceKnownType(typeof(DxHUserConnectionProperty))]
    public interface IDxHUserConnection : ICmsObject
    {
        /// <summary>
        /// Adds the specified user connection.
        /// </summary>
        /// <param name="data">The user connection.</param>        
        [OperationContract(Action = "Add")]
        void Add(DxHUserConnectionData data);

        /// <summary>
        /// Updates the specified user connection.
        /// </summary>
        /// <param name="data">The user connection.</param>
        [OperationContract(Action = "Update")]
        void Update(DxHUserConnectionData data);

        /// <summary>
        /// Deletes the specified user connection.
        /// </summary>
        /// <param name="id">The id.</param>
        [OperationContract(Action = "Delete")]
        void Delete(long id);

        /// <summary>
        /// Gets the item.
        /// </summary>
        /// <param name="id">The id.</param>
        /// <returns>DxHUserConnectionData.</returns>
        [OperationContract(Action = "GetItem")]
        DxHUserConnectionData GetItem(long id);

        /// <summary>
        /// Gets the list.
        /// </summary>
        /// <param name="criteria">The criteria.</param>
        /// <returns>List&lt;DxHUserConnectionData&gt;.</returns>
        [OperationContract(Action = "GetList")]
        List<DxHUserConnectionData> GetList(Criteria<DxHUserConnectionProperty> criteria);

        /// <summary>
        /// The criteria is passed by ref as the generic Criteria of DxHUserConnectionProperty, so
        /// that property enum must stay a known type.
        /// </summary>
        [OperationContract(Action = "GetListInternal", Name = "GetListInternal")]
        List<DxHUserConnectionData> GetListRef(ref Criteria<DxHUserConnectionProperty> criteria);        
    }
}
