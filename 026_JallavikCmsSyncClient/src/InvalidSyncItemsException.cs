/*
 * Message-only exception derived from ApplicationException, with no extra data.
 */
using System;

namespace Jallavik.Cms.Sync.Client
{
    public class InvalidSyncItemsException : ApplicationException
    {
        public InvalidSyncItemsException(string message) : base(message)
        { }
    }
}
