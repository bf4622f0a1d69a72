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
}
