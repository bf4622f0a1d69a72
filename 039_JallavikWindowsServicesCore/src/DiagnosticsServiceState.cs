/*
 * Holds process-wide shared state: a string-keyed lookup of SyncDiagnosticsServiceClient instances
 * and a list of DiagnosticsClientMessageSender objects, each paired with its own lock object.
 * Neither collection synchronizes itself, so callers must take the matching lock around every read
 * or write.
 */
using System.Collections.Generic;
using Jallavik.FileSync.Common;

namespace Jallavik.WindowsServices.Core
{
    public static class DiagnosticsServiceState
    {
        private static readonly object _diagnosticsClientLookUpSyncLock;
        private static readonly object _diagnosticsClientMessageSendersSyncLock;

        /// <summary>
        /// Runs once before any member is first used, so both locks and both collections exist from
        /// the start. The collections can later be replaced through their public setters, but the
        /// locks are readonly and never change.
        /// </summary>
        static DiagnosticsServiceState()
        {
            _diagnosticsClientLookUpSyncLock = new object();
            _diagnosticsClientMessageSendersSyncLock = new object();
            DiagnosticsClientLookUp = new Dictionary<string, SyncDiagnosticsServiceClient>();
            DiagnosticsClientMessageSenders = new List<DiagnosticsClientMessageSender>();
        }

        public static object DiagnosticsClientMessageSendersSyncLock
        {
            get
            {
                return _diagnosticsClientMessageSendersSyncLock;
            }
        }
        public static List<DiagnosticsClientMessageSender> DiagnosticsClientMessageSenders { get; set; }

        public static object DiagnosticsClientLookUpSyncLock
        {
            get
            {
                return _diagnosticsClientLookUpSyncLock;
            }
        }
        public static Dictionary<string, SyncDiagnosticsServiceClient> DiagnosticsClientLookUp { get; set; }
    }
}
