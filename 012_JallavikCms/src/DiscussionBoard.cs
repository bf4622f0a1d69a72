using System;

namespace Jallavik.Cms
{
    /// <summary>
    /// This object defines the properties associated with a Discussion Board 
    /// </summary>
    [Serializable]
    public class DiscussionBoard : FolderData
    {
    #region variables
        /// <summary>
        /// The Categories and Forums arrays are null until assigned.
        /// </summary>
        private DiscussionCategory[] m_aCategories;
        private DiscussionForum[] m_aForums;
        /// <summary>
        /// New boards are moderated and require sign-in by default; both are opt-out.
        /// </summary>
        private bool m_bModerate = true;
        private bool m_bRequireAuthentication = true;
        private string m_sTerms = "";
        private string m_sAcceptedHTML = "";
        private string m_sAcceptedExtensions = "";
        private bool m_bIPBanned;
        private int m_iMaxFileSize;
        private bool m_bLockBoard;


    #endregion

    #region Properties
        /// <summary>
        /// Gets the categories in a board as an array of DiscussionCategory objects. 
        /// </summary>
        public DiscussionCategory[] Categories
        {
            get { return (m_aCategories); }
            set { m_aCategories = value; }

        }

        /// <summary>
        /// Gets the forums in a board as an array of DiscussionForum objects.
        /// </summary>
        public DiscussionForum[] Forums
        {
            get { return (m_aForums); }
            set { m_aForums = value; }
        }

        /// <summary>  
        /// Gets a boolean determining whether the IP address of the user is banned.
        /// </summary>
        public bool IPBanned
        {
            get { return (m_bIPBanned); }
            set { m_bIPBanned = value; }
        }

        /// <summary>
        /// Gets title of the discussion board.
        /// </summary>
        public string Title
        {
            // Title is another name for Description, which this class inherits. Setting either
            // changes both.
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
        /// Gets a Boolean that determines whether forum posts are initially visible. If true, posts are not visible until approved in StatusMgr.
        /// </summary>
        public bool ModerateComments
        {
            get { return(m_bModerate); }
            set { m_bModerate = value;}
        }

        /// <summary>
        /// Gets a Boolean that determines whether the user must be a registered user in order to post messages.  
        /// </summary>
        public bool RequireAuthentication
        {
            get { return(m_bRequireAuthentication); }
            set { m_bRequireAuthentication = value; }
        }

        /// <summary>
        /// Gets the Terms And Conditions that users must agree to before posting a message.
        /// If RequireAuthentication is set to true, these terms appear at the top of the Message page (DiscussionWrite.aspx).
        /// If RequireAuthentication is set to false, this text appears in the Register.aspx page.
        /// </summary>
        public string TermsAndConditions
        {
            get { return (m_sTerms); }
            set { m_sTerms = value; }
        }

        /// <summary>  
        /// Gets a string listing the HTML markup tags that are allowed when creating a topic or message. Use a comma (‘,’) to separate tags.  
        /// </summary>
        public string AcceptedHTML
        {
            get { return (m_sAcceptedHTML); }
            set { m_sAcceptedHTML = value; }
        }

        /// <summary>  
        /// Gets a list of file extensions that users are allowed to attach to a message. Use a comma (‘,’) to separate extensions.  
        /// </summary>
        public string AcceptedExtensions
        {
            get { return (m_sAcceptedExtensions); }
            set { m_sAcceptedExtensions = value; }
        }

        /// <summary>
        /// Gets a number indicating max file size for attachments, in bytes.
        /// </summary>
        public int MaxFileSize
        {
            // In bytes. 0 is the default; what 0 means is up to the code that checks uploads.
            get { return (m_iMaxFileSize); }
            set { m_iMaxFileSize =value;  } 
        }

        /// <summary>
        /// Gets boolean determining whether the board is locked.
        /// </summary>
        public bool LockBoard
        {
            get { return (m_bLockBoard); }
            set { m_bLockBoard = value;}
        }

        /// <summary>
        /// Gets the path of the Discussion Board
        /// </summary>
        public string Path { get; set; }

    #endregion
      
    }
}
