namespace Jallavik.Cms.Settings.DxH
{
    using System;
    using System.Collections.Generic;
    using System.ServiceModel;
    using Jallavik.Cms.Common;

    /// <summary>
    /// Connection contract. Only the data and criteria types listed here are known to the
    /// serializer.
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(DxHConnectionData))]
    [ServiceKnownType(typeof(DxHConnectionCriteria))]
    public interface IDxHConnection : ICmsObject
    {
        /// <summary>
        /// Adds the specified dxh connection data.
        /// </summary>
        /// <param name="dxhConnectionData">The dxh connection data.</param>
        [OperationContract(Action = "Add")]
        DxHConnectionData Add(DxHConnectionData dxhConnectionData);

        /// <summary>
        /// Updates the specified dxh connection data.
        /// </summary>
        /// <param name="dxhConnectionData">The dxh connection data.</param>
        /// <returns>DxHConnectionData.</returns>
        [OperationContract(Action = "Update")]
        DxHConnectionData Update(DxHConnectionData dxhConnectionData);

        /// <summary>
        /// Deletes the specified id.
        /// </summary>
        /// <param name="id">The id.</param>
        [OperationContract(Action = "Delete")]
        void Delete(long id);

        /// <summary>
        /// Gets the item.
        /// </summary>
        /// <param name="id">The id.</param>
        [OperationContract(Action = "GetItem")]
        DxHConnectionData GetItem(long id);

        /// <summary>
        /// Gets the list.
        /// </summary>
        /// <param name="criteria">The criteria.</param>
        [OperationContract(Action = "GetList")]
        List<DxHConnectionData> GetList(DxHConnectionCriteria criteria);

        /// <summary>
        /// The criteria is passed by ref so the caller sees changes made during the query. It has
        /// its own wire name so it does not clash with GetList.
        /// </summary>
        [OperationContract(Action = "GetListInternal", Name = "GetListInternal")]
        List<DxHConnectionData> GetListRef(ref DxHConnectionCriteria criteria);
    }
}
