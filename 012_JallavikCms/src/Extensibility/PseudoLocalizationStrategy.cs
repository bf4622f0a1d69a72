/*
 * Extension point for pseudo-localization: an override of PseudoLocalize rewrites the content
 * string in place for the locale in the event args. The base method is empty, leaving content
 * unchanged.
 */
using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Localization;

namespace Jallavik.Cms.Extensibility
{
    public abstract class PseudoLocalizationStrategy : StrategyBase
    {
        /// <summary>
        /// Carries a single locale rather than a source and target pair; its properties are set
        /// only by the constructor, and the object id goes to CmsEventArgs.
        /// </summary>
        public class PseudoLocalizationEventArgs : CmsEventArgs
        {
            public PseudoLocalizationEventArgs(LocaleData locale, LocalizableCmsObjectType objectType, long objectId, EkRequestInformation requestInformation) : base(objectId, requestInformation)
            {
                this.Locale = locale;
                this.ObjectType = objectType;
            }

            public LocaleData Locale { get; private set; }

            public LocalizableCmsObjectType ObjectType { get; private set; }
        }

        public PseudoLocalizationStrategy()
        { }

        /// <summary>
        /// Occurs when a content item will be pseudo localized.
        /// </summary>
        public virtual void PseudoLocalize(ref string content, PseudoLocalizationEventArgs eventArgs)
        { }
    }
}
