using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Represents a set of Advanced Search Criteria.
    /// </summary>
    /// <remarks>
    /// <para><strong>Important:</strong> Depending on your environment, you may also need to address
    /// your license key, Authentication handling, and Membership/CMS user syncronization.
    /// For more information, see Common Searching Scenarios located in Advanced Search.htm. </para>
    /// </remarks>
    [Serializable, DataContract]
    public class AdvancedSearchCriteria : SearchCriteria
    {
        /// <summary>
        /// Initializes a new instance of the AdvancedSearchCriteria class
        /// </summary>
        public AdvancedSearchCriteria()
        {
        }
    }
}
