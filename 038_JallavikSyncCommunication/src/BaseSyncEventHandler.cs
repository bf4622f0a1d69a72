/*
 * Abstract serializable base that keeps the sync profile given to its constructor, for derived
 * event handlers to use.
 */
using Jallavik.FileSync.Common;
using System;

namespace Jallavik.Sync.Communication
{
    [Serializable]
    internal abstract class BaseSyncEventHandler
    {
        protected ISyncProfile _profile;
        protected BaseSyncEventHandler(ISyncProfile profile)
        {
            _profile = profile;
        }
    }
}
