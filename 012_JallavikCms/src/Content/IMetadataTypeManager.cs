namespace Jallavik.Cms.Content
{
    using System.Collections.Generic;
    using System.ServiceModel;

    /// <summary>
    /// Represents the facilities Metadata Type manager should have
    /// </summary>
    [ServiceContract]
    public interface IMetadataTypeManager : ICmsObject
    {
        /// <summary>
        /// Adds the specified metadata type.
        /// </summary>
        /// <param name="metadataType">Type of the metadata.</param>
        /// <returns>The updated MetaDataType reflecting the database properties</returns>
        [OperationContract(Action = "Add")]
        ContentMetaData Add(ContentMetaData metadataType);

        /// <summary>
        /// Updates the specified metadata type.
        /// </summary>
        /// <param name="metadataType">Type of the metadata.</param>
        /// <returns>Updated metadata type.</returns>
        [OperationContract(Action = "Update")]
        ContentMetaData Update(ContentMetaData metadataType);

        /// <summary>
        /// Deletes the specified metadata type.
        /// </summary>
        /// <param name="metadataTypeId">The metadata type id.</param>
        [OperationContract(Action = "Delete")]
        void Delete(long metadataTypeId);

        /// <summary>
        /// Gets the item.
        /// </summary>
        /// <param name="metadataTypeId">The metadata type id.</param>
        /// <returns>ContentMetaData object.</returns>
        [OperationContract(Action = "GetItem")]
        ContentMetaData GetItem(long metadataTypeId);

        /// <summary>
        /// Gets the list.
        /// </summary>
        /// <param name="criteria">The criteria.</param>
        /// <returns>List of ContentMetaData objects.</returns>
        [OperationContract(Action = "GetList")]
        List<ContentMetaData> GetList(MetadataTypeCriteria criteria);

        /// <summary>
        /// Gets the list. This method signature is used when the user desires to
        /// obtain the total count of data in the system.
        /// </summary>
        /// <param name="criteria">The metadata type criteria.</param>
        /// <returns>List of ContentMetaData objects.</returns>
        [OperationContract(Action = "GetListInternal", Name = "GetListInternal")]
        List<ContentMetaData> GetListRef(ref MetadataTypeCriteria criteria);
    }
}
