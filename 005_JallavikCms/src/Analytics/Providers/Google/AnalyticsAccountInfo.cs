/*
 * Holds one analytics profile's ids, title and account name, plus a user account and a
 * tracking-code path whose backing fields start as empty strings rather than null.
 */
using System;

namespace Jallavik.Cms.Analytics.Providers.Google
{
    public class AnalyticsAccountInfo
    {
        public string ID { get; set; }
        public string Title { get; set; }
        public int AccountID { get; set; }
        public string AccountName { get; set; }
        public int ProfileID { get; set; }

        private string _useraccount = string.Empty;
        public string UserAccount
        {
            get { return _useraccount; }
            set
            {
                // Assigns only when the value differs by ordinal comparison. Null is still
                // accepted, so the property can end up null.
                if (!string.Equals(_useraccount, value))
                {
                    _useraccount = value;
                }
            }
        }

        private string _trackingcodepath = string.Empty;
        public string AnalyticsTrackingCodePath
        {
            get { return _trackingcodepath; }
            set
            {
                if (!string.Equals(_trackingcodepath, value))
                {
                    _trackingcodepath = value;
                }
            }
        }
    }

}
