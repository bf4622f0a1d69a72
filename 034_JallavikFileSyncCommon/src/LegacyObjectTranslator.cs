/*
 * Copies settings between legacy parameter objects and the newer profile types, in either
 * direction. Each Translate first copies every property whose name and type match on both sides
 * through ObjectMerger. It then calls ManualTranslate for values whose property names differ, such
 * as server addresses and site names. Because nulls are merged too, a null on the source side
 * clears the matching target value.
 */
namespace Jallavik.FileSync.Common
{
    public static class LegacyObjectTranslator
    {
        public static void ManualTranslate(SyncCommonParams legacyCommon, BasicSyncProfile profile)
        {
            // Runs after the reflective merge in Translate, so these assignments win over anything
            // that merge wrote to the same properties.
            profile.SourceServerName = legacyCommon.SourceAddress;
            profile.RemoteServerName = legacyCommon.RemoteAddress;

            // these need to be translated individually.
            profile.LocalSiteConnString = legacyCommon.LocalSiteName;
            profile.RemoteSiteConnString = legacyCommon.RemoteSiteName;
        }

        public static void ManualTranslate(BasicSyncProfile profile, SyncCommonParams legacyCommon)
        {
            // Mirror of the overload above, so a round trip through both restores the address and
            // site values.
            legacyCommon.SourceAddress = profile.SourceServerName;
            legacyCommon.RemoteAddress = profile.RemoteServerName;

            // manual translations
            legacyCommon.LocalSiteName = profile.LocalSiteConnString;
            legacyCommon.RemoteSiteName = profile.RemoteSiteConnString;
        }


        public static void Translate(SyncParameters legacyParameters, SyncProfileActions profileActions)
        {
            // false means null source values are copied as well, and target lists that are already
            // set get the source items appended instead of being replaced.
            ObjectMerger.MergeState(legacyParameters, profileActions, false);
            LegacyObjectTranslator.ManualTranslate(legacyParameters, profileActions);
        }

        public static void Translate(SyncFileParameters legacyParameters, SyncProfileActions profileActions)
        {
            ObjectMerger.MergeState(legacyParameters, profileActions, false);
            LegacyObjectTranslator.ManualTranslate(legacyParameters, profileActions);
        }

        public static void Translate(SyncContentParameters legacyParameters, SyncProfileActions profileActions)
        {
            ObjectMerger.MergeState(legacyParameters, profileActions, false);
            LegacyObjectTranslator.ManualTranslate(legacyParameters, profileActions);
        }

        public static void Translate(SyncFolderParameters legacyParameters, SyncProfileActions profileActions)
        {
            ObjectMerger.MergeState(legacyParameters, profileActions, false);
            LegacyObjectTranslator.ManualTranslate(legacyParameters, profileActions);
        }

        public static void Translate(SyncMultiSiteParameters legacyParameters, SyncProfileActions profileActions)
        {
            ObjectMerger.MergeState(legacyParameters, profileActions, false);
            LegacyObjectTranslator.ManualTranslate(legacyParameters, profileActions);
        }

        public static void Translate(SyncPreviewParameters legacyParameters, PreviewSyncParameters parameters)
        {
            ObjectMerger.MergeState(legacyParameters, parameters, false);
            LegacyObjectTranslator.ManualTranslate(legacyParameters, parameters);
        }

        public static void Translate(SyncCommonParams legacyParameters, BasicSyncProfile profile)
        {
            ObjectMerger.MergeState(legacyParameters, profile, false);
            LegacyObjectTranslator.ManualTranslate(legacyParameters, profile);
        }

        /// <summary>
        /// The only overload that goes from a profile back to a legacy object; the manual step
        /// after the merge follows the same direction.
        /// </summary>
        public static void Translate(SyncProfileActions profileActions, SyncMultiSiteParameters legacyParameters)
        {
            ObjectMerger.MergeState(profileActions, legacyParameters, false);
            LegacyObjectTranslator.ManualTranslate(profileActions, legacyParameters);
        }
    }
}
