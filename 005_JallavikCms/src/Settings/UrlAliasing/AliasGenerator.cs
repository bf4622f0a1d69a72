/*
 * Routes URL alias change events to per-type data access objects, choosing one by the alias rule
 * type or target type passed in. Each data access object is created on first use with this
 * object's request information and then reused by every later call on the same instance. Rule or
 * target types that a method's switch does not list are ignored without error. SourceModified goes
 * through the three-argument TriggerFullRebuild. UpdateContentTemplateForAliases is the only
 * method that also invalidates a cache segment.
 */
using System;

using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Settings.UrlAliasing.Dal;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;

namespace Jallavik.Cms.Settings.UrlAliasing
{
    /// <summary>
    /// Provides API access to the url aliasing mapping data
    /// </summary>
    public class AliasGenerator : CmsBusinessObject, IAliasGenerator
    {
        /// <summary>
        /// Private, so code outside the class must build an instance through the public constructor
        /// with request information.
        /// </summary>
        private AliasGenerator()
        {
        }

        public AliasGenerator(EkRequestInformation requestInformation) : base(requestInformation)
        {
        }

        /// <summary>
        /// Creates the alias mapping data access object on first read and returns the stored one
        /// afterwards; the taxonomy, folder, user and group properties below follow the same
        /// pattern.
        /// </summary>
        private AliasMappingDal AliasDal
        {
            get
            {
                if (_mappingDal == null)
                {
                    _mappingDal = new AliasMappingDal(RequestInformation);
                }
                return _mappingDal;
            }
        }

        private AliasMappingDal _mappingDal;     

        private TaxonomyAliasDal TaxonomyAliasDal
        {
            get
            {
                if (_taxonomyAliasDal == null)
                {
                    _taxonomyAliasDal = new TaxonomyAliasDal(RequestInformation);
                }
                return _taxonomyAliasDal;
            }
        }

        private TaxonomyAliasDal _taxonomyAliasDal;

        private FolderAliasDal FolderAliasDal
        {
            get
            {
                if (_folderAliasDal == null)
                {
                    _folderAliasDal = new FolderAliasDal(RequestInformation);
                }
                return _folderAliasDal;
            }
        }

        private FolderAliasDal _folderAliasDal;

        private UserAliasDal UserAliasDal
        {
            get
            {
                if (_userAliasDal == null)
                {
                    _userAliasDal = new UserAliasDal(RequestInformation);
                }
                return _userAliasDal;
            }
        }

        private UserAliasDal _userAliasDal;

        private GroupAliasDal GroupAliasDal
        {
            get
            {
                if (_groupAliasDal == null)
                {
                    _groupAliasDal = new GroupAliasDal(RequestInformation);
                }
                return _groupAliasDal;
            }
        }

        private GroupAliasDal _groupAliasDal;

        /// <summary>
        /// Only Taxonomy and Folder sources are handled, and any other rule type does nothing. The
        /// folder call receives just the source id, so languageId plays no part in that branch.
        /// </summary>
        public void SourceDeleted(long sourceId, int languageId, EkEnumeration.AliasRuleType sourceType)
        {
            switch (sourceType)
            {
                case EkEnumeration.AliasRuleType.Taxonomy:
                    TaxonomyAliasDal.RemoveTaxonomyAliases(sourceId, languageId);
                    break;
                case EkEnumeration.AliasRuleType.Folder:
                    FolderAliasDal.RemoveFolderAliases(sourceId);
                    break;
            }
        }

        /// <summary>
        /// Updates the stored template of the content's aliases first, then drops the matching
        /// cached alias data so later reads do not return the old template.
        /// </summary>
        public void UpdateContentTemplateForAliases(long contentId, int languageId)
        {
            AliasDal.UpdateContentTemplateForAliases(contentId, languageId);

            Jallavik.Cms.Caching.ICacheManager cacheManager = Jallavik.Cms.ObjectFactory.GetCacheManager();
            // For example, contentId 42 and languageId 1033 invalidate
            // "Segment:Jallavik:UrlAliasing:AliasData:ObjectId:42:ObjectType:Content:LanguageID:1033",
            // because the enum value is concatenated by its name. Ids of zero or below skip
            // invalidation.
            if (contentId > 0)
            {
                // Clear cache for content.
                cacheManager.InvalidateCacheSegment("Segment:Jallavik:UrlAliasing:AliasData:ObjectId:" + contentId + ":ObjectType:" + EkEnumeration.TargetType.Content + ":LanguageID:" + languageId);
            }
        }


        /// <summary>
        /// Only forwards to TriggerFullRebuild, so only Taxonomy and Folder sources are rebuilt
        /// here. The parameter order matches that overload, not SourceDeleted.
        /// </summary>
        public void SourceModified(long sourceId, EkEnumeration.AliasRuleType sourceType, int languageId)
        {
            TriggerFullRebuild(sourceId, sourceType, languageId);
        }

