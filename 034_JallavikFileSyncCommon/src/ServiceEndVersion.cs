/*
 * Decides whether a version number falls within a supported range, using an optional upper bound
 * read once from application settings.
 */
using System.Configuration;

namespace Jallavik.FileSync.Common
{
    internal static class ServiceEndVersion
    {
        private static readonly double _endVersion = -1.0;

        static ServiceEndVersion()
        {
            try
            {
                if (ConfigurationManager.AppSettings["serviceEndVersion"] != null && !string.IsNullOrEmpty(ConfigurationManager.AppSettings["serviceEndVersion"]))
                {
                    // On a failed parse, TryParse writes 0, which IsValidVersion treats as no
                    // upper bound, just like the -1 default.
                    double.TryParse(ConfigurationManager.AppSettings["serviceEndVersion"], out _endVersion);
                }
            }
            catch
            {
                _endVersion = -1.0;
            }
        }

        internal static bool IsValidVersion(double version)
        {
            // Example: with serviceEndVersion set to 15, versions 8.5 through 14.99 pass, while 15
            // and 8.4 fail.
            if (version >= 8.5 &&
                (_endVersion <= 0 || version < _endVersion))
            {
                return true;
            }

            return false;
        }
    }
}
