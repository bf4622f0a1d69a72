/*
 * After content is added or updated, starts a pseudo-localization export of that content into
 * every enabled locale whose XmlLang contains "-x-pseudo"; deletions are only logged. Content is
 * exported only when its localization state counts as a source state and it is not already in one
 * of those pseudo languages. The managers and the pseudo locale list are created on first use and
 * kept on the instance.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Localization;
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.BusinessObjects.Localization
{
    public class AutoPseudoLocalize : ContentStrategy
    {
        private ILocaleManager localeMgr;
        private ILocalizationManager l10nMgr;
        private ILocalizationObject l10nObj;
        private List<LocaleData> pseudoLocales;
        private List<int> languageIds;

        public override void OnAfterAddContent(ContentData contentData, CmsEventArgs eventArgs)
        {
            PseudoLocalize(contentData, eventArgs);
        }

        public override void OnAfterDeleteContent(long id, CmsEventArgs eventArgs)
        {
            Log.WriteInfo("AutoPseudoLocalize.OnAfterDeleteContent ID: " + id);
        }

        public override void OnAfterUpdateContent(ContentData contentData, CmsEventArgs eventArgs)
        {
            PseudoLocalize(contentData, eventArgs);
        }

        private void PseudoLocalize(ContentData contentData, CmsEventArgs eventArgs)
        {
            if (l10nObj == null)
                l10nObj = ObjectFactory.GetLocalizationObject(eventArgs.RequestInformation);
            // Only content whose localization state reports IsSourceState is exported; anything
            // else returns here before any locale lookup.
            if (!l10nObj.GetContentLocalizationState(contentData.Id, contentData).IsSourceState())
                return;

            if (localeMgr == null)
                localeMgr = ObjectFactory.GetLocaleManager(eventArgs.RequestInformation);
            // pseudoLocales is kept alongside languageIds because the later FindLocale check needs
            // the full locale records, not just their ids. Both lists are built once per instance.
            if (languageIds == null)
            {
                pseudoLocales = localeMgr.GetEnabledLocales();
                pseudoLocales = pseudoLocales.FindAll(d => d.XmlLang.Contains("-x-pseudo")); // find-in-list predicate lambda function
                languageIds = pseudoLocales.ConvertAll(d => d.Id); // convert-list-to-list lambda function
            }
            // With no pseudo locales enabled there is nothing to export.
            if (0 == languageIds.Count)
                return;

            // ignore content in pseudo language
            if (null != localeMgr.FindLocale(pseudoLocales, contentData.LanguageId))
                return;

            Log.WriteInfo("AutoPseudoLocalize ID: " + contentData.Id);
            LocalizableCmsObjectType objectType = LocalizableCmsObjectType.Content;
            // Asset content types are exported as Asset objects; all other content goes out as
            // Content.
            if (Jallavik.Cms.Common.EkConstants.IsAssetContentType(contentData.ContType, true))
                objectType = LocalizableCmsObjectType.Asset;
            // The job starts from the content's own language, targets all pseudo languages for
            // this one item, and is flagged for pseudo-localization rather than translation.
            LocalizationExportJob job = new LocalizationExportJob("Automatic Pseudo Localization");
            job.SourceLanguageId = contentData.LanguageId;
            job.XliffVersion = eventArgs.RequestInformation.XliffVersion;
            job.AddItem(objectType, contentData.Id, languageIds);
            job.PseudoLocalize = true;

            if (l10nMgr == null)
                l10nMgr = ObjectFactory.GetLocalizationManager(eventArgs.RequestInformation);
            l10nMgr.StartExportForTranslation(job);
        }
    }
}
