using System;

namespace Jallavik.Cms
{
    /// <summary>
    /// This object defines the properties associated with a Discussion Forum 
    /// </summary>
    [Serializable]
    public class DiscussionForum : FolderData
    {
    #region Variables
        private bool m_bModerateComments;
        private DiscussionTopic[] m_adtTopics;
        private bool m_bLockForum;

        private string m_sCategoryName = "";
        private long m_iCategoryID;
        private int m_iSortOrder;
        private string m_sLastUsername = "";
        private DateTime m_dtLastPosted;
        private long m_iLastTopicID;
        private long m_iLastMessageID;
        private long m_iLastUserID;       
        private int m_iNumTopics;
        private int m_iNumPosts;
        private string m_sRemoteURL = "";
        /// <summary>
        /// A string field despite the "i" prefix, and nothing in this class reads it.
        /// </summary>
        private string m_iFlags = "";  //Reserved for future use 
    #endregion
    #region Properties
        /// <summary>
		/// Sets/Gets the Forum name.
		/// </summary>
		public string ForumName
		{
			get
			{
                // ForumName is another name for the inherited Name, and ForumTitle for the
                // inherited Description.
                return(Name);
			}
            set
            {
                Name = value;
            }
        }

        /// <summary>
        /// Sets/Gets the Forum title.
        /// </summary>
        public string ForumTitle
        {
            get
            {
                return Description;
            }
            set
            {
                Description = value;
            }
        }

		/// <summary>
		/// Marks all posts to this forum as requiring review by the moderator.
		/// </summary>
        public bool ModerateComments
        {
            get { return (m_bModerateComments); }
            set { m_bModerateComments = value; }
        }

        /// <summary>
        /// Sets/Gets the LockForum Boolean.  True locks, No unlocks.
        /// </summary>
        public bool LockForum
        {
            get { return (m_bLockForum); }
            set { m_bLockForum = value; }
        }

        /// <summary>
        /// Gets the id of the category.
        /// </summary>
        public long CategoryID
        {
            get
            {
                return(m_iCategoryID);
            }
            set
            {
                m_iCategoryID = value;
            }

        }

        /// <summary>
        /// Gets the name of the category.
        /// </summary>
        public string CategoryName
        {
            get
            {
                return (m_sCategoryName);
            }
            set
            {
                m_sCategoryName = value;
            }
        }

        /// <summary>
        /// Gets an integer used to determine the sorting order of forums.
        /// </summary>
        public int SortOrder
        {
            // No setter, so serializers that need a public setter skip this value; use
            // SetSortOrder to change it.
            get
            {
                return(m_iSortOrder);
            }
        }

        /// <summary>
        /// Gets a DateTime object specifying the last time a post was added to the forum.  
        /// </summary>
        public DateTime LastPosted
        {
            get { return(m_dtLastPosted); }
            set { m_dtLastPosted = value; }
        }

        /// <summary>
        /// Gets an integer representing the ID of the last topic that had a post added to it.   
        /// </summary>
        public long LastTopicID
        {
            get { return(m_iLastTopicID); }
            set { m_iLastTopicID = value; }
        }

        /// <summary>
        /// Gets an integer representing the ID of the last message that was added.
        /// </summary>
        public long LastMessageID
        {
            get { return(m_iLastMessageID); }
            set { m_iLastMessageID = value; }
        }

        /// <summary>
        /// Gets an integer representing the ID of the user who made the last post.   
        /// </summary>
        public long LastUserID
        {
            get { return(m_iLastUserID); }
            set { m_iLastUserID = value; }
        }

        /// <summary>
        /// Gets a string with the username of the person who made the last post.
        /// </summary>
        public string LastUsername
        {
            get { return(m_sLastUsername); }
            set { m_sLastUsername = value; }
        }

        /// <summary>
        /// Gets an integer with the total number of posts in the forum.
        /// </summary>
        public int NumberofPosts
        {
            get { return(m_iNumPosts); }
            set { m_iNumPosts = value; }
        }

        /// <summary>
        /// Gets an integer with the total number of topics in the forum.
        /// </summary>
        public int NumberofTopics
        {
            get { return(m_iNumTopics); }
            set { m_iNumTopics = value; }
        }

        /// <summary>
        /// Gets a long identifying the ID of the Board this forum is a part of.
        /// </summary>
        public long BoardID
        {
            // BoardID is another name for the inherited ParentId; setting one changes the other.
            get { return (ParentId); }
            set { ParentId  = value; }
        }

        /// <summary>  
        /// Gets an array of DiscussionTopic objects that are contained within this forum.  
        /// </summary>
        public DiscussionTopic[] Topics
        {
            get { return (m_adtTopics); }
            set { m_adtTopics = value; }
        }

        /// <summary>
        /// Sets an integer used to determine the sorting order of forums.
        /// </summary>
        /// <param name="sortorder"></param>
        public void SetSortOrder(int sortorder)
        {
            // Values of 0 or less are ignored, the same rule DiscussionCategory uses.
            if (sortorder > 0)
            {
                m_iSortOrder = sortorder;
            }
        }
    #endregion
    }
}
