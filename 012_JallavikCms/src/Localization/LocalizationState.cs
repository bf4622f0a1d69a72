namespace Jallavik.Cms.Localization
{
    /// <summary>
    /// Translation workflow state of an item; the explicit values are likely persisted, so keep
    /// each number fixed when adding states.
    /// </summary>
    public enum LocalizationState
    {
        Undefined             = 0,
        Ready                 = 1,
        NotReady              = 2,
        DoNotTranslate        = 3,
        NeedsTranslation      = 4,
        OutForTranslation     = 5,
        Translated            = 6,
        Enabled               = 7,
        TranslationAdded      = 8,

        // The names the localization business objects use. Each stands for one of the states
        // above: an item that is ready (published, or marked ready) is one still to be localized,
        // and is what an export job sends out.
        None                    = Undefined,
        NotLocalizable          = Undefined,
        ReadyForTranslation     = Ready,
        NotLocalized            = Ready,
        NotTranslated           = Ready,
        Pending                 = Ready,
        NotReadyForTranslation  = NotReady,
        DoNotLocalize           = DoNotTranslate,
        LocalizedOutOfDate      = NeedsTranslation,
        TranslatedDoNotTranslate = Translated,
        Localized               = Translated
    }
}
