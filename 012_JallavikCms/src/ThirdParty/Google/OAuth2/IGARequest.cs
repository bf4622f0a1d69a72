using Jallavik.Cms.Common;
using Jallavik.Cms.ThirdParty.Google.OAuth2;
using System.Linq;

namespace Jallavik.Cms.ThirdParty.Google.OAuth2
{
    /// <summary>
    /// Requests data from Google Analytics under an OAuth2 session.
    /// </summary>
    public interface IGaRequest
    {
        /// <summary>
        ///     This method provides the  GA information for a particular profile selected by the user
        /// </summary>
        /// <param name="request"> The request data for requesting the data from GA</param>
        GoogleData FetchGaData(GaDataRequest request);

        /// <summary>
        ///     This method provides the segments information from GA
        /// </summary>
        /// <param name="request"> The request data from Segment request.</param>
        SegmentsData FetchSegmentData(GaDataRequest request);
    }
}
