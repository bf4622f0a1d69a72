/*
 * Holds a list of StatusEntry items; the empty constructor leaves Entries null, so callers must
 * assign a list before adding entries.
 */
using System.Collections.Generic;

namespace Jallavik.Cms.Sync.Client
{
    public class SynchronizationStatus
    {
        #region Constructors
        public SynchronizationStatus()
        { }
        #endregion

        #region Properties

        public List<StatusEntry> Entries
        {
            get;
            set;
        }
        #endregion
    }
}
