/*
 * Defines three constant prefixes for log text: two end in '=' and one ends in '_'.
 */
namespace Jallavik.FileSync.Common
{
    public class LoggingMarkers
    {
        public const string ProcessStart = "STARTED=";
        public const string ProcessEnd = "END=";
        public const string ESyncRelated = "ESync_";
    }
}
