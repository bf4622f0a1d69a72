/*
 * Subscriber record identified either by an email address or by a user account, each through its
 * own constructor. Neither constructor sets the other's fields, and the DateTime members stay
 * DateTime.MinValue until assigned.
 */
using System;

using Jallavik.Cms.Common;

namespace Jallavik.Cms.Marketing
{
    [Serializable]
    public class SubscriberData
    {
        public SubscriberData(string emailAddress)
        {
            this.Email = emailAddress;
        }

        /// <summary>
        /// The user ID is stored as a string under the fixed provider name "CMS400". Email stays
        /// null on this path, and provider fields stay null on the email path.
        /// </summary>
        public SubscriberData(long userId)
        {
            this.ProviderName = "CMS400";
            this.ProviderUniqueId = userId.ToString();
        }

        public long Id { get; set; }
        public string ProviderUniqueId { get; set; }
        public string ProviderName { get; set; }

        public string FirstName { get; set; }
        public string LastName { get; set; }
        public string Email { get; set; }
        public string IPAddress { get; set; }
        public DateTime DateSubscribed { get; set; }
        public DateTime DateValidationEmailSent { get; set; }
        public DateTime DateLastEmailed { get; set; }
        public string ValidationCode { get; set; }
        public bool IsValidated { get; set; }
        public int HardBounces { get; set; }
        public int SoftBounces { get; set; }
        public bool Active { get; set; }
    }
}