        /// <summary>
        /// For Taxonomy and Folder, targetId is the content that gets aliases under sourceId. For
        /// User and Group, only targetId is passed on, and sourceId and languageId are not used.
        /// </summary>
        public void AssignedToSource(long sourceId, EkEnumeration.AliasRuleType sourceType, long targetId, int languageId)
        {
            switch (sourceType)
            {
                case EkEnumeration.AliasRuleType.Taxonomy:
                    TaxonomyAliasDal.GenerateTaxonomyAliasesForContent(targetId, languageId, sourceId);
                    break;
                case EkEnumeration.AliasRuleType.Folder:
                    FolderAliasDal.GenerateFolderAliasesForContent(targetId, languageId, sourceId);
                    break;
                case EkEnumeration.AliasRuleType.User:
                    UserAliasDal.GenerateAliasesForUser(targetId);
                    break;
                case EkEnumeration.AliasRuleType.Group:
                    GroupAliasDal.GenerateAliasesForGroup(targetId);
                    break;
            }
        }

        /// <summary>
        /// The Manual case passes only targetId, so languageId has no effect on manual aliases.
        /// </summary>
        public void SourceReassigned(EkEnumeration.AliasRuleType sourceType, long targetId, int languageId)
        {
            switch (sourceType)
            {
                case EkEnumeration.AliasRuleType.Taxonomy:
                    TaxonomyAliasDal.RegenerateAliases(targetId, languageId);
                    break;
                case EkEnumeration.AliasRuleType.Folder:
                    FolderAliasDal.RegenerateAliases(targetId, languageId);
                    break;
                case EkEnumeration.AliasRuleType.Manual:
                    AliasDal.UpdateFolderIdForManualAliases(targetId);
                    break;
            }
        }

        /// <summary>
        /// Only a Taxonomy source removes aliases here; other rule types leave existing aliases in
        /// place.
        /// </summary>
        public void RemovedFromSource(long sourceId, EkEnumeration.AliasRuleType sourceType, long targetId, int languageId)
        {
            switch (sourceType)
            {
                case EkEnumeration.AliasRuleType.Taxonomy:
                    TaxonomyAliasDal.RemoveTaxonomyAliasesForContent(targetId, languageId, sourceId);
                    break;
            }
        }

        /// <summary>
        /// A content change regenerates both its folder aliases and its taxonomy aliases, folder
        /// first. User and Group targets update instead of regenerate, and languageId is not passed
        /// for them.
        /// </summary>
        public void TargetModifed(long targetId, int languageId, EkEnumeration.TargetType targetType)
        {
            switch (targetType)
            {
                case EkEnumeration.TargetType.Content:
                    FolderAliasDal.RegenerateAliases(targetId, languageId);
                    TaxonomyAliasDal.RegenerateAliases(targetId, languageId);
                    break;
                case EkEnumeration.TargetType.User:
                    UserAliasDal.UpdateAliasesForUser(targetId);
                    break;
                case EkEnumeration.TargetType.Group:
                    GroupAliasDal.UpdateAliasesForGroup(targetId);
                    break;
            }
        }

        /// <summary>
        /// Unlike the three-argument overload, this one also covers User and Group. Taxonomy uses
        /// the rule's SourceId and LanguageId, while Folder, User and Group pass the rule's own Id.
        /// </summary>
        public void TriggerFullRebuild(AliasRuleData data)
        {
            switch (data.Type)
            {
                case EkEnumeration.AliasRuleType.Taxonomy:
                    TaxonomyAliasDal.CreateTaxonomyAliases(data.SourceId, data.LanguageId);
                    break;
                case EkEnumeration.AliasRuleType.Folder:
                    FolderAliasDal.GenerateFolderAliasesForConfiguration(data.Id);
                    break;
                case EkEnumeration.AliasRuleType.User:
                    UserAliasDal.GenerateAliasesForConfiguration(data.Id);
                    break;
                case EkEnumeration.AliasRuleType.Group:
                    GroupAliasDal.GenerateAliasesForConfiguration(data.Id);
                    break;
            }
        }

        /// <summary>
        /// Taxonomy and Folder only; the folder rebuild receives just sourceId.
        /// </summary>
        public void TriggerFullRebuild(long sourceId, EkEnumeration.AliasRuleType sourceType, int languageId)
        {
            switch (sourceType)
            {
                case EkEnumeration.AliasRuleType.Taxonomy:
                    TaxonomyAliasDal.CreateTaxonomyAliases(sourceId, languageId);
                    break;
                case EkEnumeration.AliasRuleType.Folder:
                    FolderAliasDal.CreateFolderAliases(sourceId);
                    break;
            }
        }

        /// <summary>
        /// Removes stored aliases of the target, but unlike UpdateContentTemplateForAliases it
        /// invalidates no cache segment.
        /// </summary>
        public void Delete(long targetId, EkEnumeration.TargetType type, int languageId)
        {
            AliasDal.DeleteAliases(targetId, type, languageId);
        }


        public void UpdateSiteIdForAliasMove(long folderId)
        {
            AliasDal.UpdateSiteIdForAliasMove(folderId);
        }
    }
}
