/*
 * Produces a BasicSyncProfile copy of a profile through two overloads that follow one pattern: an
 * object whose runtime type is exactly the named class is copied through
 * BaseOrChildObjectMergeHelper and given the source's RequestState, and anything else, such as a
 * subclass, is copied through its own Clone(RequestState).
 */
using Jallavik.FileSync.Common;

namespace Jallavik.FileSync.Common
{
    public static class SyncProfileHelper
    {
        public static BasicSyncProfile GetBasicSyncProfileCopy(ISyncProfile parameters)
        {
            if (parameters.GetType() == typeof(SyncProfileActions))
            {
                var copy = BaseOrChildObjectMergeHelper<SyncProfileActions, BasicSyncProfile>.CreateNewBaseObject(parameters as SyncProfileActions);
                copy.SetRequestState(parameters.RequestState);

                return copy;
            }
            else
            {
                // The as cast gives null if Clone returns something that is not a
                // BasicSyncProfile; a null parameters throws at GetType before either branch.
                return parameters.Clone(parameters.RequestState) as BasicSyncProfile;
            }
        }

        public static BasicSyncProfile GetBasicSyncProfileCopy(PreviewSyncParameters parameters)
        {
            if (parameters.GetType() == typeof(PreviewSyncParameters))
            {
                var copy = BaseOrChildObjectMergeHelper<PreviewSyncParameters, BasicSyncProfile>.CreateNewBaseObject(parameters);
                copy.SetRequestState(parameters.RequestState);

                return copy;
            }
            else
            {
                return parameters.Clone(parameters.RequestState) as BasicSyncProfile;
            }
        }
    }
}
