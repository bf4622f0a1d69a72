namespace Jallavik.FileSync.Common
{
    // Names under which parts of the sync code reach the writers' categories and log levels
    // (WriterCategories and LogLevel hold the values).

    /// <summary>Log categories, as named by the file and server-info code.</summary>
    public static class Categories
    {
        public const string FileSync = WriterCategories.FileSync;
        public const string ServerInfo = WriterCategories.ServerInfo;
        public const string StartUp = WriterCategories.Startup;
        public const string Warning = WriterCategories.Warning;
        public const string Error = WriterCategories.Error;
    }

    /// <summary>Log levels, as named by the file and server-info code.</summary>
    public static class OutputLevel
    {
        public const int L1_Critical = LogLevel.Normal;
        public const int L2_Low = LogLevel.Verbose;
    }

    /// <summary>Log categories, as named by the parallel task code.</summary>
    public static class DebugLogLevels
    {
        public const string _PARALLEL = WriterCategories.Parallelization;
    }

    /// <summary>Log categories, as named by the load balancer and memory state code.</summary>
    public static class DebugWriterCategory
    {
        public const string FileSync = WriterCategories.FileSync;
        public const string LoadBalance = WriterCategories.LoadBalancer;
        public const string LogWarning = WriterCategories.Warning;
    }

    /// <summary>Log categories and levels, as named by the configuration and timer code.</summary>
    public static class DebugLevel
    {
        public const string Startup = WriterCategories.Startup;
        public const string Info = WriterCategories.Information;
        public const int VERBOSE = LogLevel.Verbose;
        public const int INFO_MEDIUM = LogLevel.Verbose;
    }

    /// <summary>Log categories, as named by the knowledge-file code.</summary>
    public static class DebugCategory
    {
        public const string FileSync = WriterCategories.FileSync;
    }

    /// <summary>Log categories, as named by the file helper service.</summary>
    public static class DebugActivityTargetId
    {
        public const string FileTransfer = WriterCategories.FileTransfer;
    }

    /// <summary>Log categories, as named by the package and ESync code.</summary>
    public static class TraceTag
    {
        public const string ContentDeploy = WriterCategories.ContentDependency;
        public const string DbSync = WriterCategories.DbSync;
        public const string Demarcation = WriterCategories.Demarcation;
        public const string ESync = WriterCategories.ESync;
    }

    /// <summary>Log levels, as named by the package code.</summary>
    public static class TraceLevelNumber
    {
        public const int Info = LogLevel.Normal;
    }

    /// <summary>Log levels, as named by the UGC and taxonomy code.</summary>
    public static class LogLevels
    {
        public const int Verbose = LogLevel.Verbose;
        public const int Detailed = LogLevel.Extreme;
    }

    /// <summary>Log categories, as named by the package sync handlers.</summary>
    public static class DebugArea
    {
        public const string DBSync = WriterCategories.DbSync;
        public const string Demarcation = WriterCategories.Demarcation;
        public const string ESync = WriterCategories.ESync;
        public const string PackageSync = WriterCategories.PackageSync;
    }

    /// <summary>Log categories, as named by the server-info and link code.</summary>
    public static class SubArea
    {
        public const string FileSync = WriterCategories.FileSync;
        public const string JallavikSync = WriterCategories.FileSync;
        public const string ServerInfo = WriterCategories.ServerInfo;
    }

    /// <summary>Log categories, as named by the server-info helper.</summary>
    public static class SyncStep
    {
        public const string serverinfo = WriterCategories.ServerInfo;
    }

    /// <summary>Log categories, as named by the junk file handler.</summary>
    public static class ComponentCommLog
    {
        public const string BLANK_DBSYNC = WriterCategories.DbSync;
        public const string BLANK_ESYNC = WriterCategories.ESync;
        public const string BLANK_FILESYNC = WriterCategories.FileSync;
    }

    /// <summary>Log categories, as named by the ESync controllers.</summary>
    public static class EsyncLogGroup
    {
        public const string contentdp = WriterCategories.ContentDependency;
        public const string demarc = WriterCategories.Demarcation;
    }

    /// <summary>Log categories, as named by the users sync.</summary>
    public static class DebugTopic
    {
        public const string DataProvider = WriterCategories.Database;
    }

    /// <summary>Log levels, as named by the multi-site and link code.</summary>
    public static class TraceLevel
    {
        public const int Info = LogLevel.Normal;
        public const int MethodLevel = LogLevel.Verbose;
    }

    /// <summary>The level method entries log at.</summary>
    public static class MarkMethodEntryConstants
    {
        public const int DefaultWriterLevel = LogLevel.Normal;
    }

    /// <summary>The load balancer's log category.</summary>
    public static class LoadBalanceConstants
    {
        public const string LoadBalCategory = WriterCategories.LoadBalancer;
    }

    /// <summary>Log categories, as named by the UGC and taxonomy scope handlers.</summary>
    public static class TriggerTypes
    {
        public const string DBSyncRun = WriterCategories.DbSync;
        public const string ESync = WriterCategories.ESync;
    }

    /// <summary>How much of an object's state a log line shows: its length.</summary>
    public static class PropertyValuesWidth
    {
        public const int Full = 1000;
        public const int Quarter = 250;
    }

    /// <summary>How much of an object's state a log line shows: the level it needs.</summary>
    public static class PropertyValuesHeight
    {
        public const int None = LogLevel.Normal;
        public const int Half = LogLevel.Verbose;
    }

    /// <summary>Path separators.</summary>
    public static class Slashes
    {
        public const string Forward = "/";
        public const string BackwardForPath = "\\";
    }

    /// <summary>Status types, as named by the multi-site sync.</summary>
    public static class CommandStatus
    {
        public const StatusType InProgress = StatusType.ProgressIndicator;
        public const StatusType Error = StatusType.Error;
        public const StatusType DB_Start = StatusType.NotableAction;
        public const StatusType DB_Finished = StatusType.Success;
        public const StatusType DB_Error = StatusType.Error;
        public const StatusType LB_Start = StatusType.NotableAction;
        public const StatusType LB_Finished = StatusType.Success;
    }
}
