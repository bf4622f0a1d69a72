using System.Configuration;

namespace Jallavik.Cms.BusinessObjects.Caching
{
    public class CacheKeys
    {
        public const string Activity = "activity";
        public const string Content = "content";

        public CacheKeys() { }

        static CacheKeys()
        {
            // The ek_cacheKeyPrefix app setting is read once; a missing or empty value falls back
            // to "Jallavik", and a change needs an application restart to apply.
            KeyPrefix = !string.IsNullOrEmpty(ConfigurationManager.AppSettings["ek_cacheKeyPrefix"]) ? ConfigurationManager.AppSettings["ek_cacheKeyPrefix"] : "Jallavik";
        }

        #region Properties
        public static string KeyPrefix { get; private set; }
        #endregion
    }
}
