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
        TranslationAdded      = 8
    }
}
