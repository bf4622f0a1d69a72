using System;
using Jallavik.Cms.Common;
using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Framework
{
    internal static class DbSyncExtensions
    {
        /// <summary>Writes the exception, with the values the failing call worked on.</summary>
        internal static void Log(this Exception ex, params object[] args)
        {
            ConsoleWriter.WriteLine(ex, args: args);
        }

        /// <summary>The UTC time in the user's time zone (hours from UTC, as the profile keeps it).</summary>
        internal static DateTime ConvertDateTimeUtcToClient(this DateTime value, string timeZone)
        {
            return EkFunctions.ConvertDateTimeUtcToClient(value, timeZone);
        }
    }
}
