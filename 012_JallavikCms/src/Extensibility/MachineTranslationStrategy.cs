/*
 * Extension point for machine translation: a subclass overrides Translate to rewrite the content
 * string in place, using the locales and object type carried by the nested event-args class. The
 * base Translate is empty, so content comes back unchanged unless an override assigns to it.
 */
using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Localization;

namespace Jallavik.Cms.Extensibility
{
    public abstract class MachineTranslationStrategy : StrategyBase
    {
        /// <summary>
        /// The locale and object-type properties have private setters, so they are fixed at
        /// construction; the object id goes to the CmsEventArgs base.
        /// </summary>
        public class MachineTranslationEventArgs : CmsEventArgs
        {
            public MachineTranslationEventArgs(LocaleData sourceLocale, LocaleData targetLocale, LocalizableCmsObjectType objectType, long objectId, EkRequestInformation requestInformation) : base(objectId, requestInformation)
            {
                this.SourceLocale = sourceLocale;
                this.TargetLocale = targetLocale;
                this.ObjectType = objectType;
            }

            public LocaleData SourceLocale { get; private set; }

            public LocaleData TargetLocale { get; private set; }

            public LocalizableCmsObjectType ObjectType { get; private set; }

        }

        public MachineTranslationStrategy()
        { }

        /// <summary>
        /// Occurs when a translation request is made.
        /// </summary>
        public virtual void Translate(ref string content, MachineTranslationEventArgs eventArgs)
        { }
    }
}
