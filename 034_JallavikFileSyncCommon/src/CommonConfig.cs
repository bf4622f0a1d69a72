/*
 * Every accessor reads the live appSettings through Setting each time it is called and converts
 * the text with Bool, Int, String or List, so nothing is cached in this class. The only shared
 * state is the configuration file's last write time recorded when the type is first used or last
 * reloaded, plus a reloading flag. A caller checks ConfigFileChanged and then calls
 * ReloadConfigFileToMemory, after which every accessor returns the refreshed values.
 * ConfigWriteTimeUtc supplies both the recorded time and the current time, and it turns a missing
 * file or any error into DateTime.MinValue.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.Linq;

namespace Jallavik.FileSync.Common
{
    /// <summary>How a load balancer checks a peer before it syncs with it.</summary>
    public enum LBPeerConnectCheckBehaviorType
    {
        /// <summary>Pings the peer before the sync.</summary>
        PING_BEFORE_LB = 0,
        NO_PING_BUT_ACTUAL_LB_WILL_HAPPEN,
        NO_PING_AND_NO_EXTERNAL_CALLS_LB
    }

    /// <summary>
    /// The sync service's settings, read from the appSettings of its configuration file (each
    /// setting is named like its method). A setting that is missing or does not parse gives the
    /// default written beside it. ReloadConfigFileToMemory re-reads the file when it changed.
    /// </summary>
    public static class CommonConfig
    {
        /// <summary>
        /// Set when the type is first used, so edits made to the file before that moment never
        /// count as a change.
        /// </summary>
        private static DateTime _loadedConfigWriteTimeUtc = ConfigWriteTimeUtc();
        /// <summary>
        /// Volatile so that other threads polling CurrentlyReloading see the flag without taking a
        /// lock.
        /// </summary>
        private static volatile bool _currentlyReloading;

        /// <summary>
        /// bool.TryParse accepts only "true" or "false" in any case, with surrounding spaces
        /// allowed; "1", "yes" or a missing key all give the default false.
        /// </summary>
        public static bool EnableFileSyncHashMode() { return Bool("EnableFileSyncHashMode", false); }
        public static bool DisableTaskParallelization() { return Bool("DisableTaskParallelization", false); }
        public static bool DisableTaskExecutionOnNewThread() { return Bool("DisableTaskExecutionOnNewThread", false); }
        public static bool DisableFolderSyncParallelization() { return Bool("DisableFolderSyncParallelization", false); }
        public static bool GetLoadBalancingEnabledFlag() { return Bool("LoadBalancingEnabled", false); }
        public static bool GetLibraryLoadBalancingEnabledFlag() { return Bool("LibraryLoadBalancingEnabled", false); }
        public static bool GetAssetsLoadBalancingEnabledFlag() { return Bool("AssetsLoadBalancingEnabled", false); }
        public static bool MakeReadOnlyFileWriteableBeforeApplyingTimeStamp() { return Bool("MakeReadOnlyFileWriteableBeforeApplyingTimeStamp", false); }
        public static bool UploadFileStreamsInParallel() { return Bool("UploadFileStreamsInParallel", false); }
        public static bool DownloadFileStreamsInParallel() { return Bool("DownloadFileStreamsInParallel", false); }
        public static bool LoadFileStreamsInParallel() { return Bool("LoadFileStreamsInParallel", false); }
        public static bool UseOriginalFileHashForTempFilesDuringFileSync() { return Bool("UseOriginalFileHashForTempFilesDuringFileSync", false); }
        public static bool SecureEWSCommunications() { return Bool("SecureEWSCommunications", false); }
        public static bool RetryFailedLBSyncs() { return Bool("RetryFailedLBSyncs", false); }
        public static bool DoNotForceLBSyncDuringESync() { return Bool("DoNotForceLBSyncDuringESync", false); }
        public static bool EnableDatabaseSyncTruncationProtection() { return Bool("EnableDatabaseSyncTruncationProtection", false); }
        public static bool SkipInitialDBSyncProcess() { return Bool("SkipInitialDBSyncProcess", false); }
        public static bool ServerIsPartOfESyncForest() { return Bool("ServerIsPartOfESyncForest", false); }
        public static bool PermanentDeleteFileSyncLosers() { return Bool("PermanentDeleteFileSyncLosers", false); }
        public static bool EnabledParallelSyncToLBServers() { return Bool("EnabledParallelSyncToLBServers", false); }
        public static bool EnableSiteFileHashIndexingAtStartup() { return Bool("EnableSiteFileHashIndexingAtStartup", false); }
        public static bool DeleteDotOneFilesOnCreationBySync() { return Bool("DeleteDotOneFilesOnCreationBySync", false); }
        public static bool CacheTableQueryBuildersForDatabaseSync() { return Bool("CacheTableQueryBuildersForDatabaseSync", false); }
        public static bool CleanJunkFilesAfterFileSync() { return Bool("CleanJunkFilesAfterFileSync", false); }
        public static bool UseServerNameInLogFileName() { return Bool("UseServerNameInLogFileName", false); }
        public static bool SkipFileSyncIfSameFoldersAreCurrentlyBeingSynced() { return Bool("SkipFileSyncIfSameFoldersAreCurrentlyBeingSynced", false); }
        public static bool SerializeParametersToXmlFiles() { return Bool("SerializeParametersToXmlFiles", false); }
        public static bool SendErrorInfoToJallavik() { return Bool("SendErrorInfoToJallavik", false); }
        public static bool RecreatePerfCounters() { return Bool("RecreatePerfCounters", false); }
        public static bool MigrateServerInfoXml() { return Bool("MigrateServerInfoXml", false); }
        public static bool EnableSyncQueue() { return Bool("EnableSyncQueue", false); }
        public static bool EnableRecursiveDependencySync() { return Bool("EnableRecursiveDependencySync", false); }
        public static bool EnableParallelPeerLoadBalancing() { return Bool("EnableParallelPeerLoadBalancing", false); }
        public static bool EnableMetadataEvalInDependencySync() { return Bool("EnableMetadataEvalInDependencySync", false); }
        public static bool EnableLocalAndRemoteParallelLoadBalancing() { return Bool("EnableLocalAndRemoteParallelLoadBalancing", false); }
        public static bool EnableFileSyncFilterByFolderExclusionChangeDetection() { return Bool("EnableFileSyncFilterByFolderExclusionChangeDetection", false); }
        public static bool EnableFileSyncFilterByFileInclusionChangeDetection() { return Bool("EnableFileSyncFilterByFileInclusionChangeDetection", false); }
        public static bool EnableEWSCEIP() { return Bool("EnableEWSCEIP", false); }
        public static bool DoNotModifyFileWatchersDuringLoadBalancerSync() { return Bool("DoNotModifyFileWatchersDuringLoadBalancerSync", false); }
        public static bool DoNotModifyFileWatchersDuringESync() { return Bool("DoNotModifyFileWatchersDuringESync", false); }
        public static bool DisableServerIndexUpdateDuringScheduledESync() { return Bool("DisableServerIndexUpdateDuringScheduledESync", false); }
        public static bool DisableDirectionalSyncValidationForBackgroundContentSync() { return Bool("DisableDirectionalSyncValidationForBackgroundContentSync", false); }
        public static bool DisableAutoEWSLoggingWithinJallavik() { return Bool("DisableAutoEWSLoggingWithinJallavik", false); }
        public static bool CEIPSmtpEnableSSL() { return Bool("CEIPSmtpEnableSSL", false); }
        public static bool LogESyncStartAndStopInJallavikL4EventLog() { return Bool("LogESyncStartAndStopInJallavikL4EventLog", false); }

        /// <summary>Messages of a higher level than this are not logged (LogLevel.Normal by default).</summary>
        public static int DebugLogLevel() { return Int("DebugLogLevel", LogLevel.Normal); }
        /// <summary>
        /// The default follows the machine: on 8 logical processors an unset or unparsable value
        /// gives 8.
        /// </summary>
        public static int MaxNumberOfParallelThreads() { return Int("MaxNumberOfParallelThreads", Environment.ProcessorCount); }
        public static int MaxQueueRetryCount() { return Int("MaxQueueRetryCount", 3); }
        /// <summary>Seconds.</summary>
        public static int QueuePeekDelay() { return Int("QueuePeekDelay", 5); }
        public static int FileSyncFailureMaxRetries() { return Int("FileSyncFailureMaxRetries", 3); }
        public static int MaximumRolloverLogFile() { return Int("MaximumRolloverLogFile", 10); }
        public static int LBServerConnectTimeoutSecs() { return Int("LBServerConnectTimeoutSecs", 30); }
        public static int LBServerStopWaitTimeoutSecs() { return Int("LBServerStopWaitTimeoutSecs", 60); }
        /// <summary>
        /// 0 when the setting is unset or does not parse.
        /// </summary>
        public static int DependencySyncRecursionDepth() { return Int("DependencySyncRecursionDepth", 0); }
        public static int FileWatcherIgnoredFilesCleanupAgeDays() { return Int("FileWatcherIgnoredFilesCleanupAgeDays", 7); }
        public static int MinWorkQueueCountBeforeSyncThreadActivation() { return Int("MinWorkQueueCountBeforeSyncThreadActivation", 1); }
        public static int MaxTimeCounterBeforeSyncThreadActivation() { return Int("MaxTimeCounterBeforeSyncThreadActivation", 10); }
        public static int CEIPSmtpPortNo() { return Int("CEIPSmtpPortNo", 25); }

        /// <summary>The folder the logs go to (empty: the service's own).</summary>
        public static string LogFolder() { return String("LogFolder", string.Empty); }
        /// <summary>Comma-separated file name patterns no file sync copies.</summary>
        public static string FileExtensionsExcludedFromFileSync() { return String("FileExtensionsExcludedFromFileSync", string.Empty); }
        /// <summary>The key of the error reports (all zeros: none are sent).</summary>
        public static string CEIPKey() { return String("CEIPKey", "{00000000-0000-0000-0000-000000000000}"); }
        public static string CEIPSmtpServer() { return String("CEIPSmtpServer", "localhost"); }
        public static string CEIPSmtpUserName() { return String("CEIPSmtpUserName", string.Empty); }
        public static string CEIPSmtpPassword() { return String("CEIPSmtpPassword", string.Empty); }

        public static LBPeerConnectCheckBehaviorType LBPeerConnectCheckBehavior()
        {
            LBPeerConnectCheckBehaviorType value;
            // Matching ignores case, and Enum.TryParse also accepts a number, so "2" gives
            // NO_PING_AND_NO_EXTERNAL_CALLS_LB; a missing key fails to parse and gives
            // PING_BEFORE_LB.
            return System.Enum.TryParse(Setting("LBPeerConnectCheckBehavior"), true, out value) ? value : LBPeerConnectCheckBehaviorType.PING_BEFORE_LB;
        }

        /// <summary>The image file extensions (with their dot, lower case) whose files a dependency sync follows.</summary>
        public static List<string> GetImageExtensionListForDependencySync()
        {
            // Unset gives the five listed extensions; a setting of " .PNG, ,.Tif" gives [".png",
            // ".tif"].
            return List("ImageExtensionListForDependencySync", ".jpg,.jpeg,.gif,.png,.bmp");
        }

        /// <summary>The lower-case host names of the test servers ("JallavikQAServers", comma-separated).</summary>
        public static List<string> JallavikQAServers
        {
            // A new list is built on each read, and an unset key gives an empty list.
            get { return List("JallavikQAServers", string.Empty); }
        }

        /// <summary>True when the configuration file was written after it was last read.</summary>
        public static bool ConfigFileChanged()
        {
            // The comparison is strictly later, so an unchanged file gives false, and so does a
            // file that cannot be found now, because its time falls back to MinValue.
            return ConfigWriteTimeUtc() > _loadedConfigWriteTimeUtc;
        }

        /// <summary>
        /// True only while ReloadConfigFileToMemory is between setting and clearing the flag.
        /// </summary>
        public static bool CurrentlyReloading()
        {
            return _currentlyReloading;
        }

        /// <summary>Reads the appSettings of the configuration file again.</summary>
        public static void ReloadConfigFileToMemory()
        {
            _currentlyReloading = true;
            try
            {
                // The write time is read before the refresh, so a write that lands during the
                // refresh has a later time and is still reported by the next ConfigFileChanged.
                DateTime writeTime = ConfigWriteTimeUtc();
                // Only the appSettings section is dropped from the cache; the next AppSettings
                // lookup reads it from disk again.
                ConfigurationManager.RefreshSection("appSettings");
                // Reached only when the refresh did not throw; after a failure the old time stays,
                // so ConfigFileChanged keeps returning true.
                _loadedConfigWriteTimeUtc = writeTime;
            }
            finally
            {
                // The flag is cleared even when the refresh throws, so CurrentlyReloading cannot
                // stay true.
                _currentlyReloading = false;
            }
        }

        private static string Setting(string name)
        {
            // Gives null for a key that is absent, which every typed helper treats as "use the
            // default".
            return ConfigurationManager.AppSettings[name];
        }

        private static bool Bool(string name, bool defaultValue)
        {
            bool value;
            return bool.TryParse(Setting(name), out value) ? value : defaultValue;
        }

        private static int Int(string name, int defaultValue)
        {
            int value;
            // Null, text such as "abc", and values beyond the int range such as "99999999999" all
            // fail to parse and give the default.
            return int.TryParse(Setting(name), out value) ? value : defaultValue;
        }

        private static string String(string name, string defaultValue)
        {
            // Only a missing key gives the default; a key that is present with an empty value
            // returns the empty string.
            return Setting(name) ?? defaultValue;
        }

        private static List<string> List(string name, string defaultValue)
        {
            // Splits on commas, trims and lower-cases each part, and drops parts that are blank
            // after trimming, so "A, ,b" gives ["a", "b"].
            return String(name, defaultValue).Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries)
                .Select(p => p.Trim().ToLower()).Where(p => p.Length > 0).ToList();
        }

        private static DateTime ConfigWriteTimeUtc()
        {
            try
            {
                string file = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile;
                // A missing or empty path, or a file that does not exist, gives MinValue instead
                // of throwing.
                return !string.IsNullOrEmpty(file) && File.Exists(file) ? File.GetLastWriteTimeUtc(file) : DateTime.MinValue;
            }
            catch (Exception)
            {
                // Any failure also gives MinValue, so ConfigFileChanged never throws on its own.
                return DateTime.MinValue;
            }
        }
    }
}
