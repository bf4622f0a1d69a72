/*
 * Keeps content aliases in step with content add, publish, delete, copy, move and expiry. Every
 * manager here is created from getRequestInfo, which fetches the current request information and
 * sets its user and caller to the internal admin id. Add and copy assign the item to its folder's
 * alias source when both global and folder aliasing are on. Publish and move need only the global
 * switch, while delete and archive run without reading the settings.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.ObjectStrategies.Interfaces.UrlAliasing;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;

namespace Jallavik.Cms.Settings.UrlAliasing.Strategies
{
    public class ContentAliasStrategy : ContentStrategy
    {
        #region support private methods 

        /// <summary>
        /// Called afresh for each manager. It changes the object returned by the provider and
        /// resets UniqueId to 0 before handing it back.
        /// </summary>
        private EkRequestInformation getRequestInfo()
        {
            EkRequestInformation requestInfo = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
            // need to do this because the requestInformation object caches user information. 
            requestInfo.UserId = EkConstants.InternalAdmin;
            requestInfo.CallerId = EkConstants.InternalAdmin;
            requestInfo.UniqueId = 0;
            return requestInfo;
        }
        #endregion

        #region events

        #region add

        public override void OnAfterAddContent(ContentData contentData, CmsEventArgs eventArgs)
        {
            IAliasSettingsManager aliasSettingsManager = ObjectFactory.GetAliasSettingsManager(getRequestInfo());

            AliasSettings aliasSettings = aliasSettingsManager.Get();

            // Both switches are required. With folder aliasing off, neither the generator nor the
            // base add handler runs.
            if (aliasSettings.IsAliasingEnabled && aliasSettings.IsFolderAliasingEnabled)
            {
                // Fire an event to UrlAlaisigXml
                IAliasGenerator aliasGenerator = ObjectFactory.GetAliasGenerator(getRequestInfo());
                aliasGenerator.AssignedToSource(contentData.FolderId, EkEnumeration.AliasRuleType.Folder, contentData.Id, contentData.LanguageId);
                base.OnAfterAddContent(contentData, eventArgs);
            }
        }
        #endregion
        #region publish
        /// <summary>
        /// Alerts the generator first and then updates the content template for aliases, both with
        /// the item's own language. The base handler runs only when global aliasing is on.
        /// </summary>
        public override void OnAfterPublishContent(ContentData contentData, CmsEventArgs eventArgs)
        {

            IAliasSettingsManager aliasSettingsManager = ObjectFactory.GetAliasSettingsManager(getRequestInfo());

            AliasSettings aliasSettings = aliasSettingsManager.Get();

            if (aliasSettings.IsAliasingEnabled)
            {
                // Fire an event to UrlAlaisigXml
                IAliasGenerator aliasGenerator = ObjectFactory.GetAliasGenerator(getRequestInfo());
                // Alert alias generator
                aliasGenerator.TargetModifed(contentData.Id, contentData.LanguageId, EkEnumeration.TargetType.EkItem);
                // update content block to make sure published alias is used if content takes preference. 
                aliasGenerator.UpdateContentTemplateForAliases(contentData.Id, contentData.LanguageId);
                base.OnAfterPublishContent(contentData, eventArgs);
            }
        }
        #endregion

        #region delete

        public override void OnAfterDeleteContent(long id, CmsEventArgs eventArgs)
        {
            EkRequestInformation requestInfo = getRequestInfo();

            IAliasSettingsManager aliasSettingsManager = ObjectFactory.GetAliasSettingsManager(requestInfo);

            AliasSettings aliasSettings = aliasSettingsManager.Get();

            IAliasGenerator aliasGenerator = ObjectFactory.GetAliasGenerator(getRequestInfo());
            // Runs regardless of the alias settings. Because only the id is passed, it uses the
            // request's ContentLanguage, which getRequestInfo leaves unchanged.
            aliasGenerator.Delete(id, EkEnumeration.TargetType.EkItem,requestInfo.ContentLanguage);
        }
        #endregion

        #region copy
        public override void OnAfterCopyContent(long id, long newid, CmsEventArgs eventArgs)
        {
            IAliasSettingsManager aliasSettingsManager = ObjectFactory.GetAliasSettingsManager(getRequestInfo());

            AliasSettings aliasSettings = aliasSettingsManager.Get();

            if (aliasSettings.IsAliasingEnabled && aliasSettings.IsFolderAliasingEnabled)
            {
                // Fire an event to UrlAlaisigXml
                IContentManager contentManager = ObjectFactory.GetContent(getRequestInfo());
                // turn on preview mode.
                contentManager.RequestInformation.PreviewMode = true;
                // The new id is loaded, not the source id, so the alias is assigned using the
                // copy's FolderId and LanguageId.
                ContentData dataToUse = contentManager.GetItem(newid, false);
                IAliasGenerator aliasGenerator = ObjectFactory.GetAliasGenerator(getRequestInfo());
                aliasGenerator.AssignedToSource(dataToUse.FolderId, EkEnumeration.AliasRuleType.Folder, newid,
                    dataToUse.LanguageId);
            }
        }
		/// <summary>
		/// For a language-specific copy, the content language is switched to languageid before
		/// loading the copy, so that language version is read. The user's language is put back
		/// after the alias is assigned. Example: an editor working in language 1 who copies into
		/// language 2 loads item newid in language 2, assigns it, and then language 1 is restored.
		/// </summary>
		public override void OnAfterCopyContent(long id, long newid, int languageid, CmsEventArgs eventArgs)
		{
			IAliasSettingsManager aliasSettingsManager = ObjectFactory.GetAliasSettingsManager(getRequestInfo());

			AliasSettings aliasSettings = aliasSettingsManager.Get();

			if (aliasSettings.IsAliasingEnabled && aliasSettings.IsFolderAliasingEnabled)
			{
				// Fire an event to UrlAlaisigXml
				IContentManager contentManager = ObjectFactory.GetContent(getRequestInfo());

				int userLanguage = contentManager.RequestInformation.ContentLanguage;
				// temporarily set request information to the new language
				contentManager.RequestInformation.ContentLanguage = languageid;
				// temporarily turn on preview mode.
				contentManager.RequestInformation.PreviewMode = true;
				ContentData dataToUse = contentManager.GetItem(newid, false);
				IAliasGenerator aliasGenerator = ObjectFactory.GetAliasGenerator(getRequestInfo());
				aliasGenerator.AssignedToSource(dataToUse.FolderId, EkEnumeration.AliasRuleType.Folder, newid,
					dataToUse.LanguageId);
				// Set it back to the way it was.
				contentManager.RequestInformation.ContentLanguage = userLanguage;
			}
		}
        #endregion

        public override void OnAfterMoveContent(long id, CmsEventArgs eventArgs)
        {
            IAliasSettingsManager aliasSettingsManager = ObjectFactory.GetAliasSettingsManager(getRequestInfo());
            AliasSettings aliasSettings = aliasSettingsManager.Get();

            if (aliasSettings.IsAliasingEnabled)
            {

                // Fire an event to UrlAlaisigXml
                IContentManager contentManager = ObjectFactory.GetContent(getRequestInfo());
                // The moved item is reloaded by id to get its language. SourceReassigned is then
                // called once for each enabled type among Folder, Taxonomy and Custom, in that
                // order. Example: with folder and manual aliasing on, two calls are made, Folder
                // then Custom. The User and Group switches are not consulted.
                ContentData dataToUse = contentManager.GetItem(id, false);
                IAliasGenerator aliasGenerator = ObjectFactory.GetAliasGenerator(getRequestInfo());
                // folder source has been re-assigned. 
                if (aliasSettings.IsFolderAliasingEnabled)
                {
                    aliasGenerator.SourceReassigned(EkEnumeration.AliasRuleType.Folder, id, dataToUse.LanguageId);
                }
                // taxonomy source has been re-assigned. 
                if (aliasSettings.IsTaxonomyAliasingEnabled)
                {
                    aliasGenerator.SourceReassigned(EkEnumeration.AliasRuleType.Taxonomy, id, dataToUse.LanguageId);
                }
                // custom (manual) source has been re-assigned. 
                if (aliasSettings.IsManualAliasingEnabled)
                {
                    aliasGenerator.SourceReassigned(EkEnumeration.AliasRuleType.Custom, id, dataToUse.LanguageId);
                }
            }
        }

        /// <summary>
        /// Only the Expire end-date action updates aliases, and other actions return without doing
        /// any work. The alias settings are not read here, and the null check skips the update when
        /// no alias manager is returned.
        /// </summary>
        public override void OnAfterContentArchive(ContentData contentData, CmsEventArgs eventArgs)
        {
            // if this action is expire (as opposed to GoToThisContent) and the alias manager exists
            if (contentData.EndDateActionType == EkEnumeration.CMSEndDateAction.Expire)
            {
                EkRequestInformation requestInfo = getRequestInfo();
                IAliasManager aliasManager = ObjectFactory.GetAliasManager(requestInfo);
                if (aliasManager != null)
                {
                    aliasManager.UpdateAliasForContentExpire(contentData.Id, contentData.LanguageId, false);
                }
            }
        }
        #endregion
    }
}
