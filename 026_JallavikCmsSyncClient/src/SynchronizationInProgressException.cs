/*
 * Exception carrying a message and an optional Profile; the constructor sets only the message, so
 * Profile stays null until assigned.
 */
using System;

namespace Jallavik.Cms.Sync.Client
{
    public class SynchronizationInProgressException : ApplicationException
    {
        #region Constructor
        public SynchronizationInProgressException(string message) : base(message) { }
        #endregion

        #region properties
        public Profile Profile { get; set; }
        #endregion
    }
}
