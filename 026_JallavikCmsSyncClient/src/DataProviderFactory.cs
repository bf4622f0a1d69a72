/*
 * Create builds a SyncDataProvider on its first call and returns that same stored instance on
 * every later call.
 */
namespace Jallavik.Cms.Sync.Client
{
    public class DataProviderFactory
    {
        private static ISyncDataProvider _provider;

        public static ISyncDataProvider Create()
        {
            if (_provider == null)
            {
                _provider = new SyncDataProvider();
            }

            return _provider;
        }
    }
}
