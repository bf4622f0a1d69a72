/*
 * Subclasses the shared authentication handler for this backend, passing the query service channel
 * to the base and adding no behavior; its constructor is private.
 */
using Jallavik.Cms.Search.MSCommon;

using Jallavik.Cms.Search.Proxies.QueryService;

namespace Jallavik.Cms.Search.FS2010
{
    internal class FS2010AuthenticationHandler : MSAuthenticationHandler
    {
        #region Constructor

        private FS2010AuthenticationHandler(IQueryServiceChannel queryService)
            : base(queryService)
        {
        }
        #endregion
    }
}
