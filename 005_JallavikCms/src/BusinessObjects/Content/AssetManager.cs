/*
 * Manages CMS assets (uploaded files kept as content items). It checks and adds new assets or new
 * language versions of existing ones, updates an asset's file, dates, metadata, search and
 * permission settings, deletes assets, and reads them back through a criteria query. Add and
 * Update both copy the ContentAssetData into an AssetUpdateData record, pass it with the file
 * bytes to EkContent, set inheritance and private flags through keyed VB collections, and submit
 * to the inherited workflow if there is one. Reads go through the asset DAL, adding metadata per
 * item when the criteria ask for it.
 */
namespace Jallavik.Cms.BusinessObjects.Content
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel.Composition;
    using System.IO;
    using System.Linq;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Content;
    using Jallavik.Cms.DataIO;
    using Jallavik.Cms.Instrumentation;
    using Jallavik.Cms.Services;

    /// <summary>
    /// Business object for assets. Each helper below is built lazily from RequestInformation and
    /// then cached for as long as this manager lives, so one manager keeps working against the
    /// request it was built with.
    /// </summary>
    public class AssetManager : CmsBusinessObject, Jallavik.Cms.Content.IAssetManager
    {
        /// <summary>
        /// Cached DAL used by GetList; created on first access of the AssetManagerDal property.
        /// </summary>
        private Jallavik.Cms.BusinessObjects.Content.DAL.AssetManagerDal _dalInstance;
        /// <summary>
        /// Cached EkContent that does the actual add, edit, delete and permission calls; Update
        /// also assigns it directly.
        /// </summary>
        private Jallavik.Cms.Content.EkContent _ekContentInstance;
        /// <summary>
        /// Cached locale DAL, used only by GetItem to work out which language version to read.
        /// </summary>
        private Jallavik.Cms.DataIO.LocaleDal _dalLocalization;

        #region constructors

        /// <summary>
        /// Outside code cannot call this; it must use the public constructor that takes request
        /// information.
        /// </summary>
        private AssetManager() { }

        /// <summary>
        /// Constructor
        /// </summary>
        public AssetManager(Common.EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }
        #endregion

        #region properties

        /// <summary>
        /// Lazily creates the asset DAL. It throws InvalidObjectException on first use if
        /// RequestInformation is null, because the DAL cannot be built without it.
        /// </summary>
        private Jallavik.Cms.BusinessObjects.Content.DAL.AssetManagerDal AssetManagerDal
        {
            get
            {
                if (_dalInstance == null)
                {
                    if (this.RequestInformation == null)
                    {
                        throw new InvalidObjectException("RequestInformation property must be set before using class.");
                    }
                    _dalInstance = new Jallavik.Cms.BusinessObjects.Content.DAL.AssetManagerDal(this.RequestInformation);
                }
                return _dalInstance;
            }
        }

        /// <summary>
        /// Same lazy pattern as AssetManagerDal, for the EkContent instance that Add, Update and
        /// Delete call.
        /// </summary>
        private Jallavik.Cms.Content.EkContent EkContentInstance
        {
            get
            {
                if (_ekContentInstance == null)
                {
                    if (RequestInformation == null)
                    {
                        throw new InvalidObjectException("RequestInformation property must be set before using class.");
                    }
                    _ekContentInstance = new Jallavik.Cms.Content.EkContent(RequestInformation);
                }
                return _ekContentInstance;
            }
        }

        /// <summary>
        /// Same lazy pattern, for the locale DAL that GetItem uses to resolve a content language.
        /// </summary>
        private LocaleDal CmsLocalizationDal
        {
            get
            {
                if (_dalLocalization == null)
                {
                    if (this.RequestInformation == null)
                    {
                        throw new InvalidObjectException("RequestInformation property must be set before using class.");
                    }
                    _dalLocalization = new LocaleDal(RequestInformation);
                }
                return _dalLocalization;
            }
        }

        #endregion

        #region public implementation

        /// <summary>
        /// Creates an asset, or a new language version of an existing one when asset.Id is
        /// non-zero. It fills defaults, validates, stores the file through EkContent, applies
        /// permission flags, then starts workflow. It returns the same object, with Id set from
        /// AddAsset when a file was given.
        /// </summary>
        public ContentAssetData Add(ContentAssetData asset)
        {
            Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
            try
            {
                // Attempting to set intelligent defaults
                SetOptionalProperties(asset);

                // validating various scenarios before making data active
                ValidateAssetData(asset);
                // Runs after the defaults are filled, so a missing title or a zero language is
                // already replaced before the generic content checks see it.
                ValidateDataObject<ContentBaseData>(asset);
                // Add-only rules: default asset type, an active language, and for a language
                // version, a matching file extension.
                ValidateAddRules(asset);

                // GoLive and EndDate take the raw strings when set; otherwise they fall back to
                // the string form of GoLiveDate and ExpireDate.
                var assetData = new Jallavik.Cms.AssetUpdateData()
                {
                    AssetId = asset.AssetId,
                    FileName = asset.AssetData.FileName,
                    Comment = asset.Comment,
                    GoLive = string.IsNullOrEmpty(asset.GoLive) ? asset.GoLiveDate.ToString() : asset.GoLive,
                    EndDate = string.IsNullOrEmpty(asset.EndDate) ? asset.ExpireDate.ToString() : asset.EndDate,
                    EndDateAction = asset.EndDateActionType,
                    LanguageId = asset.LanguageId,
                    Title = asset.Title,
                    Teaser = asset.Teaser,
                    FolderId = asset.FolderId,
                    ExternalTypeId = asset.ExternalTypeId,
                    ContentId = asset.Id,
                };

                // A null IsSearchable takes the folder's content-searchable setting. This must
                // happen before AddAsset, which casts it to bool.
                if (asset.IsSearchable == null)
                {
                    Organization.FolderManager fldMgr = new Organization.FolderManager(RequestInformation);
                    asset.IsSearchable = fldMgr.GetItem(asset.FolderId).IscontentSearchable;
                }

                // Copies each metadata entry's Text and Id (as TypeId) into the update record; a
                // null MetaData leaves the record's metadata unset.
                if (asset.MetaData != null)
                {
                    List<Jallavik.Cms.AssetUpdateMetaData> assetMetaDataList = new List<Jallavik.Cms.AssetUpdateMetaData>();

                    foreach (ContentMetaData md in asset.MetaData)
                    {
                        Jallavik.Cms.AssetUpdateMetaData metaData = new Jallavik.Cms.AssetUpdateMetaData();
                        metaData.Text = md.Text;
                        metaData.TypeId = md.Id;
                        assetMetaDataList.Add(metaData);
                    }

                    assetData.MetaData = assetMetaDataList.ToArray();
                }

                // AddAsset only runs when bytes were supplied. Its return value becomes asset.Id,
                // which the permission and workflow steps below use.
                if (asset.File != null)
                {
                    MemoryStream file = new MemoryStream(asset.File);
                    asset.Id = this.EkContentInstance.AddAsset(file, assetData, (bool)asset.IsSearchable);
                }

                // Keyed parameter bag shared by the inheritance and private-setting calls: the
                // item id plus RequestType "content".
                Microsoft.VisualBasic.Collection parameters = new Microsoft.VisualBasic.Collection();
                parameters.Add(asset.Id, "ItemID", null, null);
                parameters.Add("content", "RequestType", null, null);

                // A new item is only ever switched away from the defaults here. Inheritance is
                // disabled when not inherited, and privacy is enabled when private; the opposite
                // calls are never made on add.
                if (!asset.IsPermissionsInherited)
                {
                    EkContentInstance.DisableItemInheritancev2_0(parameters);
                }

                if (asset.IsPrivate)
                {
                    EkContentInstance.EnableItemPrivateSettingv2_0(parameters);
                }

                // The language passed is asset.LanguageId, as set by SetOptionalProperties.
                long workflowDefinitionId = this.GetAdvancedWorkflowDefinitionId(asset.Id, asset.FolderId, asset.LanguageId, this.EkContentInstance.RequestInformation);
                // A positive id means the item falls under a workflow definition. It is submitted
                // straight away with the "Approved" transition and the current user as approver,
                // marked as an asset update.
                if (workflowDefinitionId > 0)
                {
                    Jallavik.Cms.ContentWorkflow.ContentWorkflowManager.Submit(new Dictionary<string, object>
                    {
                        { "WorkflowDefinitionId", workflowDefinitionId },
                        { "ContentId", asset.Id },
                        { "FolderId", asset.FolderId },
                        { "Comment", "Submit" },
                        { "LanguageId", asset.LanguageId },
                        { "RequestInformation", this.EkContentInstance.RequestInformation },
                        { "ApproverId", this.EkContentInstance.RequestInformation.UserId },
                        { "TransitionName", "Approved" },
                        { "IsAssetUpdate", true }
                    });
                }

                return asset;
            }
            finally
            {
                Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Rejects any asset whose AssetData.Type is not the default asset type or whose ContType
        /// is non-zero, and any language whose Activated flag is 0.
        /// </summary>
        private void ValidateAddRules(ContentAssetData asset)
        {
            // type & contType validations are just to ensure limitation that Assets types must be defaulted as asset type and no funny contType to work.. proper ways of defining asset types to come
            if (asset.AssetData.Type != (int)EkEnumeration.AssetType.Default || asset.ContType != 0)
            {
                throw new Jallavik.Cms.Common.CmsException(GetMessage("new asset needs no type"));
            }

            // language visibility check
            if (Site.GetLanguageDataById(asset.LanguageId).Activated == 0)
            {
                throw new Jallavik.Cms.Common.CmsException("Given language id is invalid.");
            }

            // check if a new language pack item has to be added or completely a new one to be created
            if (asset.Id != 0)
            {
                var existingAsset = GetItem(asset.Id);
                if (null == existingAsset)
                {
                    throw new Jallavik.Cms.Common.CmsException("Given content id is invalid.");
                }
                if (existingAsset.LanguageId == asset.LanguageId)
                {
                    throw new Jallavik.Cms.Common.CmsException("Asset already exists for given language.");
                }
                // Takes the text after the last dot: "report.pdf" gives "pdf". With no dot,
                // LastIndexOf returns -1, the start becomes 0 and the whole file name is compared.
                string assetFpExtension = asset.AssetData.FileName.Substring(asset.AssetData.FileName.LastIndexOf('.') + 1);
                if (existingAsset.AssetData.FileExtension != assetFpExtension)
                {
                    throw new Jallavik.Cms.Common.CmsException("File uploaded is invalid type.");
                }
            }
        }

        /// <summary>
        /// Asks the workflow utilities for the workflow definition that the content inherits, given
        /// its id, folder and language; Add and Update treat only a value above 0 as a workflow to
        /// submit to.
        /// </summary>
        private long GetAdvancedWorkflowDefinitionId(long contentId, long folderId, int languageId, Jallavik.Cms.Common.EkRequestInformation requestInfo)
        {
            ContentWorkflow.ContentWorkflowUtilities utility = new ContentWorkflow.ContentWorkflowUtilities(requestInfo);
            return utility.GetInheritedWorkflowDefinitionId(contentId, folderId, languageId);
        }

        /// <summary>
        /// Updates an existing asset. It loads the stored version first, then builds an update
        /// record, writes the search flag, edits the asset with or without new bytes, and
        /// reconciles permission flags against the stored version before submitting to workflow.
        /// </summary>
        public ContentAssetData Update(ContentAssetData asset)
        {
            Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
            try
            {
                ValidateDataObject<ContentBaseData>(asset);

                // read the previous asset and make sure the uploaded file is of the same type
                var previousContentAssetData = CheckIfUpdatedFileIsTheSame(asset);

                // GoLive uses GoLiveDate when the GoLive string is empty, or when GoLiveDate is
                // set and differs from the stored one. With GoLive "x" and an unchanged date, "x"
                // is kept; when only the date changes, the date's string wins.
                var assetData = new Jallavik.Cms.AssetUpdateData()
                {
                    AssetId = asset.AssetId,
                    ContentId = asset.Id,
                    FileName = asset.AssetData.FileName,
                    Comment = asset.Comment,
                    GoLive = string.IsNullOrEmpty(asset.GoLive) || (asset.GoLiveDate.HasValue && asset.GoLiveDate != previousContentAssetData.GoLiveDate) ? asset.GoLiveDate.ToString() : asset.GoLive,
                    EndDate = string.IsNullOrEmpty(asset.EndDate) || asset.ExpireDate != previousContentAssetData.ExpireDate ? asset.ExpireDate.ToString() : asset.EndDate,
                    EndDateAction = asset.EndDateActionType,
                    LanguageId = asset.LanguageId,
                    Title = asset.Title,
                    Teaser = asset.Teaser,
                    FolderId = asset.FolderId,
                    ExternalTypeId = asset.ExternalTypeId,
                    TaxonomyTreeIds = GetAssignedTaxonomyIds(asset)
                };

                if (asset.IsSearchable == null)
                {
                    Organization.FolderManager fldMgr = new Organization.FolderManager(RequestInformation);
                    asset.IsSearchable = fldMgr.GetItem(asset.FolderId).IscontentSearchable;
                }

                // Always true at this point, because the block above fills a null value from the
                // folder.
                if(asset.IsSearchable != null)
                {
                    Microsoft.VisualBasic.Collection parameters = new Microsoft.VisualBasic.Collection();
                    parameters.Add(asset.Id, "ContentID", null, null);

                    // UpdateContentProperties takes the flag as 1 or 0, not as a bool.
                    if ((bool)asset.IsSearchable == true)
                    {
                        parameters.Add(1, "IsSearchable", null, null); // searchable
                    }
                    else
                    {
                        parameters.Add(0, "IsSearchable", null, null); // notsearchable
                    }

                    parameters.Add(false, "XmlInherited", null, null);

                    parameters.Add(0, "CollectionID", null, null);

                    // A new EkContent is built and stored in the cached field, so the
                    // EkContentInstance calls that follow use this same instance.
                    _ekContentInstance = new Jallavik.Cms.Content.EkContent(this.RequestInformation);
                    _ekContentInstance.UpdateContentProperties(parameters);
                }

                if (asset.MetaData != null)
                {
                    List<Jallavik.Cms.AssetUpdateMetaData> assetMetaDataList = new List<Jallavik.Cms.AssetUpdateMetaData>();

                    // Unlike Add, each metadata entry here also carries the content id.
                    foreach (ContentMetaData md in asset.MetaData)
                    {
                        Jallavik.Cms.AssetUpdateMetaData assetDataMD = new Jallavik.Cms.AssetUpdateMetaData();
                        assetDataMD.Text = md.Text;
                        assetDataMD.TypeId = md.Id;
                        assetDataMD.ContentId = asset.Id;
                        assetMetaDataList.Add(assetDataMD);
                    }

                    assetData.MetaData = assetMetaDataList.ToArray();
                }

                if (asset.File != null)
                {
                    // When new bytes are given, the content is checked out before EditAsset, and
                    // the stream is disposed once the edit returns.
                    using (MemoryStream fss = new MemoryStream(asset.File))
                    {
                        EkContentInstance.CheckContentOutv2_0(asset.Id);
                        EkContentInstance.EditAsset(fss, assetData);
                    }
                }
                else
                {
                    // With no new file, EditAsset gets a null stream and only the update record.
                    EkContentInstance.EditAsset(null, assetData);
                }

                Microsoft.VisualBasic.Collection Parameters = new Microsoft.VisualBasic.Collection();
                Parameters.Add(asset.Id, "ItemID", null, null);
                Parameters.Add("content", "RequestType", null, null);

                // True when the inheritance setting differs from the stored version; inheritance
                // is only switched when it actually changed.
                bool inheritChanged = !(previousContentAssetData.IsPermissionsInherited == asset.IsPermissionsInherited);

                // Inherited now and not before: inheritance is turned back on and the private
                // setting is not touched. Inherited and unchanged: nothing is called.
                if (inheritChanged && asset.IsPermissionsInherited)
                {
                    EkContentInstance.EnableItemInheritancev2_0(Parameters);
                }
                else if (!asset.IsPermissionsInherited)
                {
                    if (inheritChanged)
                    {
                        EkContentInstance.DisableItemInheritancev2_0(Parameters);
                    }

                    if (asset.IsPrivate)
                    {
                        EkContentInstance.EnableItemPrivateSettingv2_0(Parameters);
                    }
                    else
                    {
                        EkContentInstance.DisableItemPrivateSettingv2_0(Parameters);
                    }
                }

                // Unlike Add, the workflow lookup and submission use the request's ContentLanguage
                // rather than asset.LanguageId.
                long workflowDefinitionId = this.GetAdvancedWorkflowDefinitionId(asset.Id, asset.FolderId, this.EkContentInstance.RequestInformation.ContentLanguage, this.EkContentInstance.RequestInformation);
                if (workflowDefinitionId > 0)
                {
                    Jallavik.Cms.ContentWorkflow.ContentWorkflowManager.Submit(new Dictionary<string, object>
                    {
                        { "WorkflowDefinitionId", workflowDefinitionId },
                        { "ContentId", asset.Id },
                        { "FolderId", asset.FolderId },
                        { "Comment", "Submit" },
                        { "LanguageId", this.EkContentInstance.RequestInformation.ContentLanguage },
                        { "RequestInformation", this.EkContentInstance.RequestInformation },
                        { "ApproverId", this.EkContentInstance.RequestInformation.UserId },
                        { "TransitionName", "Approved" },
                        { "IsAssetUpdate", true }
                    });
                }

                return asset;
            }
            finally
            {
                Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Forwards straight to EkContent's DeleteContent for the given id.
        /// </summary>
        public void Delete(long id)
        {
            Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
            try
            {
                EkContentInstance.DeleteContent(id);
            }
            finally
            {
                Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Reads one asset by id in the language the locale DAL resolves for it from the request's
        /// content language. It returns the first match, or null when nothing matches. Metadata is
        /// filled only when returnMetadata is true.
        /// </summary>
        public ContentAssetData GetItem(long id, bool returnMetadata = false)
        {
            Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
            try
            {
                var criteria = new Jallavik.Cms.Content.AssetCriteria();
                criteria.ReturnMetadata = returnMetadata;
                criteria.AddFilter(AssetProperty.Id, Common.CriteriaFilterOperator.EqualTo, id);
                var langId = CmsLocalizationDal.GetContentLanguage(id, RequestInformation.ContentLanguage);
                criteria.AddFilter(AssetProperty.LanguageId, Common.CriteriaFilterOperator.EqualTo, langId);
                var assetcollection = GetList(criteria);
                if (null != assetcollection && assetcollection.Count > 0)
                {
                    return assetcollection[0];
                }
                return null;
            }
            finally
            {
                Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Queries the asset DAL. When the criteria ask for metadata and the result is not null,
        /// each item's MetaData is filled by a further query per asset.
        /// </summary>
        public List<ContentAssetData> GetList(AssetCriteria criteria)
        {
            Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
            try
            {
                var assetDataCollection = AssetManagerDal.GetList(criteria);

                //fill up all the remaining add in properties if metadata is also required
                if (null != assetDataCollection && criteria.ReturnMetadata)
                {
                    assetDataCollection.ForEach(m => FillAssetProperties(m));
                }

                return assetDataCollection;
            }
            finally
            {
                Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Explicit interface member. The ref parameter is never reassigned; it simply delegates to
        /// GetList.
        /// </summary>
        List<ContentAssetData> Jallavik.Cms.Content.IAssetManager.GetListRef(ref AssetCriteria criteria)
        {
            return GetList(criteria);
        }
        #endregion

        #region private

        /// <summary>
        /// Requires AssetData with a non-empty FileName. Add calls it after SetOptionalProperties,
        /// which can copy that name into Title.
        /// </summary>
        private void ValidateAssetData(Jallavik.Cms.Content.ContentAssetData contentassetdata)
        {
            if (null == contentassetdata.AssetData || String.IsNullOrEmpty(contentassetdata.AssetData.FileName))
            {
                throw new Jallavik.Cms.Common.CmsException(GetMessage("asset data fail"));
            }
        }

        /// <summary>
        /// Fills defaults in place. An empty title takes the file name. For language, with default
        /// 10 and request language 20, a non-zero asset language becomes 20. When both request
        /// values are 10, an asset language of 30 instead changes the request's ContentLanguage to
        /// 30. A zero language always becomes the default.
        /// </summary>
        private void SetOptionalProperties(ContentAssetData asset)
        {
            // default title to filename
            if (string.IsNullOrEmpty(asset.Title) && (null != asset.AssetData))
            {
                asset.Title = asset.AssetData.FileName;
            }

            // default content language id
            if (asset.LanguageId == 0)
            {
                asset.LanguageId = RequestInformation.DefaultContentLanguage;
            }
            else if (RequestInformation.DefaultContentLanguage != RequestInformation.ContentLanguage)
            {
                asset.LanguageId = RequestInformation.ContentLanguage;
            }
            else if (RequestInformation.DefaultContentLanguage != asset.LanguageId)
            {
                RequestInformation.ContentLanguage = asset.LanguageId;
            }
        }

        /// <summary>
        /// Replaces asset.MetaData with the entries from the content metadata list whose ObjectType
        /// is the content type. Each keyed VB collection row is converted field by field.
        /// </summary>
        private void FillAssetProperties(Jallavik.Cms.Content.ContentAssetData asset)
        {
            var metadataCollection = new List<ContentMetaData>();
            var assetMetaData = this.Content.GetContentMetadataList(asset.Id, false);

            foreach (Microsoft.VisualBasic.Collection md in assetMetaData)
            {
                if (Convert.ToInt32(md["ObjectType"]) == (int)EkEnumeration.MetadataApplicableType.Content)
                {
                    ContentMetaData metadata = new ContentMetaData();
                    metadata.Id = Convert.ToInt64(md["MetaTypeID"]);
                    metadata.Name = md["MetaTypeName"].ToString();
                    metadata.Language = Convert.ToInt32(md["MetaLanguage"]);
                    metadata.Required = Convert.ToBoolean(md["MetaRequired"]);
                    metadata.TagType = Convert.ToInt32(md["MetaTagType"]);
                    metadata.Text = md["MetaText"].ToString();
                    metadata.MetaDisplayEE = Convert.ToBoolean(md["MetaDisplayEE"]);
                    metadataCollection.Add(metadata);
                }
            }

            asset.MetaData = metadataCollection.ToArray();
        }

        /// <summary>
        /// Both the not-found and the extension-mismatch cases throw a plain Exception with a
        /// localized message. Extensions are compared through AssetData.FileExtension, not parsed
        /// from the file name.
        /// </summary>
        private ContentAssetData CheckIfUpdatedFileIsTheSame(ContentAssetData asset)
        {
            var previousContentAssetData = GetItem(asset.Id);
            //check if previous asset exist
            if (previousContentAssetData == null)
            {
                throw (new Exception(GetMessage("Previous asset does not exist")));
            }
            //check for file extensions
            if (previousContentAssetData.AssetData.FileExtension != asset.AssetData.FileExtension)
            {
                throw new Exception(GetMessage("assetdata type do not match"));
            }
            return previousContentAssetData;
        }

        /// <summary>
        /// Collects the TaxonomyId of each taxonomy item that matches the filters below for this
        /// asset.
        /// </summary>
        string GetAssignedTaxonomyIds(ContentAssetData asset)
        {
            string taxidlist = string.Empty;
            BusinessObjects.Organization.TaxonomyItemManager manager = new Organization.TaxonomyItemManager(this.RequestInformation);
            Jallavik.Cms.Organization.TaxonomyItemCriteria criteria = new Jallavik.Cms.Organization.TaxonomyItemCriteria();
            criteria.AddFilter(Jallavik.Cms.Organization.TaxonomyItemProperty.ContentId, CriteriaFilterOperator.EqualTo, asset.Id);
            criteria.AddFilter(Jallavik.Cms.Organization.TaxonomyItemProperty.ContentLanguage, CriteriaFilterOperator.EqualTo, asset.LanguageId);
            criteria.AddFilter(Jallavik.Cms.Organization.TaxonomyItemProperty.Status, CriteriaFilterOperator.EqualTo, asset.LanguageId);
            List<Cms.TaxonomyItemData> assignedIds = manager.GetList(criteria);
            // Appends each id followed by a comma, so ids 5 and 9 give "5,9,". With no matches the
            // result stays the empty string.
            if (assignedIds.Any())
            {
                assignedIds.ForEach(new Action<Cms.TaxonomyItemData>
                    (s =>
                        taxidlist = taxidlist + s.TaxonomyId + ","
                ));
            }
            return taxidlist;
        }
        #endregion
    }
}
