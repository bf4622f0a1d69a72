/*
 * Hands out one shared JallavikServiceProxy, created on the first Create call.
 */
namespace Jallavik.Cms.Sync.Client
{
	using Jallavik.FileSync.Common;
	using Jallavik.WindowsServices.Common;

    public class ServiceProxyFactory
    {
        private static IJallavikServiceProxy _proxy;
        public static IJallavikServiceProxy Create()
        {
            // Later calls skip construction and return that same stored instance.
            if (_proxy == null)
            {
                _proxy = new JallavikServiceProxy();
            }
            return _proxy;
        }
    }
}
