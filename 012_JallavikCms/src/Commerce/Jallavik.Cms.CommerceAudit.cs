/*
 * Holds one audit log entry tied to an order and a user, with the caller's IP address, plain and
 * formatted message text, a title, a creation time and a severity. Every member is a plain get/set
 * pair with no validation, so callers fill in whatever they record.
 */
using System;

namespace Jallavik.Cms.Commerce
{
    [Serializable()]
	public class CommerceAuditData
	{
        private long id;
        private long orderid;
        private long userid;
        /// <summary>
        /// The text fields start as empty strings, so an entry built without them reads as blank
        /// rather than null.
        /// </summary>
        private string ipaddress = "";
        private string message = "";
        private string formattedMessage = "";
        /// <summary>
        /// DateTime.MinValue means no creation time has been assigned; it is not set to the current
        /// time automatically.
        /// </summary>
        private DateTime dateCreated = DateTime.MinValue;

        /// <summary>
        /// An entry whose severity is never set is recorded as an error.
        /// </summary>
        private AuditLogLevel severity = AuditLogLevel.Error;
        private string title = "";

        public long Id
        {
            get
            {
                return id;	
            }
            set
            {
                id = value;
            }
        }

        public long OrderId
        {
            get
            {
                return orderid;
            }
            set
            {
                orderid = value;
            }
        }

        public long UserId
        {
            get
            {
                return userid;
            }
            set
            {
                userid = value;
            }
        }

        public string IPAddress
        {
            get
            {
                return ipaddress;
            }
            set
            {
                ipaddress = value;
            }
        }

        public string Message
        {
            get
            {
                return message;
            }
            set
            {
                message = value;
            }
        }

        public string FormattedMessage
        {
            get
            {
                return formattedMessage;
            }
            set
            {
                formattedMessage = value;
            }
        }

        public DateTime DateCreated
        {
            get
            {
                return dateCreated;
            }
            set
            {
                dateCreated = value;
            }
        }

        public AuditLogLevel Severity
        {
            get
            {
                return severity;
            }
            set
            {
                severity = value;
            }
        }

        public string Title
        {
            get
            {
                return title;
            }
            set
            {
                title = value;
            }
        }


    }
}
