/*
 * Pairs a site's information and database settings with the list of license issues found for it.
 */
namespace Jallavik.FileSync.Common
{
    using System.Collections.Generic;
    using System.Runtime.Serialization;

    using Jallavik.FileSync.Common.DataConfiguration;

    [System.Serializable]
    [DataContract]
    public class SiteWithLBLicenseIssue
    {
        #region c'tor(s)
        public SiteWithLBLicenseIssue()
        {
            // IssueDetails starts empty so issues can be appended at once; SiteInfo and
            // SiteDbSetting stay null until set.
            IssueDetails = new List<LBLicenseIssue>();
        }
        #endregion c'tor(s)

        [DataMember]
        public List<LBLicenseIssue> IssueDetails { get; set; }

        [DataMember]
        public SiteInformation SiteInfo { get; set; }
        [DataMember]
        public SiteDbSettings SiteDbSetting { get; set; }
    }
}
