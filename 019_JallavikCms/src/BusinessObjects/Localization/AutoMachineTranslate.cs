/*
 * Reacts to a localization object reaching the Ready state by starting a machine-translation
 * export of that object into every enabled locale whose XmlLang contains "-x-mt". The locale and
 * localization managers and the target language list are fetched on first use and reused for later
 * events on the same instance. Other states are ignored.
 */
using Jallavik.Cms;
using Jallavik.Cms.Content;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Localization;
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.BusinessObjects.Localization
{
    public class AutoMachineTranslate : LocalizationObjectStrategy
    {
        private ILocaleManager localeMgr;
        private List<int> languageIds;
        private ILocalizationManager l10nMgr;

        public override void OnAfterMarkState(LocalizationState state, LocalizationObjectStrategy.LocalizationObjectEventArgs eventArgs)
        {
            if (state == LocalizationState.Ready)
            {
                if (localeMgr == null)
                    localeMgr = ObjectFactory.GetLocaleManager(eventArgs.RequestInformation);

                // The target list is built only once per instance, so locales enabled afterwards
                // are not picked up by this instance.
                if (languageIds == null)
                {
                    List<LocaleData> locales = localeMgr.GetEnabledLocales();
                    locales = locales.FindAll(d => d.XmlLang.Contains("-x-mt")); // find-in-list predicate lambda function
                    languageIds = locales.ConvertAll(d => d.Id); // convert-list-to-list lambda function
                }
                // With no machine-translation locales there is nothing to export.
                if (0 == languageIds.Count)
                    return;

                Log.WriteInfo("AutoMachineTranslate LocalizationState.Ready ID: " + eventArgs.ObjectId);
                // The job starts from the object's own language and targets every
                // machine-translation locale for this single item.
                LocalizationExportJob job = new LocalizationExportJob("Automatic Machine Translation");
                job.SourceLanguageId = eventArgs.ObjectLanguage;
                job.XliffVersion = eventArgs.RequestInformation.XliffVersion;
                job.AddItem(eventArgs.ObjectType, eventArgs.ObjectId, languageIds);
                job.MachineTranslate = true;

                if (l10nMgr == null)
                    l10nMgr = ObjectFactory.GetLocalizationManager(eventArgs.RequestInformation);
                l10nMgr.StartExportForTranslation(job);
            }
        }
    }
}
