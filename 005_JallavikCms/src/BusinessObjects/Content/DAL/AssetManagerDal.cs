/*
 * Lists assets by giving the base content list reader the asset view name and a map from each
 * AssetProperty to its column in that view. Criteria written against asset properties can then be
 * run against that view.
 */
namespace Jallavik.Cms.BusinessObjects.Content.DAL
{
    using System.Collections.Generic;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Content;
    using Jallavik.Cms.Core.Content.DataIO;

    /// <summary>
    /// Data access for assets: the content list of ContentDal read from the asset view, with the
    /// asset properties mapped to its columns.
    /// </summary>
    internal class AssetManagerDal : ContentDal
    {
        /// <summary>
        /// Passed to the base GetList as the source the asset rows are read from.
        /// </summary>
        private const string View_ContentAssetListView = "ContentAssetListView";

        public AssetManagerDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        public List<ContentAssetData> GetList(AssetCriteria criteria)
        {
            // Returns the matching rows as ContentAssetData. The false flag and the five
            // properties after the column map (FolderId, LanguageId, Type, IsPublished,
            // IsArchived) are handed to the base GetList as they stand.
            return this.GetList<ContentAssetData, AssetProperty>(criteria,
                false,
                View_ContentAssetListView,
                GetAssetColumnMap(),
                AssetProperty.FolderId,
                AssetProperty.LanguageId,
                AssetProperty.Type,
                AssetProperty.IsPublished,
                AssetProperty.IsArchived);
        }

        private static Dictionary<AssetProperty, string> GetAssetColumnMap()
        {
            // A new dictionary is built on each call, so no caller shares or changes another's
            // map. IsArchived is the one column named in Pascal case, and FileName reads the
            // handle column.
            return new Dictionary<AssetProperty, string>
                   {
                       {AssetProperty.Id, "content_id"},
                       {AssetProperty.FolderId, "folder_id"},
                       {AssetProperty.FolderName, "folder_name"},
                       {AssetProperty.Title, "content_title"},
                       {AssetProperty.Status, "content_status"},
                       {AssetProperty.Type, "content_type"},
                       {AssetProperty.SubType, "content_subtype"},
                       {AssetProperty.LanguageId, "content_language"},
                       {AssetProperty.DateCreated, "date_created"},
                       {AssetProperty.DateModified, "last_edit_date"},
                       {AssetProperty.UserId, "user_id"},
                       {AssetProperty.LastEditorLastName, "last_edit_lname"},
                       {AssetProperty.LastEditorFirstName, "last_edit_fname"},
                       {AssetProperty.XmlConfigurationId, "xml_config_id"},
                       {AssetProperty.IsPublished, "published"},
                       {AssetProperty.AssetId, "asset_id"},
                       {AssetProperty.IsArchived, "IsArchived"},
                       {AssetProperty.FileName, "handle"},
                   };
        }
    }
}
