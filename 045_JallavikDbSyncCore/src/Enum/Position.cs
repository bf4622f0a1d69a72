using System;

namespace Jallavik.DbSync.Core.Enum
{
    [Serializable]
    public enum Position
    {
        /// <summary>
        /// Local is the first member and therefore the default value, 0.
        /// </summary>
        Local,
        Remote,

        // The names 033 (Jallavik.DbSync.Framework) gives the two sides.
        LocalDatabase = Local,
        LocalSite = Local,
        RemoteDatabase = Remote,
        RemoteSite = Remote
    }
}
