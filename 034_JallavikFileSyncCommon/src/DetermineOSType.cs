using System;

namespace Jallavik.FileSync.Common
{
    /// <summary>What kind of operating system the service runs on.</summary>
    public static class DetermineOSType
    {
        public static bool IsOS64Bit()
        {
            return Environment.Is64BitOperatingSystem;
        }
    }
}
