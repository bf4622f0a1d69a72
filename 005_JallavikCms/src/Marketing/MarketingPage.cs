#region Using Libraries

using Jallavik.Cms.Common;
#endregion Using Libraries

namespace Jallavik.Cms.Marketing
{
    using DataIO;

    /// <summary>
    /// Primary Interface for working with marketing module
    /// </summary>
    public class MarketingPage : CMSGenericAPI<PageData, PageProperty>, IMarketingPage
    {
        #region Constructors

        /// <summary>
        /// Instantiates marketing with RequestInformation
        /// </summary>
        /// <param name="requestInformation">
        /// The request information.
        /// </param>
        public MarketingPage(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        #endregion Constructors
    }
}
