namespace Jallavik.Cms.Content
{
    using System;
    using System.Collections.Generic;
    using System.ServiceModel;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Framework;

    #region Data contract enumerations

    /// <summary>
    /// Field names used by asset criteria for filtering and sorting. The enum is registered as a
    /// known type, so callers exchange its members by name. Renaming a member breaks existing
    /// clients.
    /// </summary>
    public enum AssetProperty
    {
        Id,
        FolderId,
        FolderName,
        Title,
        Status,
        Type,
        SubType,
        LanguageId,
        DateCreated,
        DateModified,
        UserId,
        LastEditorLastName,
        LastEditorFirstName,
        XmlConfigurationId,
        IsPublished,
        AssetId,
        /// <summary>
        /// Add new members at the end so that existing numeric values stay the same.
        /// </summary>
        IsArchived,
        /// <summary>The name the asset's file is stored under (its handle).</summary>
        FileName
    }

    #endregion

    /// <summary>
    /// Defines the AssetManager contract
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(ContentAssetData))]
    [ServiceKnownType(typeof(AssetProperty))]
    [ServiceKnownType(typeof(Microsoft.VisualBasic.Collection))]
    [ServiceKnownType(typeof(System.IO.Stream))]
    [ServiceKnownType(typeof(System.IO.FileStream))]
    public interface IAssetManager : ICmsObject
    {
        /// <summary>
        /// Adds the specified Asset.
        /// </summary>
        /// <param name="asset">Contains Asset data</param>
        /// <returns>AssetData</returns>
        [OperationContract(Action = "Add")]
        ContentAssetData Add(ContentAssetData asset);

        /// <summary>
        /// Updates the specified Asset.
        /// </summary>
        /// <param name="asset">Contains Asset data</param>
        /// <returns>asset type</returns>
        [OperationContract(Action = "Update")]
        ContentAssetData Update(ContentAssetData asset);

        /// <summary>
        /// Deletes the specified Asset.
        /// </summary>
        /// <param name="id">The Asset ID</param>
        [OperationContract(Action = "Delete")]
        void Delete(long id);

        /// <summary>
        /// Retrieves the Asset for the specified identifier.
        /// </summary>
        /// <param name="id">The Asset ID</param>

        [OperationContract(Action = "GetItem")]
        ContentAssetData GetItem(long id, bool returnMetadata = false);

        /// <summary>
        /// Retrieves a generic list of Asset based on supplied criteria.
        /// </summary>
        /// <param name="criteria">The criteria for search filtering and sorting</param>
        [OperationContract(Action = "GetList")]
        List<ContentAssetData> GetList(AssetCriteria criteria);

        /// <summary>
        /// Retrieves a generic list of Asset based on supplied criteria.
        /// </summary>
        /// <param name="criteria">The criteria for search filtering and sorting</param>
        [OperationContract(Action = "GetListInternal", Name = "GetListInternal")]
        List<ContentAssetData> GetListRef(ref AssetCriteria criteria);
 
    }

}
