/*
 * Holds a blob name together with its last-modified time as one small value type.
 */
using System;

namespace Jallavik.Cloud.Sync
{
    internal struct SyncedBlobAttributes
    {
        internal string _name;
        internal DateTime _lastModifiedTime;

        internal SyncedBlobAttributes(string name, DateTime lastModifiedTime)
        {
            _name = name;
            _lastModifiedTime = lastModifiedTime;
        }
    }
}
