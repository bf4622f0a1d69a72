/*
 * Holds a customer GUID with a CMS user name, password, email and internal token; it has no
 * behavior.
 */
namespace Jallavik.Cms.CampaignManagement
{
    using System;
    public class ExactTargetData
    {
        public Guid CustomerId { get; set; }

        public string CMSUserName { get; set; }

        public string CMSPassword { get; set; }

        public string Email { get; set; }

        public string InternalToken { get; set; }
    }
}
