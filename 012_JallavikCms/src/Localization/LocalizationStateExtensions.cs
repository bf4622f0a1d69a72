/*
 * Groups LocalizationState values into source, target and exportable sets. Ready counts as both
 * source and exportable, Translated as target but not exportable, and NotReady as source only.
 */
using Jallavik.Cms.Localization;

namespace Jallavik.Cms.Localization
{
    #region Extensions

    public static class LocalizationStateExtensions
    {
        /// <summary>
        /// True only for Ready and NotReady.
        /// </summary>
        public static bool IsSourceState(this LocalizationState state)
        {
            return (LocalizationState.Ready == state) || (LocalizationState.NotReady == state);
        }

        /// <summary>
        /// True only for NeedsTranslation, OutForTranslation and Translated.
        /// </summary>
        public static bool IsTargetState(this LocalizationState state)
        {
            return (LocalizationState.NeedsTranslation == state) || (LocalizationState.OutForTranslation == state) || (LocalizationState.Translated == state);
        }

        /// <summary>
        /// A state can be exportable from either side: Ready on the source side, NeedsTranslation
        /// or OutForTranslation on the target side.
        /// </summary>
        public static bool IsExportableState(this LocalizationState state)
        {
            return (LocalizationState.Ready == state) || (LocalizationState.NeedsTranslation == state) || (LocalizationState.OutForTranslation == state);
        }
    }

    #endregion
}
