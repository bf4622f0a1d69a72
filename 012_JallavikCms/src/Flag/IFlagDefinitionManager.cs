namespace Jallavik.Cms.Flag
{
    using System.Collections.Generic;
    using System.ServiceModel;

    /// <summary>
    /// Interface for a Flag Definition Manager.
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(FlagDefData))]
    [ServiceKnownType(typeof(FlagDefinitionCriteria))]
    public interface IFlagDefinitionManager : ICmsObject
    {
        /// <summary>
        /// Adds the specified Flag Definition.
        /// </summary>
        /// <param name="FlagDefinitionData">Flag Data</param>
        /// <returns>Flag Data</returns>
        [OperationContract(Action = "Add", Name = "Add")]
        FlagDefData Add(FlagDefData FlagDefinitionData);

        /// <summary>
        /// Updates the specified Flag Definition.
        /// </summary>
        /// <param name="FlagDefinitionData">Flag Data</param>
        /// <returns>Flag Data</returns>
        [OperationContract(Action = "Update", Name = "Update")]
        FlagDefData Update(FlagDefData FlagDefinitionData);

        /// <summary>
        /// Deletes the specified object.
        /// </summary>
        /// <param name="id">Object ID.</param>
        [OperationContract(Action = "Delete")]
        void Delete(long id);

        /// <summary>
        /// Gets an object.
        /// </summary>
        /// <param name="id">Object ID.</param>
        /// <returns>Flag Data.</returns>
        [OperationContract(Action = "GetItem")]
        FlagDefData GetItem(long id);

        /// <summary>
        /// Gets a list.
        /// </summary>
        /// <param name="criteria">Search criteria.</param>
        /// <returns>List of Flag data.</returns>
        [OperationContract(Action = "GetList")]
        List<FlagDefData> GetList(FlagDefinitionCriteria criteria);

        /// <summary>
        /// Gets the list of flags.
        /// </summary>
        /// <param name="criteria">The search criteria.</param>
        /// <returns>List of flags.</returns>
        [OperationContract(Action = "GetListInternal", Name = "GetListInternal")]
        List<FlagDefData> GetListRef(ref FlagDefinitionCriteria criteria);
    }
}
