/*
 * Lazily reads the "ui" configuration section and caches it for later calls.
 */
using System.Configuration;

namespace Jallavik.Cms.Framework.UI.Configuration
{
    public class UiConfiguration
    {
        private static UiConfigurationSection uiConfigSection;
        private static readonly object threadlock = new object();

        public static UiConfigurationSection Configuration
        {
            get
            {
                // The check is outside the lock, so racing first callers may each read the
                // section; a missing section leaves null, which is read again on the next call.
                if (uiConfigSection == null)
                {
                    lock (threadlock)
                    {
                        uiConfigSection = (UiConfigurationSection)ConfigurationManager.GetSection("ui");
                    }
                }
                return uiConfigSection;
            }
        }
    }
}
