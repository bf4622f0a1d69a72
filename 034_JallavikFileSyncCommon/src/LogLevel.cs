using Jallavik.WindowsServices.Common;

namespace Jallavik.FileSync.Common
{
    /// <summary>
    /// Higher numbers are more detailed; a message logs only when its level is at or below the
    /// configured DebugLogLevel.
    /// </summary>
    public static class LogLevel
    {
        /// <summary>
        /// DEFAULT Log Level. <para />
        /// User Actions: Create, Edit, Checkin, Delete, etc.<para />
        /// Web Service Calls on Content: GoLive, Checkin, GetContents, etc.<para />
        /// Start/Stop of Service.<para />
        /// </summary>
        public const int Normal = 1;

        /// <summary>
        /// Data File Transfering: Actually named transfer of data file.<para />
        /// Prepare files: Creating records for each file in .ADF / .DMX.<para />
        /// Adding Files: Adding files to the list of files to be sent<para />
        /// </summary>
        public const int Verbose = 2;

        /// <summary>
        /// This is low level data transfer between 2 servers, 2 programs, etc.<para />
        /// Or internal methods to support utility methods<para />
        /// </summary>
        public const int Extreme = 3;

        /// <summary>
        /// Log level 4.
        /// </summary>
        public const int Ridiculous = 4;

        /// <summary>
        /// Log level 5.
        /// </summary>
        public const int Wasteful = 5;

        /// <summary>
        /// Log level 6.
        /// </summary>
        public const int Abominable = 6;

        /// <summary>
        /// Log level 7.
        /// </summary>
        public const int Unbelievable = 7;

        /// <summary>
        /// Log level 8.
        /// </summary>
        public const int ThatsEnough = 8;

        /// <summary>
        /// Information and warnings log at the default level.
        /// </summary>
        public const int Info = Normal;

        public const int Warning = Normal;

        /// <summary>
        /// Diagnostic traces (method entry and completion, skipped steps) log at the verbose level.
        /// </summary>
        public const int Diagnostic = Verbose;

        /// <summary>Detailed traces log at the extreme level.</summary>
        public const int Detail = Extreme;
        public const int DETAIL = Extreme;
        public const int DEBUG = Extreme;

        /// <summary>The levels under the names the load balancer code gives them.</summary>
        public static class Levels
        {
            public const int Detail = Extreme;
        }

        /// <summary>
        /// Whole argument dumps of failed database changes log at level 6.
        /// </summary>
        public const int TraceMessage = Abominable;

        /// <summary>
        /// Determines whether the given log level is high enough to allow the resulting message to be logged
        /// </summary>
        public static bool Allowed(int logLevel)
        {
            // For example with DebugLogLevel 2, Normal and Verbose log and Extreme (3) does not.
            return (logLevel <= CommonConfig.DebugLogLevel());
        }
    }
}
