/*
 * Holds the sync profile and the change lists, one per operation kind, that a derived sync
 * controller fills during a session. Only the skipped list is exposed publicly, through a
 * getter-only property.
 */
namespace Jallavik.FileSync.Framework
{
	using Jallavik.FileSync.Common;

	public abstract class BaseInitiatingServerFileSyncController
    {
        protected ISyncProfile _profile;
		
        /// <summary>
        /// Derived controllers replace these lists at the start of each sync, so references taken
        /// earlier go stale.
        /// </summary>
        protected FileSyncStatusInfoList _applyingChangeList;
        protected FileSyncStatusInfoList _skippedChangeList;
        protected FileSyncStatusInfoList _remoteSkippedChangeList;
        protected FileSyncStatusInfoList _appliedChangeList;
        protected FileSyncStatusInfoList _detectingChangeList;
        protected FileSyncStatusInfoList _detectedChangeList;

        protected BaseInitiatingServerFileSyncController() { }

        public FileSyncStatusInfoList SkippedChangeList
        {
            get { return _skippedChangeList; }
        }
    }
}
