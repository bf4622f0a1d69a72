/*
 * Holds the notification settings of a subscription: whether it breaks inheritance, a notification
 * type, flags to suspend or send the next notification, a subject, a URL, a sender address, file
 * and web locations, and ids for opt-out, default message, summary, content and unsubscribe. All
 * strings start empty, all ids at 0 and all flags at false. Subject is the one property that
 * alters what it is given; the rest store values exactly as assigned.
 */
using System;
using System.Xml.XPath;
using Jallavik.Cms.Common;

namespace Jallavik.Cms
{
    [Serializable()]
    public class SubscriptionPropertiesData
    {

        private bool m_bBreakInheritance = false;
        /// <summary>
        /// With no initializer, the notification type starts as the enumeration type's default, the
        /// value 0.
        /// </summary>
        private Jallavik.Cms.Common.EkEnumeration.SubscriptionPropertyNotificationTypes m_eNotify;
        /// <summary>
        /// Suspend and send are two separate flags, and nothing here stops both from being true.
        /// </summary>
        private bool m_bSuspend = false;
        private bool m_bSend = false;
        private string m_sSubject = "";
        private string m_sURL = "";
        private string m_sEmailFrom = "";
        private string m_sFileLocation = "";
        private string m_sWebLocation = "";
        /// <summary>
        /// The ids start at 0 rather than -1, so 0 is what an id that was never set reads as.
        /// </summary>
        private long m_iOptOutID = 0;
        private long m_iDefaultMessageID = 0;
        private long m_iSummaryID = 0;
        private long m_iContentID = 0;
        /// <summary>
        /// UseContentTitle is a string and UseContentLink an int, so neither is a bool flag; each
        /// keeps whatever value is set.
        /// </summary>
        private string m_sUseContentTitle = "";
        private long m_iUnsubscribeID = 0;
        private int m_iUseContentLink = 0;
        public bool BreakInheritance
        {
            get
            {
                return m_bBreakInheritance;
            }
            set
            {
                m_bBreakInheritance = value;
            }
        }
        public EkEnumeration.SubscriptionPropertyNotificationTypes NotificationType
        {
            get
            {
                return m_eNotify;
            }
            set
            {
                m_eNotify = value;
            }
        }
        public bool SuspendNextNotification
        {
            get
            {
                return m_bSuspend;
            }
            set
            {
                m_bSuspend = value;
            }
        }
        public bool SendNextNotification
        {
            get
            {
                return m_bSend;
            }
            set
            {
                m_bSend = value;
            }
        }
        public string Subject
        {
            get
            {
                return m_sSubject;
            }
            set
            {
                // Every semicolon becomes a space before the value is stored, so "News;Weekly" is
                // saved as "News Weekly"; assigning null throws NullReferenceException because
                // Replace is called on it.
                m_sSubject = value.Replace(";", " ");
            }
        }
        public string URL
        {
            get
            {
                return m_sURL;
            }
            set
            {
                // Unlike Subject, the URL is stored exactly as given, semicolons included.
                m_sURL = value;
            }
        }
        
        public string EmailFrom
        {
            get
            {
                return m_sEmailFrom;
            }
            set
            {
                m_sEmailFrom = value;
            }
        }
        
        public string FileLocation
        {
            get
            {
                return m_sFileLocation;
            }
            set
            {
                m_sFileLocation= value;
            }
        }

        public string WebLocation
        {
            get
            {
                return m_sWebLocation;
            }
            set
            {
                m_sWebLocation = value;
            }
        }

        public long OptOutID
        {
            get
            {
                return m_iOptOutID;
            }
            set
            {
                m_iOptOutID = value;
            }
        }

        public long DefaultMessageID
        {
            get
            {
                return m_iDefaultMessageID;
            }
            set
            {
                m_iDefaultMessageID = value;
            }
        }
        
        public long SummaryID
        {
            get
            {
                return m_iSummaryID;
            }
            set
            {
                m_iSummaryID = value;
            }
        }
        public long ContentID
        {
            get
            {
                return m_iContentID;
            }
            set
            {
                m_iContentID= value;
            }
        }
        public string UseContentTitle
        {
            get
            {
                return m_sUseContentTitle;
            }
            set
            {
                m_sUseContentTitle= value;
            }
        }
        public long UnsubscribeID
        {
            get
            {
                return m_iUnsubscribeID;
            }
            set
            {
                m_iUnsubscribeID= value;
            }
        }
        public int UseContentLink
        {
            get
            {
                return m_iUseContentLink;
            }
            set
            {
                m_iUseContentLink= value;
            }
        }
    }
}
