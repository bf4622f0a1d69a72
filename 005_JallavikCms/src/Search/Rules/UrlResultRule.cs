using Jallavik.Cms.Common;

namespace Jallavik.Cms.Search.Rules
{
    /// <summary>
    /// The Url Result Rule Base
    /// </summary>
    public abstract class UrlResultRule : ISearchResultRule
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="UrlResultRule"/> class.
        /// </summary>
        /// <param name="requestInformation">The Jallavik Request Information</param>
        public UrlResultRule(EkRequestInformation requestInformation)
        {
            // Set once; derived rules build links from this request's site path, host and staging
            // flag.
            RequestInformation = requestInformation;
        }

        /// <summary>
        /// Gets the Jallavik Request Information
        /// </summary>
        protected EkRequestInformation RequestInformation { get; private set; }

        /// <summary>
        /// Processes a <see cref="SearchResultData"/> item and modifies the result if necessary
        /// </summary>
        /// <param name="result"></param>
        public abstract void Process(SearchResultData result);
    }
}
