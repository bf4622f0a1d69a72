namespace Jallavik.Cms.Content
{
    using Common;
    using Microsoft.VisualBasic;
    using System.Collections.Generic;
    using System.ServiceModel;

    /// <summary>
    /// Interface for SmartFormConfigurationManager.
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(SmartFormConfigurationData))]
    [ServiceKnownType(typeof(SmartFormConfigurationCriteria))]
    [ServiceKnownType(typeof(SmartFormConfigurationProperty))]
    [ServiceKnownType(typeof(Collection))]
    [ServiceKnownType(typeof(EkEnumeration.XmlConfigType))]
    [ServiceKnownType(typeof(EkEnumeration.CatalogEntryType))]
    [ServiceKnownType(typeof(UserData))]
    public interface ISmartFormConfigurationManager : ICmsObject
    {
        /// <summary>
        /// Adds the specified smart form configuration data.
        /// </summary>
        /// <param name="smartFormCongigurationData">The smart form includes the associated ID in order to handle the Metadata instance.</param>
        /// <returns>Smart Form definition which includes the updated Id.</returns>
        [OperationContract(Action = "Add")]
        SmartFormConfigurationData Add(SmartFormConfigurationData smartFormCongigurationData);

        /// <summary>
        /// Updates the specified smart form configuration data.
        /// </summary>
        /// <param name="smartFormCongigurationData">The smart form includes the associated ID in order to handle the Metadata instance.</param>
        /// <returns>Updated Smart Form</returns>
        [OperationContract(Action = "Update")]
        SmartFormConfigurationData Update(SmartFormConfigurationData smartFormCongigurationData);

        /// <summary>
        /// Deletes the specified smart form configuration identifier.
        /// </summary>
        /// <param name="id">Identifier.</param>
        [OperationContract(Action = "Delete")]
        void Delete(long id);

        /// <summary>
        /// Gets the item.
        /// </summary>
        /// <param name="id">Smart Form ID.</param>
        /// <returns>Smart Form.</returns>
        [OperationContract(Action = "GetItem")]
        SmartFormConfigurationData GetItem(long id);

        /// <summary>
        /// Gets the list.
        /// </summary>
        /// <param name="criteria">The criteria.</param>
        /// <returns>List of Smart Forms.</returns>
        [OperationContract(Action = "GetList")]
        List<SmartFormConfigurationData> GetList(SmartFormConfigurationCriteria criteria);

        /// <summary>
        /// Gets the list. This call is used if there is a need for the count value
        /// to be calculated but NOT return the calculation in this service call.
        /// </summary>
        /// <param name="criteria">Search Criteria interface.</param>
        /// <returns>List of Smart Forms.</returns>
        [OperationContract(Action = "GetListInternal", Name = "GetListInternal")]
        List<SmartFormConfigurationData> GetListRef(ref SmartFormConfigurationCriteria criteria);

        /// <summary>
        /// Gets the XML search field data.
        /// </summary>
        /// <param name="id">The Smart Form identifier.</param>
        /// <returns>List of SmartFormIndexFieldData objects</returns>
        [OperationContract(Action = "GetXmlSearchFieldData")]
        List<SmartFormIndexFieldData> GetXmlSearchFieldData(long id);
    }
}
