namespace Jallavik.Cms.Settings.DxH
{
    using System;
    using System.Collections.Generic;
    using System.ServiceModel;

    using Jallavik.Cms.Common;    

    /// <summary>
    /// Dxh Object Map Manager Contract
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(DxHMappingData))]
    [ServiceKnownType(typeof(DxHMappingCriteria))]

    [ServiceKnownType(typeof(DxHCmsMappingData))]
    [ServiceKnownType(typeof(DxHCmsMappingCriteria))]
    public interface IDxHMapping : ICmsObject
    {
        /// <summary>
        /// Adds the specified dxh object map.
        /// </summary>
        /// <param name="dxhObjectMap">The dxh object map.</param>
        [OperationContract(Action = "Add")]
        DxHMappingData Add(DxHMappingData dxhObjectMap);

        /// <summary>
        /// Updates the specified dxh object map.
        /// </summary>
        /// <param name="dxhObjectMap">The dxh object map.</param>
        [OperationContract(Action = "Update")]
        DxHMappingData Update(DxHMappingData dxhObjectMap);

        /// <summary>
        /// Deletes the specified dxh object map.
        /// </summary>
        /// <param name="id">The id of the object map.</param>
        [OperationContract(Action = "Delete")]
        void Delete(long id);

        /// <summary>
        /// Gets the specified dxh object map.
        /// </summary>
        /// <param name="id">The id of the object map.</param>
        [OperationContract(Action = "GetItem")]
        DxHMappingData GetItem(long id);

        /// <summary>
        /// Gets the List.
        /// </summary>
        /// <param name="criteria">criteria object.</param>
        /// <returns>List of DxHMappingData</returns>
        [OperationContract(Action = "GetList")]
        List<DxHMappingData> GetList(DxHMappingCriteria criteria);

        /// <summary>
        /// The criteria is passed by ref so the caller sees changes made during the query. It has
        /// its own wire name so it does not clash with GetList.
        /// </summary>
        [OperationContract(Action = "GetListInternal", Name = "GetListInternal")]
        List<DxHMappingData> GetListRef(ref DxHMappingCriteria criteria);

        // DxhCmsMappingData methods
        [OperationContract(Action = "SaveCmsMappings")]
        DxHCmsMappingData SaveCmsMappings(DxHCmsMappingData DxhCmsMappingData);

        /// <summary>
        /// The whole mapping object is sent to name what to delete, not just an id.
        /// </summary>
        [OperationContract(Action = "DeleteCmsMappings")]
        void DeleteCmsMappings(DxHCmsMappingData DxhCmsMappingData);

        /// <summary>
        /// Gets the List.
        /// </summary>
        /// <param name="mapId">The id of the object map.</param>
        /// <returns>List of DxHCmsMappingData</returns>
        [OperationContract(Action = "GetCmsMappingListById", Name = "GetListById")]
        List<DxHCmsMappingData> GetCmsMappingList(Int64 mapId);

        /// <summary>
        /// Gets the List.
        /// </summary>
        /// <param name="criteria">criteria object.</param>
        /// <returns>List of DxHCmsMappingData</returns>
        [OperationContract(Action = "GetCmsMappingListByCriteria", Name = "GetListByCriteria")]
        List<DxHCmsMappingData> GetCmsMappingList(DxHCmsMappingCriteria criteria);

    }
}
