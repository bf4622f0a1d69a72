/*
 * Holds a user's organization profile as plain auto-properties; Attributes starts null, so callers
 * must assign a NameValueCollection before adding extra name/value pairs.
 */
using System;
using System.Collections.Specialized;

namespace Jallavik.Cms
{
    [Serializable]
    public class UserOrganizationData
    {
        public string Name { get; set; }
        public string PhoneNumber { get; set; }
        public string FaxNumber { get; set; }
        public string CompanyType { get; set; }
        public string Industry { get; set; }
        public int Employees { get; set; }
        public int Revenue { get; set; }

        public NameValueCollection Attributes { get; set; }
    }
}
