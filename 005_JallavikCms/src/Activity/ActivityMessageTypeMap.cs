/*
 * Maps activity type codes to message template type ids through one lazily built, process-wide
 * dictionary. GetInstance creates the single instance and fills it once with
 * InitializeActivityMap. GetMessageType then reads from it, returning 0 for unmapped types.
 * Activity.GetActivityMessageTemplateCollection treats that 0 as "no notification" and returns an
 * empty collection instead of failing.
 */
using System.Collections.Generic;
using CFG = Jallavik.Cms.Common.EkEnumeration;

namespace Jallavik.Cms.Activity
{
    /// <summary>
    /// Maps activity types to message types.
    /// This class can be extended to return more complex information, i.e. Object with LanguageId and MessageId.
    /// </summary>
    internal class ActivityMessageTypeMap
    {
        /// <summary>
        /// Only InitializeActivityMap fills this, inside GetInstance's lock; after that it is only
        /// read.
        /// </summary>
        private Dictionary<CFG.ActivityType, long> _map = new Dictionary<CFG.ActivityType, long>();
        private static readonly object singletonLock = new object();
        private static ActivityMessageTypeMap _instance;

        private ActivityMessageTypeMap()
        {
        }
        public static ActivityMessageTypeMap GetInstance()
        {
            // The first check skips the lock on every call once the instance exists.
            if (null == _instance)
            {
                lock (singletonLock)
                {
                    // Checked again inside the lock, so two threads that both saw null cannot both
                    // build and fill a map.
                    if (null == _instance)
                    {
                        _instance = new ActivityMessageTypeMap();
                        _instance.InitializeActivityMap();
                    }
                }
            }
            return _instance;
        }
        /// <summary>
        /// Later calls for the same key overwrite earlier ones rather than throwing, as
        /// Dictionary.Add would on a duplicate key.
        /// </summary>
        private void Add(CFG.ActivityType activityType, long messageTypeId)
        {
            if (!_map.ContainsKey(activityType))
            {
                _map.Add(activityType, messageTypeId);
            }
            else
            {
                // ReportScheduledReportCreated and ReportScheduledReportFailed are each added
                // twice below with the same ids, so they land here and the map keeps one entry for
                // each.
                _map[activityType] = messageTypeId; // allow overrides if post install set is re-run.
            }
        }
        /// <summary>
        /// The long is cast straight to the enum, so any value works as a key. For example,
        /// ContentApproved gives 22, while a type not added below gives the default 0.
        /// </summary>
        public long GetMessageType(long activityType)
        {
            long messageType = 0;
            if (_map.ContainsKey((CFG.ActivityType)activityType))
            {
                messageType = _map[(CFG.ActivityType)activityType];
            }
            return messageType;
        }

        /// <summary>
        /// A new activity type only gets notification templates if a line for it is added here.
        /// </summary>
        private void InitializeActivityMap()
        {
            Add(CFG.ActivityType.ContentNewItemUnapproved, 20);
            Add(CFG.ActivityType.ContentAddedAssetToCart, 35);
            Add(CFG.ActivityType.ContentCheckedOut, 21);
            Add(CFG.ActivityType.ContentApproved, 22);
            Add(CFG.ActivityType.ContentCheckedIn, 23);
            Add(CFG.ActivityType.ContentDecline, 24);
            Add(CFG.ActivityType.ContentSubmittedForApproval, 25);
            Add(CFG.ActivityType.ContentUsedAsAsset, 34);
            Add(CFG.ActivityType.ReportScheduledReportCreated, 26);
            Add(CFG.ActivityType.ReportScheduledReportFailed, 27);
            Add(CFG.ActivityType.ReportScheduledReportUpdated, 28);
            Add(CFG.ActivityType.ReportGenerateFailed, 29);
            Add(CFG.ActivityType.CalendarEventCanceled, 37);
            Add(CFG.ActivityType.CalendarEventDeleted, 38);
            Add(CFG.ActivityType.CalendarEventPublished, 30);
            Add(CFG.ActivityType.CalendarEventUnpublished, 31);
            Add(CFG.ActivityType.ContentError, 32);
            Add(CFG.ActivityType.ReportError, 33);
            Add(CFG.ActivityType.CalendarEventError, 36);
            Add(CFG.ActivityType.ContentWorkAlertResponse, 39);
            Add(CFG.ActivityType.ReportScheduled, 40);
            Add(CFG.ActivityType.ContentAddedToBookmarks, 42);
            Add(CFG.ActivityType.CalendarEventCreated, 41);
            Add(CFG.ActivityType.ContentDeleted, 43);
            Add(CFG.ActivityType.ReportScheduledReportCreated, 26);
            Add(CFG.ActivityType.ReportScheduledReportFailed, 27);
            Add(CFG.ActivityType.CalendarEventUpdated, 44);
            Add(CFG.ActivityType.ContentUpdated, 45);
            Add(CFG.ActivityType.ContentAliasCreated, 46);
            Add(CFG.ActivityType.ContentAliasUpdated, 47);
            Add(CFG.ActivityType.ContentUpdatedNonMajorVersion, 57);
        }
    }
}
