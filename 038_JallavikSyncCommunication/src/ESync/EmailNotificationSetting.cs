using System;

namespace Jallavik.Sync.Communication.ESync
{
    /// <summary>
    /// Plain settings holder with no validation; the email addresses value is kept as one string,
    /// and splitting it on semicolons happens wherever it is read.
    /// </summary>
    public class EmailNotificationSetting
    {
        /// <summary>
        /// Semicolon separated property that state which addresses should be used to send sync related emails
        /// </summary>
        public string EmailAddresses { get; set; }

        /// <summary>
        /// Property state how long should a sync take before being considered long running sync.
        /// </summary>
        public int SyncRanLongerThanInMinute { get; set; }

        /// <summary>
        /// Property defines whether emails should be sent when sync action either fails or partially syncs content.
        /// </summary>
        public Boolean SendOnEsyncFailure { get; set; }

        /// <summary>
        /// Property defines whether emails should be sent when ESync queue gets empty
        /// </summary>
        public Boolean SendOnAllEsync { get; set; }
    }
}
