using System;
using Jallavik.Cms.Common;





namespace Jallavik.Cms
{
    /// <summary>
    /// This object defines the properties associated with a Discussion Topic
    /// </summary>
    [Serializable]
    public class DiscussionTopic : ContentData
    {
        /// <summary>
        /// Holds a user id as a long, despite the "s" prefix.
        /// </summary>
        private long m_sUserid;
        private int m_iViews;
        private EkEnumeration.DiscussionObjPriority m_ePriority;
        private DateTime m_LastPosted;
        private long m_LastMessageID;
        private int m_iReplies;
        private string m_sUsername = "";
        private bool m_bLockTopic;
        /// <summary>
        /// AverageRating is whole numbers only; any fraction is lost before it is stored here.
        /// </summary>
        private int m_iAvgRating;

        /// <summary>
        /// Gets the user ID of the user who created this topic.
        /// </summary>
        public long CreatedByUserID
        {
            get { return (m_sUserid); }
            set { m_sUserid = value; }
        }

        /// <summary>
        /// Gets an ASCII encoded string with the username of the user who created the topic. 
        /// </summary>
        public string CreatedbyUserName
        {
            get { return (m_sUsername); }
            set { m_sUsername = value; }
        }

        /// <summary>
        /// Gets an integer value of the number of times the topic was viewed. 
        /// </summary>
        public int Views
        {
            get { return (m_iViews); }
            set { m_iViews = value; }
        }

        /// <summary>
        /// Gets a value indicating the topic's priority.
        /// </summary>
        public EkEnumeration.DiscussionObjPriority Priority
        {
            get { return (m_ePriority); }
            set { m_ePriority = value; }
        }

        /// <summary>
        /// Gets a DateTime indicating the date this topic was last posted to.
        /// </summary>
        public DateTime LastPostedDate
        {
            get { return (m_LastPosted); }
            set { m_LastPosted = value; }
        }

        /// <summary>
        /// Gets an integer value of the MessageID of the last message that was posted to this topic. 
        /// </summary>
        public long LastMessageID
        {
            get { return (m_LastMessageID); }
            set { m_LastMessageID = value; }
        }

        /// <summary>
        /// Gets an integer value of the number of replies to this topic. 
        /// </summary>
        public int Replies
        {
            get { return (m_iReplies); }
            set { m_iReplies = value; }
        }
  
        
        /// <summary>
        /// Gets starting Content
        /// </summary>
        public string StartingMessage
        {
            get
            {
                // Read-only view of the inherited Html; a topic's starting message is its content
                // body.
                return Html;
            }
        }
        
        /// <summary>
        /// Gets or sets AverageRating.
        /// </summary>
        public int AverageRating
        {
            get { return(m_iAvgRating);}
            set { m_iAvgRating = value;}
        }

        /// <summary>
        /// Gets Locked Topic.
        /// </summary>
        public bool LockTopic
        {
            get { return (m_bLockTopic); }
            set { m_bLockTopic = value; }
        }
    }
}
