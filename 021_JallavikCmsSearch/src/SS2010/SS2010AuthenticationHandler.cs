namespace Jallavik.Cms.Search.SS2010
{
    using Jallavik.Cms.Search.MSCommon;
    using Jallavik.Cms.Search.Proxies.QueryService;

    /// <summary>
    /// The MOSS/SS2010 specific implementation for authentication handling.
    /// </summary>
    internal class SS2010AuthenticationHandler : MSAuthenticationHandler
    {
        #region Constructor

        /// <summary>
        /// Initializes an instance of the
        /// <see cref="Jallavik.Cms.Search.SS2010.SS2010AuthenticationHandler" />
        /// class.
        /// </summary>
        /// <param name="queryService">
        /// The Query service client instance.
        /// </param>
        private SS2010AuthenticationHandler(IQueryServiceChannel queryService)
            : base(queryService)
        {
        }

        #endregion
    }
}
